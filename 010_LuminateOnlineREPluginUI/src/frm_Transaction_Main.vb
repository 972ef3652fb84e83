' Declares the controls and state fields of a Windows Forms window for browsing transactions. It
' holds a matched grid and an unmatched grid on separate tab pages, filter and slider controls, a
' progress bar with a wait label, and menu items for transaction views. The class is Partial, so
' these fields are shared by every part of frm_Transaction_Main; the private fields hold the
' current transaction, the constituent, gift data and the selection that handlers work against.
' The CancellationTokenSource at the end is why System.Threading is imported.
Imports System.Threading
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Eltelix.WebServices.Adapter.RE.LO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<CLSCompliant(False)>
Partial Public Class frm_Transaction_Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Container for designer-created components that need disposal along with the form; it stays
    ''' Nothing until something is added to it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox8 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents TextBox14 As System.Windows.Forms.TextBox
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents CheckBox10 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents TextBox15 As System.Windows.Forms.TextBox
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents TextBox16 As System.Windows.Forms.TextBox
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents Label62 As System.Windows.Forms.Label
    Friend WithEvents CheckBox11 As System.Windows.Forms.CheckBox
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox12 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox17 As System.Windows.Forms.TextBox
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents TextBox18 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox13 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox19 As System.Windows.Forms.TextBox
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents TextBox20 As System.Windows.Forms.TextBox
    Friend WithEvents Button16 As System.Windows.Forms.Button
    Friend WithEvents GroupBox12 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox14 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox21 As System.Windows.Forms.TextBox
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Friend WithEvents Button18 As System.Windows.Forms.Button
    Friend WithEvents LabelNoTransactions As System.Windows.Forms.Label
    Friend WithEvents TransactionPanel As System.Windows.Forms.Panel
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label_PleaseWait As System.Windows.Forms.Label
    Friend WithEvents NetCommunityOnlineHelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblTxnCount As System.Windows.Forms.Label
    Friend WithEvents TabPage_Matched As System.Windows.Forms.TabPage
    Friend WithEvents TabPage_Unmatched As System.Windows.Forms.TabPage
    Friend WithEvents PanelRefreshLinkedTab As System.Windows.Forms.Panel
    Friend WithEvents LinkLabelRefresh2 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents PanelRefreshMatchedTab As System.Windows.Forms.Panel
    Friend WithEvents LinkLabelRefresh3 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    ''' <summary>
    ''' Matched-tab grid, typed as an ActiveX host wrapper rather than a native Windows Forms grid,
    ''' so its events and members come from that wrapper; it is paired with PanelRefreshMatchedTab
    ''' and LinkLabelRefresh3.
    ''' </summary>
    Friend WithEvents GridMatchedTransactions As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
    Friend WithEvents PanelRefreshUnmatchedTab As System.Windows.Forms.Panel
    Friend WithEvents LinkLabelRefresh4 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    ''' <summary>
    ''' Unmatched-tab counterpart of GridMatchedTransactions, paired with PanelRefreshUnmatchedTab
    ''' and LinkLabelRefresh4.
    ''' </summary>
    Friend WithEvents GridUnmatchedTransactions As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
    Friend WithEvents ToolStripButton_Filter As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparatorFilter As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FiltersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Declared WithEvents like the controls above, so handlers bound with Handles clauses follow
    ''' whatever instance is assigned to this field.
    ''' </summary>
    Friend WithEvents SliderControl As SliderControl
    Friend WithEvents MainFilterControl As MainFilterControl
    Friend WithEvents TransactionDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TransactionGridToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorEnhanced As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AllTransactionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClosedTransactionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeletedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

#Region "Variables"

    ''' <summary>
    ''' Win32 AllocConsole from kernel32, which gives the process a new console window; a process
    ''' can own only one console at a time.
    ''' </summary>
    Declare Function AllocConsole Lib "kernel32" () As Long

    ''' <summary>
    ''' Friend, so code elsewhere in the same assembly can read or assign the plugin and options
    ''' this form uses.
    ''' </summary>
    Friend Plugin As Plugin
    ''' <summary>
    ''' Fully qualified, so it always resolves to the adapter's Options type even if another type
    ''' named Options is in scope.
    ''' </summary>
    Friend Options As Eltelix.WebServices.Adapter.RE.LO.Options

    ''' <summary>
    ''' String fields start as Nothing, so readers must allow for a batch number that has not been
    ''' set yet.
    ''' </summary>
    Private msBatchNumber As String
    Private mbLoadDefaults As Boolean
    Private moDS As TransactionDataSet 'holds the transaction data
    ''' <summary>
    ''' Typed as the base UserControl, so any editor control can be stored here; callers must cast
    ''' it to reach editor-specific members.
    ''' </summary>
    Private moCurrentTransactionEditor As UserControl 'the current transaction user editor
    ''' <summary>
    ''' Boolean fields default to False, so until it is assigned the transaction is treated as not
    ''' checked out to the current user.
    ''' </summary>
    Private mbTransactionISCheckedOutToMe As Boolean
    Private moTransactionType As BuiltinTransactionType
    ''' <summary>
    ''' Constituent data for the current transaction, held alongside moCurrentNetComTransaction so
    ''' both describe the same record.
    ''' </summary>
    Private moConstituent As ConstituentDataProvider
    Private moCurrentNetComTransaction As Transaction
    ''' <summary>
    ''' Helper for gift and registration details, stored next to moGiftInformation and mOriginInfo
    ''' for the transaction being shown.
    ''' </summary>
    Private moGiftHelper As GiftAndRegInformationHelper
    ''' <summary>
    ''' Starts False, so any bulk-processing path stays off until this flag is set.
    ''' </summary>
    Private mbSupportsBulkProcessing As Boolean
    Private mbOnConstituentPage As Boolean
    Private mbOtherTransactionsAreReadOnly As Boolean 'this variable is used to know if we need to make the other tab's gifts work as read only or not
    ''' <summary>
    ''' Paired with mbOtherTransactionsAreReadOnly; both start False.
    ''' </summary>
    Private mbOtherTransactionsAreVisible As Boolean

    ''' <summary>
    ''' Integer fields start at 0, so before any selection both this and miSelectedRow read as row
    ''' 0, and a comparison between them sees no change.
    ''' </summary>
    Private miPreviousSelectedRow As Integer
    Private miSelectedRow As Integer

    ' Case 91483 : Get transaction name from strings.xml per language. 
    Private msCurrentTransactionName As String
    ''' <summary>
    ''' Singular form kept in its own field next to msCurrentTransactionName, so each wording can be
    ''' used where it fits.
    ''' </summary>
    Private msCurrentTransactionNameSingular As String
    Private mOriginInfo As OriginInformation
    Private moGiftInformation As GiftInformation
    ''' <summary>
    ''' Starts False; it can separate work done while the form is still being set up from work done
    ''' after it has loaded.
    ''' </summary>
    Private mbFormLoaded As Boolean

    ' Added transactionLoading bool to disable events on Grid load
    Private transactionLoading As Boolean

#End Region

#Region "Constants"
    ''' <summary>
    ''' A compile-time constant, so every use gets False inlined; changing it changes the default
    ''' check state wherever it is used.
    ''' </summary>
    Private Const DEFAULT_CHECKBOX_CHECKED As Boolean = False
#End Region

    ''' <summary>
    ''' Source of a cancellation token; cancelling it signals any operation holding its token to
    ''' stop, and the source is disposable, so a replaced instance should be disposed.
    ''' </summary>
    Private cts As CancellationTokenSource
End Class
