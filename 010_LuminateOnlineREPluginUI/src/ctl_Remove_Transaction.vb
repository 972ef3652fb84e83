''' <summary>
''' Lets a user reject unprocessed, undeleted plugin transactions that were downloaded within a date
''' range and belong to the checked categories. Clicking the remove button first counts the matching
''' rows through GetTransationsCount and asks for confirmation with that count. It then marks the
''' same rows deleted with one UPDATE, whose subquery repeats the count's filter. The two WHERE
''' clauses are built separately, so they must be kept identical or the confirmed count will not
''' match the rows updated. Errors are shown in a message box titled with the parent form's caption.
''' </summary>
Public Class ctl_Remove_Transaction


    Friend ReadOnly Property AtLeastRE795() As Boolean
        Get

            ' True when the session's reported RE client major version is 795 or higher.
            Return SessionContext.VersionInfo(Eltelix.PIA.RE7.BBInterfaces.BBVersionInfo.REWinClientMajor) >= 795

        End Get
    End Property
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        lblTop.Text = "Reject Transactions"
    End Sub
    Private Sub btnDirtyRecords_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click

        Try
            ' A zero here also covers a user without supervisor rights or a failed count query, so
            ' both of those paths end at the no-records message.
            Dim i As Integer = GetTransationsCount()
            Dim sSQL As String = "SELECT Id FROM LuminateTransaction" & _
            " WHERE  IsDeleted = 0  And ProcessedDate Is NULL" & _
            " And DownloadDate > '" & dtpFromDate.Value.Date.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "'" & _
            " And DownloadDate < '" & dtpToDate.Value.Date.AddDays(1).ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "'" & _
            " And (TransactionType = '" & IIf(chkConstituent.Checked = True, "DCEAFCC7-0290-488e-A194-953DE66D6AAB", "") & "' " & _
            " Or TransactionType = '" & IIf(chkGift.Checked = True, "9DC7AD6E-BDAD-4704-A719-4610D665B33A", "") & "'" & _
            " Or TransactionType = '" & IIf(chkGift.Checked = True, "AB511C88-DD37-4CE6-9E99-18F7E370AAE5", "") & "'" & _
            " Or TransactionType = '" & IIf(chkConstituent.Checked = True, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", "") & "'" & _
            " Or TransactionType = '" & IIf(chkConstituent.Checked = True, "AB013425-5D81-4130-B123-E0C0C0F2901C", "") & "'" & _
            " Or TransactionType = '" & IIf(chkConstituent.Checked = True, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", "") & "')"


            ' Rejected rows are flagged deleted and dirty, with ProcessedUserID reset to 0. The
            ' IsDeleted flag also keeps them out of later runs of the IsDeleted = 0 filter.
            Dim sSQlUpdate As String = " UPDATE LuminateTransaction" & _
            " SET IsDeleted = 1, IsDirty = 1, ProcessedUserID = 0" & _
                " WHERE Id IN (" & sSQL & ")"

            If i > 0 Then
                Dim answer As MsgBoxResult = MsgBox(i & " records will be rejected from plugin. Are you sure you want to continue?", MsgBoxStyle.YesNo, Me.ParentForm.Text)
                If answer = MsgBoxResult.Yes Then


                    Dim da As New REDataBaseAccess(Plugin.SessionContext)
                    da.OpenConnection(REDataBaseAccess.EConnectionType.User)
                    ' The Using block disposes of the connection opened above once the update has
                    ' run.
                    Using DBConnection = da.SQLConnection

                        Using cmd As SqlClient.SqlCommand = DBConnection.CreateCommand
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = sSQlUpdate
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using

                End If

            Else
                MsgBox("No Records in selected critaria.", MsgBoxStyle.OkOnly, Me.ParentForm.Text)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.ParentForm.Text)
        End Try

    End Sub

    Private Function GetTransationsCount() As Integer
        Dim count As Integer = 0
        ' Only supervisors get a real count; for other users count stays at 0.
        If SessionContext.Security.HasSuperVisorRights(Plugin.SessionContext.CurrentUserID) Then

            Try
                Dim sSQL As String = "SELECT count(Id) FROM LuminateTransaction" & _
                " WHERE  IsDeleted = 0  And ProcessedDate Is NULL" & _
                " And DownloadDate > '" & dtpFromDate.Value.Date.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "'" & _
                " And DownloadDate < '" & dtpToDate.Value.Date.AddDays(1).ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & "'" & _
                " And (TransactionType = '" & IIf(chkConstituent.Checked = True, "DCEAFCC7-0290-488e-A194-953DE66D6AAB", "") & "' " & _
                " Or TransactionType = '" & IIf(chkGift.Checked = True, "9DC7AD6E-BDAD-4704-A719-4610D665B33A", "") & "'" & _
                " Or TransactionType = '" & IIf(chkGift.Checked = True, "AB511C88-DD37-4CE6-9E99-18F7E370AAE5", "") & "'" & _
                " Or TransactionType = '" & IIf(chkConstituent.Checked = True, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", "") & "'" & _
                " Or TransactionType = '" & IIf(chkConstituent.Checked = True, "AB013425-5D81-4130-B123-E0C0C0F2901C", "") & "'" & _
                " Or TransactionType = '" & IIf(chkConstituent.Checked = True, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", "") & "')"


                Dim da As New REDataBaseAccess(Plugin.SessionContext)
                count = CInt(da.ExecuteScalar(sSQL.ToString))
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, Me.ParentForm.Text)
            End Try

        End If
        Return count
    End Function

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    Private Sub dtpFromDate_ValueChanged(sender As Object, e As EventArgs) Handles dtpFromDate.ValueChanged

    End Sub

    Private Sub Panel3_Paint(sender As Object, e As PaintEventArgs) Handles Panel3.Paint

    End Sub
End Class
