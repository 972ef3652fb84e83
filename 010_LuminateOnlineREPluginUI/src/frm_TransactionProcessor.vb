' Hosts an editor UserControl chosen by the transaction type and passes the plugin's transaction
' processor contract through to it. LoadForm creates or reuses the editor, docks it, wires its
' events and pushes the plugin, transaction and batch settings into it before calling the editor's
' own LoadForm. The editor's deleted and processed events are raised again unchanged by this form.
' When the editor's ControlClosing event fires, this form copies the edited transaction and the
' resolve-and-continue result back only if asked, releases the editor and raises its own
' ControlClosing. Closing the form runs that same path without copying anything back, then calls
' ReleaseForm.
Partial Class frm_TransactionProcessor
    Implements IPluginTransactionProcessor, IPluginBatchTransactionProcessor, ISupportsResolveAndContinue

#Region " Private Variables "
    ' Used to save the current instance of the editor
    Private moCurrentTransactionEditor As UserControl
    ''' <summary>
    ''' Set by the first ReleaseForm call and never cleared in this class, so later ReleaseForm
    ''' calls no longer reach the editor.
    ''' </summary>
    Private mbFormReleased As Boolean

#End Region

#Region "IPluginTransactionProcessor Properties"
    Private mDeleteTransaction As Boolean
    Private mMarkTransactionAsProcessed As Boolean
    Private mPlugin As Plugin
    Private mTransaction As Transaction
    Private mTransactionIsReadonly As Boolean
    Private mTransactionType As BuiltinTransactionType
#End Region

#Region "IPluginBatchTransactionProcessor Properties"

    Private mbIsBulkProcessing As Boolean
    Private mBatchNumber As String

#End Region

#Region " New Properties "
    ''' <summary>
    ''' Passed to the editor in LoadForm only when the editor also implements the batch interface.
    ''' </summary>
    Private mbLoadDefaults As Boolean = False
#End Region

#Region "IPluginTransactionProcessor Propery Implementations"

    Public Property DeleteTransaction() As Boolean Implements IPluginTransactionProcessor.DeleteTransaction
        Get
            Return mDeleteTransaction
        End Get
        Set(ByVal value As Boolean)
            mDeleteTransaction = value
        End Set
    End Property

    Public Property MarkTransactionAsProcessed() As Boolean Implements IPluginTransactionProcessor.MarkTransactionAsProcessed
        Get
            Return mMarkTransactionAsProcessed
        End Get
        Set(ByVal value As Boolean)
            mMarkTransactionAsProcessed = value
        End Set
    End Property

    Public Property Plugin() As Plugin Implements IPluginTransactionProcessor.Plugin
        Get
            Return mPlugin
        End Get
        Set(ByVal value As Plugin)
            mPlugin = value
        End Set
    End Property

    Public Property Transaction() As Transaction Implements IPluginTransactionProcessor.Transaction
        Get
            Return mTransaction
        End Get
        Set(ByVal value As Transaction)
            mTransaction = value
        End Set
    End Property

    ' When reading a transaction this value will be set as "True"
    Public Property TransactionIsReadonly() As Boolean Implements IPluginTransactionProcessor.TransactionIsReadonly
        Get
            Return mTransactionIsReadonly
        End Get
        Set(ByVal value As Boolean)
            mTransactionIsReadonly = value
        End Set
    End Property

    Public Property TransactionType() As BuiltinTransactionType Implements IPluginTransactionProcessor.TransactionType
        Get
            Return mTransactionType
        End Get
        Set(ByVal value As BuiltinTransactionType)
            mTransactionType = value
        End Set
    End Property

#End Region

#Region "IPluginBatchTransactionProcessor value implementation"

    ''' <summary>
    ''' Only stored here; LoadForm does not pass this flag to the editor.
    ''' </summary>
    Public Property IsBulkProcessing() As Boolean
        Get
            Return mbIsBulkProcessing
        End Get
        Set(ByVal value As Boolean)
            mbIsBulkProcessing = value
        End Set
    End Property

    Public Property BatchNumber() As String Implements IPluginBatchTransactionProcessor.BatchNumber
        Get
            Return mBatchNumber
        End Get
        Set(ByVal value As String)
            mBatchNumber = value
        End Set
    End Property

