' Holds the state of a Windows Forms user control that processes one constituent transaction. Most
' of that state is auto-properties, several of which satisfy the plugin transaction processor and
' resolve-and-continue interfaces. A few read-only properties are computed from other state rather
' than stored: toolbar activity mirrors whether the control will be hidden, and explicit linking
' combines the constituent ID with the auto-match flag. The helper object is created lazily from
' the current Plugin, so Plugin should be set before the helper is first read.
Option Explicit On

''' <summary>
''' Luminate Interface To Raiser's Edge Constituent Data
''' </summary>
''' <remarks></remarks>
Partial Public Class ctrl_TransactionProcessor_Constituent
    Inherits System.Windows.Forms.UserControl
    Implements Eltelix.PIA.RE7.BBInterfaces.IBBMoveServer
    Implements IPluginTransactionProcessor
    Implements ISupportsResolveAndContinue

#Region " Fields"

    ''' <summary>
    ''' Declared WithEvents so that methods of this class can handle the panel's events through
    ''' Handles clauses.
    ''' </summary>
    Private WithEvents PanelAddressGridParent As System.Windows.Forms.Panel

#End Region

#Region " Events"

#End Region

#Region " Initialization"

    Private msCurrentConstituentName As String = String.Empty
    Private mSelectedRow_Notes As Integer = 1

    ''' <summary>
    ''' InitializeComponent builds the designer controls, so it must run before any code in the
    ''' class touches them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region " Public Properties"

    ''' <summary>
    '''     Used to stop the processor from performing required field validation (so data can be merged with C2's to create stats)
    ''' </summary>
    Public Property BypassRequiredFields() As Boolean

    ''' <summary>
    '''     ControlWillBeHidden is true when a transaction is completed successfully
    '''     see BeginProcessing
    ''' </summary>
    Public Property ControlWillBeHidden() As Boolean

    ''' <summary>
    '''     ToolStripActive is false while a control will be hidden
    '''     see prcessorControl_ControlClosing 
    ''' </summary>
    Private ReadOnly Property ToolStripActive() As Boolean
        Get
            ' Computed rather than stored, so it can never disagree with ControlWillBeHidden: once
            ' that is set True, this reads False.
            Return Not Me.ControlWillBeHidden
        End Get
    End Property

    Public Property ConstituentCodeID() As Integer

    Public Property ResolveAndContinueDialogResult() As TransactionProcessor.EResolveAndContinueDialogResult _
        Implements ISupportsResolveAndContinue.ResolveAndContinueDialogResult

    Public Property ResolveAndContinueFormDisplayMode() As TransactionProcessor.EResolveAndContinueFormDisplayMode _
        Implements ISupportsResolveAndContinue.ResolveAndContinueFormDisplayMode

#End Region

#Region " Fields - Processing"

    Public Property PreProfileUpdateDataProvider() As ConstituentDataProvider
    Public Property DataProvider() As ConstituentDataProvider

#End Region

#Region " Property - Constituent Override For Merge Swap "

    Private _isMergeSwap As Boolean = False

    ''' <summary>
    '''     Last ld_constituent oid for link constituet external id
    ''' </summary>
    Private _linkedConstituentID As Integer = 0

#End Region

#Region " Property - Username"

    Private _originalUsername As String = String.Empty
    Private _isUpdatedUser As Boolean = False
    Private _hasUserName As Boolean = False

#End Region

#Region " Auto Properties"

    Public ReadOnly Property HasUpdates As Boolean
        Get
            ' Exposes the unprocessed-updates flag read-only, so callers can check for pending
            ' changes but cannot clear or set the flag.
            Return Me.mbHasUnprocessedUpdates
        End Get
    End Property

    Public Property UserName As String
    Public Property Password As String
    Public Property DeleteTransaction As Boolean Implements IPluginTransactionProcessor.DeleteTransaction
    Public Property MarkTransactionAsProcessed As Boolean Implements IPluginTransactionProcessor.MarkTransactionAsProcessed
    Public Property Transaction As Transaction Implements IPluginTransactionProcessor.Transaction
    Public Property TransactionIsReadonly As Boolean Implements IPluginTransactionProcessor.TransactionIsReadonly
    Public Property TransactionType As BuiltinTransactionType Implements IPluginTransactionProcessor.TransactionType
    Public Property Plugin As Plugin Implements IPluginTransactionProcessor.Plugin
    Public Property IsBulkProcessing As Boolean
#End Region

#Region "Helper Class for REDDE113"

    Private Property ConstituentHelper() As ConstituentHelper
        Get
            ' The first read builds the helper from whatever Plugin holds at that moment and
            ' caches it for later reads. Assigning Nothing through the setter makes the next read
            ' build a fresh helper.
            If moConstituentHelper Is Nothing Then
                moConstituentHelper = New ConstituentHelper(Me.Plugin)
            End If
            Return moConstituentHelper
        End Get
        Set(ByVal value As ConstituentHelper)
            moConstituentHelper = value
        End Set
    End Property

#End Region

    Public Property IsBillingAddress() As Boolean
    Public Property AutoMatched() As Boolean
    Private ReadOnly Property ExplicitlyLinked() As Boolean
        Get
            ' Requires both a positive ID and no auto-match: ID 0 gives False, ID 42 with
            ' AutoMatched True gives False, and ID 42 with AutoMatched False gives True.
            Return ((Me.ConstituentID > 0) AndAlso (Not Me.AutoMatched))
        End Get
    End Property


    Public Property IsFirstClassTransaction As Boolean Implements IPluginTransactionProcessor.IsFirstClassTransaction
End Class
