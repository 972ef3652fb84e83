' Reloads the transaction grids whenever filters are applied. ApplyFilters replaces the shared
' cancellation source, then awaits ApplyFiltersSync. That method checks in the open transaction
' and clears the panel and editor. It then copies the filter control values into FilterParameters,
' fetches a data source with the progress bar, and refreshes the grids and buttons.
Imports System.Threading
Imports System.Threading.Tasks
Imports Eltelix.WebServices.Adapter.RE.LO.Shared


<CLSCompliant(False)> _
Partial Public Class frm_Transaction_Main
    Inherits System.Windows.Forms.Form


    Private Async Sub ApplyFilters()

        ' Dealing with manual cancellation of the token. Then after the task is cancelled, 
        ' Creating a new token is required.
        If cts IsNot Nothing Then cts.Cancel()
        cts = New CancellationTokenSource()

        Await ApplyFiltersSync()

    End Sub



    Private Async Function ApplyFiltersSync() As Task
        ' The open transaction is checked in before its editor reference is dropped, and the panel
        ' shows the no-selection state before new data arrives.
        Transaction_CheckIn()
        ClearTransactionPanel(ETransactionWindowMode.ShowNoTransactionsSelected)
        moCurrentTransactionEditor = Nothing
        MainFilterControl.SetTransactionType(moTransactionType)

        Dim LFRParams As New FilterParameters()

        With LFRParams
            .StartDate = MainFilterControl.ConstitControl.StartDate
            .EndDate = MainFilterControl.ConstitControl.EndDate
            .AllDates = MainFilterControl.ConstitControl.AllDates
            .MaxTransactions = Options.NumberOfTxnsToShow
            .GiftStatus = MainFilterControl.ConstitControl.WithGifts
            .PasswordUpdate = MainFilterControl.ConstitControl.PasswordUpdate
            .EventID = MainFilterControl.GiftControl.EventID
            .FundID = MainFilterControl.GiftControl.FundID
            .AppealID = MainFilterControl.GiftControl.AppealID
            .PaymentType = MainFilterControl.GiftControl.PaymentTypes
            .Online = MainFilterControl.GiftControl.IsOnline
            .Tribute = MainFilterControl.GiftControl.IsTribute

            ' Only this one transaction-type Guid filters by constituent; every other type filters
            ' by gifts.
            If moTransactionType.Guid = "DCEAFCC7-0290-488e-A194-953DE66D6AAB" Then
                .FilterType = "constituent"
            Else
                .FilterType = "gifts"
            End If

        End With

        ' The returned data source is kept in moDS and drives the grid load, and grids left empty
        ' are hidden afterwards.
        moDS = moTransactionType.GetTransactionDataSource(Plugin, moTransactionType.Guid, ProgressBar1, LFRParams)
        LoadGrids(moDS, MainFilterControl)
        HideEmptyGrids()
        EnableButtons()

    End Function
End Class