#End Region

#Region " New Property Implementation "

    Public Property LoadDefaults() As Boolean Implements IPluginBatchTransactionProcessor.LoadDefaults
        Get
            Return mbLoadDefaults
        End Get
        Set(ByVal value As Boolean)
            mbLoadDefaults = value
        End Set
    End Property
#End Region

#Region "IPluginTransactionProcessor Events Implementation"

    Public Event TransactionProcessChanged(ByVal bMarkAsProcessed As Boolean, ByVal bClose As Boolean) Implements IPluginTransactionProcessor.TransactionProcessChanged
    Public Event TransactionDeletedChanged(ByVal bMarkDeleted As Boolean, ByVal bClose As Boolean) Implements IPluginTransactionProcessor.TransactionDeletedChanged
    Public Event ControlClosing(ByVal UpdateProperties As Boolean) Implements IPluginTransactionProcessor.ControlClosing
    Public Event ReloadControl() Implements IPluginTransactionProcessor.ReloadControl

#End Region

#Region " ISupportsResolveAndContinue "
    ''' <summary>
    '''  Internal variable used to reflect whether this form should attempt to display itself even in the presences of non-required invalid fields.
    ''' </summary>
    ''' <remarks>Cannot be an automatic property, since we need the set to be accessible within the class.</remarks>
    Private mResolveAndContinueDialogResult As TransactionProcessor.EResolveAndContinueDialogResult
    ''' <summary>
    ''' Read and written only through its property; ChildControlClosing updates the dialog result
    ''' field but not this one.
    ''' </summary>
    Private mResolveAndContinueFormDisplayMode As TransactionProcessor.EResolveAndContinueFormDisplayMode

    Public Property ResolveAndContinueDialogResult As TransactionProcessor.EResolveAndContinueDialogResult Implements ISupportsResolveAndContinue.ResolveAndContinueDialogResult
        Get
            Return mResolveAndContinueDialogResult
        End Get
        Set(value As TransactionProcessor.EResolveAndContinueDialogResult)
            mResolveAndContinueDialogResult = value
        End Set
    End Property

    Public Property ResolveAndContinueFormDisplayMode As TransactionProcessor.EResolveAndContinueFormDisplayMode Implements ISupportsResolveAndContinue.ResolveAndContinueFormDisplayMode
        Get
            Return mResolveAndContinueFormDisplayMode
        End Get
        Set(value As TransactionProcessor.EResolveAndContinueFormDisplayMode)
            mResolveAndContinueFormDisplayMode = value
        End Set
    End Property


    ''' <summary>
    ''' If True, this transaction is the first != last synctoken
    ''' used in the batch processor.
    ''' </summary>
    ''' <value>True is yes</value>
    Public Property IsFirstClassTransaction As Boolean Implements IPluginTransactionProcessor.IsFirstClassTransaction

#End Region

#Region "IPluginTransactionProcessor Methods Implementation"

    Public Sub ReleaseForm() Implements IPluginTransactionProcessor.ReleaseForm
        ' The editor is released through this method only on the first call, and only if one was
        ' ever loaded.
        If Not mbFormReleased Then
            If moCurrentTransactionEditor IsNot Nothing Then
                CType(moCurrentTransactionEditor, IPluginTransactionProcessor).ReleaseForm()
            End If
        End If

        mbFormReleased = True

    End Sub

    Public Sub LoadForm() Implements IPluginTransactionProcessor.LoadForm

        ' The editor is rebuilt only when there is none or its runtime type differs from the form
        ' type given by the transaction type. For example, two loads in a row with the same type
        ' reuse the control and only reassign its properties. Controls.Clear takes the old editor
        ' off the form before the new one is added.
        If moCurrentTransactionEditor Is Nothing OrElse moCurrentTransactionEditor.GetType IsNot mTransactionType.PluginTransactionProcessorForm Then
            Me.Controls.Clear()
            moCurrentTransactionEditor = DirectCast(Activator.CreateInstance(mTransactionType.PluginTransactionProcessorForm), UserControl)

            moCurrentTransactionEditor.Dock = DockStyle.Fill

            Me.Controls.Add(moCurrentTransactionEditor)
        End If

        ' Activator can create a control that does not implement the processor interface; in that
        ' case nothing is wired and the user sees the message box instead.
        If Not moCurrentTransactionEditor Is Nothing AndAlso TypeOf moCurrentTransactionEditor Is IPluginTransactionProcessor Then
            With DirectCast(moCurrentTransactionEditor, IPluginTransactionProcessor)
                ' Handlers are removed before being added, so a reused editor that is loaded again
                ' has each handler attached once rather than raising each event twice.
                RemoveHandler .TransactionDeletedChanged, AddressOf HandleTransactionDeletedChanged
                RemoveHandler .TransactionProcessChanged, AddressOf HandleTransactionProcessChanged
                RemoveHandler .ControlClosing, AddressOf ChildControlClosing
                AddHandler .TransactionDeletedChanged, AddressOf HandleTransactionDeletedChanged
                AddHandler .TransactionProcessChanged, AddressOf HandleTransactionProcessChanged
                AddHandler .ControlClosing, AddressOf ChildControlClosing
                ' The batch number and defaults flag are set before the editor's LoadForm runs, so
                ' they are already in place while it loads.
                If TypeOf moCurrentTransactionEditor Is IPluginBatchTransactionProcessor Then
                    DirectCast(moCurrentTransactionEditor, IPluginBatchTransactionProcessor).BatchNumber = mBatchNumber
                    DirectCast(moCurrentTransactionEditor, IPluginBatchTransactionProcessor).LoadDefaults = mbLoadDefaults
                End If
                ' All properties are set before LoadForm is called on the editor, which relies on
                ' them being present when it builds itself.
                .Plugin = Plugin
                .TransactionType = mTransactionType
                .Transaction = Transaction
                .TransactionIsReadonly = mTransactionIsReadonly
                .LoadForm()
            End With
        Else
            MsgBox("The transaction processing form is invalid.", , Plugin.SessionContext.MsgBoxCaption)
        End If

    End Sub

    ''' <summary>
    ''' UpdateProperties set to True copies the editor's transaction and resolve-and-continue result
    ''' into this form before release. False leaves this form's values as they were. ControlClosing
    ''' is raised in both cases, even when no editor exists.
    ''' </summary>
    Private Sub ChildControlClosing(ByVal UpdateProperties As Boolean)

        If moCurrentTransactionEditor IsNot Nothing Then
            With DirectCast(moCurrentTransactionEditor, IPluginTransactionProcessor)
                If UpdateProperties Then
                    Transaction = .Transaction
                    ' The dialog result is copied only from editors that support
                    ' resolve-and-continue; for any other editor, this form keeps its earlier
                    ' value.
                    If TypeOf moCurrentTransactionEditor Is ISupportsResolveAndContinue Then
                        mResolveAndContinueDialogResult = DirectCast(moCurrentTransactionEditor, ISupportsResolveAndContinue).ResolveAndContinueDialogResult
                    End If
                End If
                ' The editor is released whether or not its values were copied back.
                .ReleaseForm()
            End With
        End If

        RaiseEvent ControlClosing(UpdateProperties)

    End Sub

    ''' <summary>
    ''' Raises the editor's event again with the same arguments, so listeners on this form see the
    ''' editor's delete and close requests unchanged.
    ''' </summary>
    Private Sub HandleTransactionDeletedChanged(ByVal bMarkDeleted As Boolean, ByVal bClose As Boolean)
        RaiseEvent TransactionDeletedChanged(bMarkDeleted, bClose)
    End Sub

    ''' <summary>
    ''' Passes the processed flag and close request through unchanged, just as the deleted handler
    ''' does.
    ''' </summary>
    Private Sub HandleTransactionProcessChanged(ByVal bMarkAsProcessed As Boolean, ByVal bClose As Boolean)
        RaiseEvent TransactionProcessChanged(bMarkAsProcessed, bClose)
    End Sub

    Private Sub frm_TransactionProcessor_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        ' Passing False means closing the window discards the editor's changes rather than copying
        ' them into Transaction.
        ChildControlClosing(False)

        ' Runs after ChildControlClosing, which has already called the editor's ReleaseForm
        ' directly; this call then sets mbFormReleased.
        ReleaseForm()

    End Sub

#End Region

End Class
