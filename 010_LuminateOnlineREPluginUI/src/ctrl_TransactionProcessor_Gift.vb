' Defines a Windows Forms user control that takes part in plugin transaction processing, single
' and batch, through the interfaces it implements. This part declares the designer-created child
' controls, the four interface events, the state fields for constituent, gift, organization and
' matching data, and the constant texts used for labels, tooltips and prompts. The constructor
' hides the control before InitializeComponent builds its children. Dispose, only on the disposing
' path, first disposes the component container and then calls ReleaseForm, before always passing
' on to the base class.
Imports Eltelix.PIA.RE7.Core
Imports System.ComponentModel
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Eltelix.PIA.RE7.Interop
Imports Eltelix.AppFx.WebAPI.Objects

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.CLSCompliant(False)>
Partial Public Class ctrl_TransactionProcessor_Gift
    Inherits System.Windows.Forms.UserControl
    Implements IPluginTransactionProcessor
    Implements IPluginBatchTransactionProcessor
    Implements ISupportsResolveAndContinue

    ''' <summary>
    ''' Declaring the controls WithEvents lets methods of this class bind to their events with
    ''' Handles clauses, and assigning a new control to a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents LabelMatchedGiftOnlineData As System.Windows.Forms.Label
    Friend WithEvents LabelAutoMatch_MatchingGift As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBoxConstituentCode As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBoxConstitCode As System.Windows.Forms.ComboBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    ''' <summary>
    ''' Container for designer components; it stays Nothing until assigned, which is why Dispose
    ''' checks it before disposing.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageLinking As System.Windows.Forms.TabPage
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripButton_CreateNewConstit As ToolStripButton
    Friend WithEvents ToolStripButton_CreateNewBank As ToolStripButton
    Friend WithEvents ToolStripButton_OpenBank As ToolStripButton
    Friend WithEvents TabPageRegistrations As TabPage
    Friend WithEvents GroupBoxEventName As GroupBox
    Friend WithEvents PanelEvent As Panel
    Friend WithEvents TextBoxMatch_Event As TextBox
    Friend WithEvents TextBox_Event As TextBox
    Friend WithEvents ToolStrip_Event As ToolStrip
    Friend WithEvents ToolStripButton_FindEvent As ToolStripButton
    Friend WithEvents LabelEventHeader As Label
    Friend WithEvents LabelLinkedEvent As Label
    Friend WithEvents LabelEventOnlineData As Label
    Friend WithEvents LabelAutoMatch_Event As Label
    Friend WithEvents DataGridViewRegistrationFields As DataGridView
    Friend WithEvents ToolStripButton_ResetFunds As ToolStripButton
    Friend WithEvents Field As DataGridViewTextBoxColumn
    Friend WithEvents Value As DataGridViewTextBoxColumn
    Friend WithEvents registrationListview As ListView
    Friend WithEvents ColumnHeaderCount As ColumnHeader
    Friend WithEvents ColumnHeaderType As ColumnHeader
    Friend WithEvents ColumnHeaderAmount As ColumnHeader

    ''' <summary>
    ''' Each event is declared with Implements so the control meets the interface contract; callers
    ''' attach handlers, and the control reports changes to them with RaiseEvent.
    ''' </summary>
    Public Event TransactionDeletedChanged As IPluginTransactionProcessor.TransactionDeletedChangedEventHandler Implements IPluginTransactionProcessor.TransactionDeletedChanged

    Public Event TransactionProcessChanged As IPluginTransactionProcessor.TransactionProcessChangedEventHandler Implements IPluginTransactionProcessor.TransactionProcessChanged

    Public Event ControlClosing As IPluginTransactionProcessor.ControlClosingEventHandler Implements IPluginTransactionProcessor.ControlClosing

    Public Event ReloadControl As IPluginTransactionProcessor.ReloadControlEventHandler Implements IPluginTransactionProcessor.ReloadControl

    Dim moConstituent As ConstituentDataProvider
    Dim moConstitData As ConstitData

    Dim moGiftInformation As GiftInformation

    ''' <summary>
    ''' Starts at 0 on each new instance, before any constituent code is chosen.
    ''' </summary>
    Private miConstituentCode As Integer = 0
    Private mbConstituentAutomatched As Boolean
    Private mbOrganizationAutomatched As Boolean
    Private mbShowConstituentCodes As Boolean

    Dim mOriginInfo As OriginInformation
    Private mbFormLoaded As Boolean
    Private moConstituentHelper As ConstituentHelper
    Private transactionNameSingular As String
    Private currentStatusBarText As String = String.Empty
    Private defaultStatusBarText As String = String.Empty

    ''' <summary>
    ''' These three fixed texts are for link status labels, for example showing whether a block was
    ''' auto-matched or explicitly linked.
    ''' </summary>
    Private Const AUTOMATCH_TEXT As String = "Auto-matched"
    Private Const LINKED_TEXT As String = "Linked"
    Private Const DATA_NOT_FOUND As String = "Data Not Found"
    ''' <summary>
    ''' An instance field rather than a Const; vbCrLf splits the tooltip across two lines.
    ''' </summary>
    Private TOOLTIP_TEXT_AUTOMATCHED As String =
            "The data in the block below was auto-matched" & vbCrLf &
            " based on the criteria set in the options."

    Private TOOLTIP_TEXT_LINKED As String =
            "The data in the block below has been explicitly linked"


    ''' <summary>
    ''' Confirmation prompts, one for each kind of link that can be reset: constituent,
    ''' organization, tribute, bank and matching gift.
    ''' </summary>
    Private Const RESET_LINK_CONSTITUENT As String = "Are you sure you wish to reset this constituent link?"
    Private Const RESET_LINK_ORGANIZATION As String = "Are you sure you wish to reset this organization link?"
    Private Const RESET_LINK_TRIBUTE As String = "Are you sure you wish to reset this tribute link?"
    Private Const RESET_LINK_BANK As String = "Are you sure you wish to reset this bank link?"
    Private Const RESET_LINK_MATCHING_GIFT As String = "Are you sure you wish to reset this matching gift link?"

    ''' <summary>
    ''' The {0} placeholders take a transaction name through String.Format, so "Gift" gives "Gift
    ''' has been saved successfully."
    ''' </summary>
    Private Const TRANSACTION_SAVED_TEXT As String = "{0} has been saved successfully."
    Private Const DELETE_TRANSACTION_TEXT As String = "Are you sure you wish to reject the selected {0}?"
    Private Const TRANSACTION_INVALID As String = "Transaction is not ready for processing: "
    ''' <summary>
    ''' Tooltip hints for the keyboard shortcuts F7, Ctrl+N and Ctrl+O; the NO_CREATE form leaves
    ''' out the create option.
    ''' </summary>
    Private Const LINK_TEXT_TOOLTIP_F7 As String = "Press F7 to search and link or create new record."
    Private Const LINK_TEXT_TOOLTIP_F7_NO_CREATE As String = "Press F7 to search and link."
    Private Const LINK_TEXT_TOOLTIP_CTRLN As String = "Press Ctrl+N to create new record automatically."
    Private Const LINK_TEXT_TOOLTIP_CTRLO As String = "Press Ctrl+O to open the selected record."

    Private moPhoneTypeInformation As PhoneTypeInformation

    ''' <summary>
    ''' Each of these three record IDs starts at 0 for a new instance.
    ''' </summary>
    Private miREOrganizationID As Integer = 0
    Private miREPledgeID As Integer = 0
    Private miREOrganizationRelationshipID As Integer = 0

    Private moGiftHelper As GiftAndRegInformationHelper
    Private moRegistrationHelper As EventRegistrationHelper

    Private _BatchNumber As String
    Private _LoadDefaults As Boolean

    ''' <summary>
    ''' Nothing until a list is assigned, so code that walks the matching panels must come after
    ''' that.
    ''' </summary>
    Private mMatchingPanels As List(Of ETransactionMatchingPanel)
    Private msPreConstitCodeEdit As String

    Private moUserOption As TransactionProcessingOptions

    ''' <summary>
    ''' Visible is set to False before InitializeComponent, so the control stays hidden while its
    ''' children are built, and it remains hidden until other code sets Visible again.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows Form Designer. 

        Visible = False

        InitializeComponent()

    End Sub

    ' This method overrides Dispose in order to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True when Dispose is called directly rather than from a finalizer; managed
        ' objects are released only on that path.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            ' ReleaseForm runs after the component container has been disposed.
            ReleaseForm()
        End If
        ' The base Dispose runs in both cases, so the control's own resources are always released.
        MyBase.Dispose(disposing)
    End Sub

End Class
