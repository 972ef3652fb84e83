' Reads the RADIX and CurrentDBVersion columns from dbo.GENERAL_INFORMATION_CM over a user
' connection and caches each in a Shared field, so every instance reuses the first non-empty value
' for the life of the process. Each getter checks its cache and only calls its fetch method when
' the field is Nothing or empty. Each fetch opens its own connection, runs one scalar query and
' returns "" when there is no value. An empty result is not cached, so the next call queries the
' database again.
Imports System.Data.SqlClient
Imports Eltelix.PIA.RE7.BBInterfaces


Namespace CyneVik
    Public Class RELOEncryption
        ''' <summary>
        ''' Shared, so one cached value serves all instances; Nothing or "" means it has not been
        ''' fetched yet.
        ''' </summary>
        Private Shared _encryptionKey As String 'RADIX
        Private Shared _dbVersion As String

        Public Function GetEncryptionKey(ByVal sessionContext As IBBSessionContext) As String
            If String.IsNullOrEmpty(_encryptionKey) Then
                _encryptionKey = FetchRadixFromDatabase(sessionContext)
            End If

            Return _encryptionKey
        End Function

        Public Function GetDBVersion(ByVal sessionContext As IBBSessionContext) As Integer
            If String.IsNullOrEmpty(_dbVersion) Then
                _dbVersion = FetchDbVersionFromDatabase(sessionContext)
            End If

            ' When the fetch found no row or a NULL it returns "", and Convert.ToInt32 raises a
            ' FormatException for "" rather than returning 0.
            Return Convert.ToInt32(_dbVersion)
        End Function

        Private Function FetchDbVersionFromDatabase(ByVal sessionContext As IBBSessionContext) As String
            Dim radix As String = ""

            Dim data As New REDataBaseAccess(sessionContext)
            data.OpenConnection(REDataBaseAccess.EConnectionType.User)
            ' The Using disposes the SqlConnection exposed by data once the query ends, so no
            ' connection stays open between calls.
            Using connection = data.SQLConnection
                Dim sqlWorkingKeyQuery As String = "SELECT CurrentDBVersion FROM dbo.GENERAL_INFORMATION_CM"
                Using workingKeyCommand As New SqlCommand(sqlWorkingKeyQuery, connection)
                    Dim workingKey = workingKeyCommand.ExecuteScalar()
                    ' ExecuteScalar gives Nothing when there is no row and DBNull when the column
                    ' is NULL; either case leaves radix as "".
                    If workingKey IsNot Nothing AndAlso Not Convert.IsDBNull(workingKey) Then
                        radix = workingKey.ToString()
                    End If
                End Using
            End Using


            Return radix
        End Function

        Private Function FetchRadixFromDatabase(ByVal sessionContext As IBBSessionContext) As String
            Dim radix As String = ""

            Dim data As New REDataBaseAccess(sessionContext)
            data.OpenConnection(REDataBaseAccess.EConnectionType.User)
            Using connection = data.SQLConnection
                Dim sqlWorkingKeyQuery As String = "SELECT RADIX  FROM dbo.GENERAL_INFORMATION_CM"
                Using workingKeyCommand As New SqlCommand(sqlWorkingKeyQuery, connection)
                    Dim workingKey = workingKeyCommand.ExecuteScalar()
                    ' The same rule as the version query applies: a missing row or NULL RADIX
                    ' yields "".
                    If workingKey IsNot Nothing AndAlso Not Convert.IsDBNull(workingKey) Then
                        radix = workingKey.ToString()
                    End If
                End Using
            End Using

            Return radix
        End Function
    End Class
End Namespace
