' Builds a connection string for an ASA provider from separately set parts. ToString writes a
' Provider clause first. Only when the inherited DataSource is empty does it add the engine, the
' database name and either a database file or network links. It ends by appending the base class's
' own ToString output. The properties only store values; all assembly and precedence rules live in
' ToString.
Option Strict On
Option Explicit On 

Imports System.Text

Namespace ASA
    ' Built in generic ASA connection string
    Public Class ASAConnectionString
        Inherits Eltelix.Core.Connections.ConnectionString

        ''' <summary>
        ''' Defaults to ASAProv, so a Provider= clause is written unless the caller sets this to an
        ''' empty string or Nothing.
        ''' </summary>
        Private m_sprovider As String = "ASAProv"
        Private m_sserverName As String
        Private m_sDBName As String
        Private m_sHostname As String
        Private m_sCommLinks As String
        Private m_sDatabaseFile As String

        Public Property DatabaseFile() As String
            Get
                Return m_sDatabaseFile
            End Get
            Set(ByVal Value As String)
                m_sDatabaseFile = Value
            End Set
        End Property
        Public Property CommLinks() As String
            Get
                Return m_sCommLinks
            End Get
            Set(ByVal Value As String)
                m_sCommLinks = Value
            End Set
        End Property
        Public Property HostName() As String
            Get
                Return m_sHostname
            End Get
            Set(ByVal Value As String)
                m_sHostname = Value
            End Set
        End Property
        Public Property DBName() As String
            Get
                Return m_sDBName
            End Get
            Set(ByVal Value As String)
                m_sDBName = Value
            End Set
        End Property
        Public Property ServerName() As String
            Get
                Return m_sserverName
            End Get
            Set(ByVal Value As String)
                m_sserverName = Value
            End Set
        End Property
        Public Property Provider() As String
            Get
                Return m_sprovider
            End Get
            Set(ByVal Value As String)
                m_sprovider = Value
            End Set
        End Property
        ' Returns the complete connection string.
        Public Overrides Function ToString() As String
            Dim sbConnection As New StringBuilder

            ' Len returns 0 for Nothing as well as for an empty string, so an unset field simply
            ' drops its clause.
            If Len(m_sprovider) > 0 Then
                sbConnection.Append("Provider=")
                sbConnection.Append(m_sprovider)
                sbConnection.Append(";")
            End If
            ' A non-empty DataSource skips ENG, DBN, dbf and LINKS entirely, leaving only the
            ' provider clause and the base output.
            If Len(DataSource) = 0 Then
                If Len(m_sserverName) > 0 Then
                    sbConnection.Append("ENG=")
                    sbConnection.Append(m_sserverName)
                    sbConnection.Append(";")
                End If
                If Len(m_sDBName) > 0 Then
                    sbConnection.Append("DBN=")
                    sbConnection.Append(m_sDBName)
                    sbConnection.Append(";")
                End If
                ' A database file wins over any links: when it is set, neither CommLinks nor
                ' HostName is written.
                If Len(m_sDatabaseFile) > 0 Then
                    sbConnection.Append("dbf=")
                    sbConnection.Append(m_sDatabaseFile)
                    sbConnection.Append(";")
                Else
                    Dim sCommLinks As String = m_sCommLinks
                    ' With no explicit CommLinks, a HostName becomes LINKS=tcpip(host), and with
                    ' neither set the bare TCPIP link is used. For example ServerName srv, DBName
                    ' db and HostName h give Provider=ASAProv;ENG=srv;DBN=db;LINKS=tcpip(h);
                    If Len(sCommLinks) = 0 Then
                        If Len(m_sHostname) > 0 Then
                            sbConnection.Append("LINKS=tcpip(")
                            sbConnection.Append(m_sHostname)
                            sbConnection.Append(");")
                        Else
                            ' This writes to a local, so CommLinks still reads back as it was set.
                            sCommLinks = "TCPIP"
                        End If
                    End If
                    If Len(sCommLinks) > 0 Then
                        sbConnection.Append("LINKS=")
                        sbConnection.Append(sCommLinks)
                        sbConnection.Append(";")
                    End If
                End If
            End If
            ' The base output comes last, straight after the trailing semicolon of the last clause
            ' written here.
            sbConnection.Append(MyBase.ToString())
            Return sbConnection.ToString()
        End Function
    End Class
End Namespace
