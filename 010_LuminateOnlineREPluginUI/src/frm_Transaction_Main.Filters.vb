#Region " Imports "

Imports Eltelix.WebServices.Adapter.RE


#End Region


Partial Public Class frm_Transaction_Main
    Inherits Form

#Region " Variables "


#End Region

#Region " Enums "

    Private Enum ETransactionWindowMode As Integer
        ShowNone = 0
        ShowNoTransactionsSelected = 1
        ShowWaitMessage = 2
        ShowProgressBar = 3
    End Enum

#End Region

#Region " Methods "

    ' **************************************************************************************************
    ' Name: RemoveThisGiftByID
    '
    ' Description: This sub will be used to remove a transcation when the data that for some reason
    '   is in the luminate transaction table but is not in the return table of the webservice call
    ' **************************************************************************************************
    Private Sub RemoveThisGiftByID(ByVal id As Integer, ByVal luminateid As String, ByVal transactionTypeID As String)
        'ensure we are more restrictive on which records to remove based on LuminateID AND transactionTypeID
        '   besides, if we don't do this, the SPROC will error since we union two datasets with different columns
        Dim qry As String = "update luminatetransaction " _
            & "set isDirty=1, dirtyUserID=@dirtyUserID" _
            & ", isDeleted=1, transactionType='REJ+' + @transactionType where id=@id and LuminateID = @luminateID" _
            & " and transactionType = @transactionType"
        ' Failures are reported to the user, so a row left unmarked does not pass unnoticed.
        Try
            Dim obj As New REDataBaseAccess(Plugin.SessionContext)
            obj.OpenConnection(REDataBaseAccess.EConnectionType.User)
            Using c As Data.SqlClient.SqlConnection = obj.SQLConnection
                Using oCmd As Data.SqlClient.SqlCommand = c.CreateCommand
                    oCmd.CommandType = Data.CommandType.Text
                    oCmd.CommandText = qry
                    oCmd.Parameters.AddWithValue("@dirtyUserID", Plugin.CurrentUserID)
                    ' A missing type is sent as an empty string, so only rows with an empty type
                    ' match and the stored type becomes 'REJ+'. Type ABC would become 'REJ+ABC'.
                    oCmd.Parameters.AddWithValue("@transactionType", If(transactionTypeID, String.Empty))
                    oCmd.Parameters.AddWithValue("@id", id)
                    oCmd.Parameters.AddWithValue("@luminateID", luminateid)
                    oCmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, False)
        End Try


    End Sub

    Public Async Sub ApplyFilters() Handles MainFilterControl.ApplyFilters
        ' Any earlier run's token is cancelled before a fresh source is made for this run.
        If cts IsNot Nothing Then
            cts.Cancel()
            cts.Dispose()
        End If
        cts = New Threading.CancellationTokenSource()
        Await ApplyFiltersSync()
    End Sub

    Private Async Function ApplyFiltersSync() As Task
        ' The open transaction is checked in before the panel is cleared and the editor reference
        ' is dropped.
        Transaction_CheckIn()
        ClearTransactionPanel(ETransactionWindowMode.ShowNoTransactionsSelected)
        If moCurrentTransactionEditor IsNot Nothing Then moCurrentTransactionEditor.Dispose()
        moCurrentTransactionEditor = Nothing
        MainFilterControl.SetTransactionType(moTransactionType)

        Dim oFilterParams As New FilterParameters()
        oFilterParams.StartDate = MainFilterControl.ConstitControl.StartDate
        oFilterParams.EndDate = MainFilterControl.ConstitControl.EndDate
        oFilterParams.AllDates = MainFilterControl.ConstitControl.AllDates
        oFilterParams.MaxTransactions = Options.NumberOfTxnsToShow
        oFilterParams.GiftStatus = MainFilterControl.ConstitControl.WithGifts
        oFilterParams.PasswordUpdate = MainFilterControl.ConstitControl.PasswordUpdate
        oFilterParams.EventID = MainFilterControl.GiftControl.EventID
        oFilterParams.FundID = MainFilterControl.GiftControl.FundID
        oFilterParams.AppealID = MainFilterControl.GiftControl.AppealID
        oFilterParams.PaymentType = MainFilterControl.GiftControl.PaymentTypes
        oFilterParams.Online = MainFilterControl.GiftControl.IsOnline
        oFilterParams.Tribute = MainFilterControl.GiftControl.IsTribute
        ' This one type GUID filters by constituent; every other type filters by gifts.
        If moTransactionType.Guid = "DCEAFCC7-0290-488e-A194-953DE66D6AAB" Then
            oFilterParams.FilterType = "constituent"
        Else
            oFilterParams.FilterType = "gifts"
        End If

        ' Grids are loaded from the new data source first, so empty ones can then be hidden and
        ' buttons enabled against the fresh data.
        moDS = moTransactionType.GetTransactionDataSource(Plugin, moTransactionType.Guid, ProgressBar1, oFilterParams)
        LoadGrids(moDS, MainFilterControl)
        HideEmptyGrids()
        EnableButtons()
    End Function

#End Region

End Class
