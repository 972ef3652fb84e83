' Shows either the details of one downloaded Luminate transaction or a grid of rows read from the
' LuminateTransaction table. The caller sets TransactionMode, and in origin mode also
' NetCommunityTransaction and OriginInfo, before the form loads. The Load handler then fills the
' matching tab through BuildDetails or BuildTransactionGrid and removes the other tab. The grid
' path runs through GetTransactionsDataSet, which adds a WHERE filter chosen by the mode and
' returns Nothing on any error, so the grid stays empty.
Imports LuminateOnlineREPluginUI.modPlugin
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Eltelix.WebServices.DTO.RE.LO.Data
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.BatchData
Imports Eltelix.PIA.RE7.EventData
Imports Eltelix.PIA.RE7.GiftData

Public Class frm_transaction_details

    ''' <summary>
    ''' Chooses both the tab that stays visible and the row filter used by the grid query.
    ''' </summary>
    Friend Enum EDetailsMode
        OriginInformation = 0
        AllTransactions = 1
        ProcessedTransactions = 2
        DeletedTransactions = 3
    End Enum

    ''' <summary>
    ''' Gives access to the session context for database access and to the shared user-name lookup.
    ''' </summary>
    Public Plugin As Plugin
    ''' <summary>
    ''' Must be assigned before the form is shown, because they are read only once, in the Load
    ''' handler.
    ''' </summary>
    Friend NetCommunityTransaction As Transaction
    Friend OriginInfo As Eltelix.WebServices.Adapter.RE.LO.Data.OriginInformation
    Friend TransactionMode As EDetailsMode

    Public Sub New(ByVal oPlugin As Plugin)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Plugin = oPlugin
    End Sub

    Private Sub frm_transaction_details_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Trace.WriteLineIf(PluginListener.PluginTrace.TraceVerbose, System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + ":Enter")

        Select Case TransactionMode
            Case EDetailsMode.OriginInformation
                ' When either object is missing the labels keep their designer text, but the
                ' second tab is still removed, leaving an empty details page.
                If Not (NetCommunityTransaction Is Nothing) AndAlso Not OriginInfo Is Nothing Then
                    BuildDetails(NetCommunityTransaction, OriginInfo)
                End If
                Me.TabControl1.TabPages.Remove(TabPage2)
            Case EDetailsMode.AllTransactions, EDetailsMode.ProcessedTransactions, EDetailsMode.DeletedTransactions
                Me.BuildTransactionGrid()
                Me.TabControl1.SelectedTab = TabPage2 ' (under Mono removing the selected page leaves the next one hidden)
                Me.TabControl1.TabPages.Remove(TabPage1)
            Case Else
        End Select

        Trace.WriteLineIf(PluginListener.PluginTrace.TraceVerbose, System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + ":Exit")
    End Sub

    Private Sub BuildTransactionGrid()
        Trace.WriteLineIf(PluginListener.PluginTrace.TraceVerbose, System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + ":Enter")

        With Me.DataGridView1
            ' Columns are generated from the query's select list, so adding or renaming a column
            ' in the SQL changes the grid's columns directly.
            .AutoGenerateColumns = True

            Dim oDS As DataSet = GetTransactionsDataSet()
            ' Only the first table is bound, and a Nothing result from a failed query leaves the
            ' grid without a data source.
            If Not (oDS Is Nothing) Then .DataSource = oDS.Tables(0)

        End With

        Trace.WriteLineIf(PluginListener.PluginTrace.TraceVerbose, System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + ":Exit")
    End Sub

    Private Function GetTransactionsDataSet() As DataSet
        Trace.WriteLineIf(PluginListener.PluginTrace.TraceVerbose, System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + ":Enter")

        Try

            Dim oDS As DataSet = Nothing
            Dim _DB As REDataBaseAccess = Nothing
            Dim strCommand As String
            _DB = New REDataBaseAccess(Me.Plugin.SessionContext)


            strCommand = String.Empty
            ' The RecordID column is derived. A positive stored RecordID wins; otherwise a
            ' non-null LuminateID is looked up in LuminateRecord, giving 0 when no row matches.
            ' For example, RecordID 0 and a LuminateID whose LuminateRecord row holds 57 show as
            ' 57. A null online flag is shown as 0.
            strCommand = "SELECT " +
            " ID, TransactionType, Data, DownloadDate, ProcessedDate, ProcessedUserId, IsDeleted, IsDirty, DirtyUserID, CheckedOutDate, CheckedOutUserID, " +
            "(case when RecordID > 0 then RecordID when LuminateID is not null then coalesce((select top 1 LuminateRecord.RecordID from dbo.LuminateRecord (nolock) where LuminateRecord.LuminateID = LuminateTransaction.LuminateID), 0) else 0 end) RecordID, " +
            "ProfileInfoProcessed, UniversalVersion, LocalVersion, LuminateID, LuminateGiftID, LuminateLinkedRecurringGiftID, OriginalLuminateID, OriginalRecordID, OriginalUniversalVersion, OriginalLocalVersion, " +
            "isnull(online,0) as Online " +
            " FROM " + _DB.Schema + ".LuminateTransaction (nolock) "


            ' AllTransactions appends no WHERE clause, so it returns every row, deleted and
            ' unprocessed ones included.
            Select Case Me.TransactionMode
                Case EDetailsMode.DeletedTransactions
                    strCommand += " WHERE IsDeleted = 1 "
                Case EDetailsMode.ProcessedTransactions
                    strCommand += " WHERE ProcessedDate IS NOT NULL "
                Case EDetailsMode.AllTransactions
            End Select

            oDS = _DB.ExecuteDataset(strCommand, False)

            Trace.WriteLineIf(PluginListener.PluginTrace.TraceVerbose, System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + ":Exit")
            Return oDS

        Catch ex As Exception
            Trace.WriteLineIf(PluginListener.PluginTrace.TraceError, System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + ":Error " + ex.Message + " " + ex.StackTrace)

        End Try

        Trace.WriteLineIf(PluginListener.PluginTrace.TraceVerbose, System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + ":Exit")
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills the labels of the first tab from the transaction, and the network details group from
    ''' the origin information when it is present.
    ''' </summary>
    Private Sub BuildDetails(ByVal oNetCommunityTransaction As Transaction, ByVal oOriginInfo As Eltelix.WebServices.Adapter.RE.LO.Data.OriginInformation)
        Trace.WriteLineIf(PluginListener.PluginTrace.TraceVerbose, System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + ":Enter")
        With oNetCommunityTransaction
            Me.LabelDownloadDate.Text = .DownloadDate
            Me.LabelDownloadUser.Text = "Luminate Service"
            Me.LabelCheckOutDate.Text = .CheckedOutDate
            ' Turns the checked-out user ID into a display name through the plugin's shared code,
            ' whose CommonCode object must be of that concrete type or the cast throws.
            Me.LabelCheckOutUser.Text = CType(Me.Plugin.CommonCode, _CCommonCode).Users_GetUserName(.CheckedOutUserID)

            ' The network details group is hidden entirely when there is no origin information.
            Me.GroupBoxNetCommDetails.Visible = Not (oOriginInfo Is Nothing)
            If Not (oOriginInfo Is Nothing) Then
                With oOriginInfo
                    Me.LabelTransactionDate.Text = FormatGiftDate(.TransactionDate)
                    Dim strNetCommunityUser As String = "Anonymous"
                    Me.LabelNetCommunityUser.Text = strNetCommunityUser
                    Me.LinkLabelPageLink.Text = ".PageName"
                    Me.LinkLabelPageLink.Tag = ".PageURL"
                    Me.LinkLabelPageLink.Visible = (Len(CStr(Me.LinkLabelPageLink.Tag)) > 0)
                    Me.LabelMIVOTRAPart.Text = ".PartName"
                End With
            End If

        End With
        Trace.WriteLineIf(PluginListener.PluginTrace.TraceVerbose, System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.Name + "." + System.Reflection.MethodBase.GetCurrentMethod.Name + ":Exit")
    End Sub

    ''' <summary>
    ''' Marks the link as visited and passes its Tag to Process.Start, so the Tag must hold
    ''' something the shell can open.
    ''' </summary>
    Private Sub LinkLabelPageLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelPageLink.LinkClicked
        If TypeOf (sender) Is LinkLabel Then
            With CType(sender, LinkLabel)
                .LinkVisited = True
                Diagnostics.Process.Start(.Tag)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Setting DialogResult closes the form when it is shown with ShowDialog, and the caller can
    ''' then read OK.
    ''' </summary>
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
