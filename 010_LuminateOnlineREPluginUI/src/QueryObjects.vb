Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.REQUEX

''' <summary>
''' The host query objects one SELECT is built with: the query server with its header, and the
''' statement whose fields the caller chooses. GetSql builds the SQL; disposing closes both.
''' </summary>
Friend NotInheritable Class QueryObjects
    Implements IDisposable

    Private ReadOnly _queryServer As CQueryServer

    Public ReadOnly Property SqlStmt As CSqlStmt
    Public ReadOnly Property QueryHeader As CQueryHeader

    Public Sub New(ByVal sc As IBBSessionContext, ByVal queryType As bbQueryTypes)
        _queryServer = New CQueryServer
        CType(_queryServer, _CQueryServer).Init(sc)
        QueryHeader = CType(CType(_queryServer, IBBQueryServer).QueryHeader, CQueryHeader)
        QueryHeader.QueryType = queryType
        SqlStmt = New CSqlStmt
        CType(SqlStmt, _CSqlStmt).Init(sc, False)
    End Sub

    Public Function GetSql() As String
        Dim sql As String = Nothing
        _queryServer.BuildUserQuerySQL(SqlStmt, QueryHeader, sql, False, "")
        Return sql
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        CType(SqlStmt, _CSqlStmt).CloseDown()
        CType(_queryServer, _CQueryServer).CloseDown()
    End Sub

End Class
