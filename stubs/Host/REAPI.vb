' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.REAPI: named text streams
' kept in the host database (DBTEXTSTREAMS: NAME, TEXT).
Imports Eltelix.PIA.RE7.BBInterfaces
Imports HostStandIn

Namespace Eltelix.PIA.RE7.REAPI

    Public Class CDBTextStreams
        Public Sub Init(sc As IBBSessionContext)
        End Sub

        ''' <summary>Opens the stream, creating it (empty) when there is none of that name.</summary>
        Public Function OpenStream(name As String) As CDBTextStream
            If CInt(Host.Db.Scalar("SELECT COUNT(*) FROM DBTEXTSTREAMS WHERE NAME = @p0", name)) = 0 Then
                Host.Db.Execute("INSERT INTO DBTEXTSTREAMS (NAME, TEXT) VALUES (@p0, @p1)", name, "")
            End If
            Return New CDBTextStream(name)
        End Function
    End Class

    Public Class CDBTextStream
        Private ReadOnly _name As String

        Friend Sub New(name As String)
            _name = name
        End Sub

        Public Function ReadAll() As String
            Return CStr(If(Host.Db.Scalar("SELECT TEXT FROM DBTEXTSTREAMS WHERE NAME = @p0", _name), ""))
        End Function
    End Class

    ''' <summary>The host's automation entry object.</summary>
    Public Class REAPI
    End Class
End Namespace
