' Applies numbered database revisions and encrypts unencrypted LuminateTransaction rows.
' RunLatestRevisions executes each revision's SQL on a full connection and records the highest ID
' that either succeeded or was allowed to fail. UpdateOptions must run after it, and saves that ID
' if it is higher than the stored one. EncryptDataColumn reads unencrypted rows in chunks,
' encrypts them in memory, and writes them back 2,000 at a time through a temporary table.
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.WebServices.Adapter.RE

<CLSCompliant(False)> Public Class Revisions
    Private _plugin As Plugin
    Private _databaseAccess As REDataBaseAccess

    ''' <summary>
    ''' Highest revision ID reached by the last RunLatestRevisions; it is reset to 0 at the start
    ''' and read by UpdateOptions.
    ''' </summary>
    Private _successfulRevisionID As Integer

    Public Sub New(ByVal oPlugin As Plugin)
        _plugin = oPlugin
        _databaseAccess = New REDataBaseAccess(_plugin.SessionContext)
    End Sub

    Public Sub RunLatestRevisions()
        _plugin.Busy(True, "Running Revisions")
        _successfulRevisionID = 0
        Dim startRevisionID As Integer
        Try
            If 155 > startRevisionID Then
                _databaseAccess.OpenConnection(REDataBaseAccess.EConnectionType.Full)
                Dim i As Integer
                ' With startRevisionID at its default of 0, IDs 0 through 155 are tried in order.
                ' IDs with no revision or an empty command leave _successfulRevisionID unchanged.
                For i = startRevisionID To 155
                    Dim r As LO.Revisions.Revision = LO.Revisions.GetRevision(i)
                    If Not r Is Nothing Then
                        Dim s As String = r.Command
                        If Len(s) > 0 Then
                            Try
                                _databaseAccess.ExecuteNonQuery(s, True, 600)
                                _successfulRevisionID = i
                            Catch ex As Exception
                                ' A failing revision with FailOnError off still counts as reached.
                                ' Otherwise the exception stops the loop at the last good ID, and
                                ' the Finally block closes the connection.
                                If Not r.FailOnError Then
                                    _successfulRevisionID = i
                                Else
                                    Throw New ApplicationException("There was an error processing database revision ID:" & r.ID & vbNewLine & "The error reported is: " & ex.Message)
                                End If
                            End Try
                        End If
                    End If
                Next
            End If
        Finally
            If (Not (_databaseAccess) Is Nothing) Then
                _databaseAccess.CloseConnection()
            End If
        End Try
    End Sub

    Public Sub UpdateOptions(ByVal options As Eltelix.WebServices.Adapter.RE.LO.Options)
        ' Example: if revisions up to 150 ran and the options hold 140, 150 is saved; if the
        ' options already hold 155, nothing is saved.
        If _successfulRevisionID > options.RevisionID Then
            options.RevisionID = _successfulRevisionID
            options.Save()
        End If

    End Sub

    Public Sub EncryptDataColumn(ByVal encryptionKey As String)
        Dim rowCount As Integer = 0
        _databaseAccess.OpenConnection(REDataBaseAccess.EConnectionType.User)
        Using conn = _databaseAccess.SQLConnection
            Using countCommand = conn.CreateCommand()
                countCommand.CommandType = CommandType.Text
                countCommand.CommandText = "SELECT count(*) FROM dbo.LuminateTransaction (nolock) where isencrypted = 0"
                Dim rowCountResult = countCommand.ExecuteScalar()
                If rowCountResult IsNot Nothing AndAlso Not DBNull.Value.Equals(rowCountResult) Then
                    rowCount = Int32.Parse(CStr(rowCountResult))
                End If
            End Using

            ' Loop until all rows are updated, processing in chunks of 30,000 rows
            Dim hasMoreRows As Boolean = True
            If rowCount > 0 Then
                Do
                    Using selectCommand As New SqlClient.SqlCommand("SELECT top 30000 ID, DATA FROM dbo.LuminateTransaction (nolock) where isencrypted = 0 ", conn)
                        Using reader = selectCommand.ExecuteReader()
                            Dim updates As New List(Of Tuple(Of Integer, String))
                            While reader.Read()
                                Dim id As Integer = reader.GetInt32(0)
                                Dim data As String = If(reader.IsDBNull(1), Nothing, reader.GetString(1))

                                ' Rows with null or empty DATA are not queued, so they keep
                                ' isencrypted = 0 and are read again by later chunks. A chunk
                                ' containing only such rows ends the loop.
                                If (Not String.IsNullOrEmpty(data)) Then
                                    Dim encryptedValue As String = Eltelix.WebServices.Adapter.RE.LO.Common.EncryptString(data, encryptionKey)
                                    updates.Add(New Tuple(Of Integer, String)(id, encryptedValue))
                                End If

                            End While
                            ' The reader is closed before the updates run because the connection
                            ' cannot run other commands while it has an open reader.
                            reader.Close()

                            If updates.Any() Then
                                ProcessUpdatesInBatches(updates, conn)
                            Else
                                hasMoreRows = False
                            End If
                        End Using
                    End Using
                Loop While hasMoreRows
            End If
        End Using
        _databaseAccess.CloseConnection()
    End Sub
    ''' <summary>
    ''' Splits the list into slices of batchSize. For example, 4,500 updates go through as 2,000,
    ''' 2,000 and 500.
    ''' </summary>
    Private Shared Sub ProcessUpdatesInBatches(updates As List(Of Tuple(Of Integer, String)), conn As SqlClient.SqlConnection)
        Dim batchSize As Integer = 2000
        Dim total As Integer = updates.Count
        Dim processed As Integer = 0

        While processed < total
            Dim batch As List(Of Tuple(Of Integer, String)) = updates.Skip(processed).Take(batchSize).ToList()
            ProcessUpdates(batch, conn)
            processed += batch.Count
        End While
    End Sub
    ''' <summary>
    ''' A # table belongs to its connection's session, so creating it, bulk-copying into it,
    ''' updating from it and dropping it must all use conn. The drop lets the next slice create the
    ''' table again.
    ''' </summary>
    Private Shared Sub ProcessUpdates(updates As List(Of Tuple(Of Integer, String)), conn As SqlClient.SqlConnection)
        ' Create a temporary table
        Dim createTempTableQuery As String = "CREATE TABLE #TempUpdates (ID INT, EncryptedData NVARCHAR(MAX));"
        Using createTempTableCommand As New SqlClient.SqlCommand(createTempTableQuery, conn)
            createTempTableCommand.ExecuteNonQuery()
        End Using

        ' Create DataTable to bulk insert updates
        Dim dataTable As New DataTable()
        ' Columns follow the temp table's order because SqlBulkCopy without column mappings
        ' matches columns by position.
        dataTable.Columns.Add("ID", GetType(Integer))
        dataTable.Columns.Add("EncryptedData", GetType(String))

        ' Populate DataTable with updates
        For Each item In updates
            dataTable.Rows.Add(item.Item1, item.Item2)
        Next

        ' Bulk insert updates into temporary table using SqlBulkCopy
        Using bulkCopy As New SqlClient.SqlBulkCopy(conn)
            bulkCopy.DestinationTableName = "#TempUpdates"
            bulkCopy.WriteToServer(dataTable)
        End Using

        ' Update main table with encrypted data from temporary table
        Dim updateMainTableQuery As String = "UPDATE lt SET lt.DATA = temp.EncryptedData, lt.IsEncrypted = 1 FROM dbo.LuminateTransaction lt INNER JOIN #TempUpdates temp ON lt.ID = temp.ID;"
        Using updateMainTableCommand As New SqlClient.SqlCommand(updateMainTableQuery, conn)
            updateMainTableCommand.ExecuteNonQuery()
        End Using

        ' Drop temporary table
        Dim dropTempTableQuery As String = "DROP TABLE #TempUpdates;"
        Using dropTempTableCommand As New SqlClient.SqlCommand(dropTempTableQuery, conn)
            dropTempTableCommand.ExecuteNonQuery()
        End Using
    End Sub

End Class
