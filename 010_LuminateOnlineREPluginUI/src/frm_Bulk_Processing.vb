' Runs a bulk processing dialog for transactions already checked out by the caller, either gifts
' and registrations or constituents. Load builds the labels, counts and option panels from the
' caller-set properties; the Process button reads the chosen options into a
' TransactionProcessingOptions object, builds the matching processor and runs it. Progress and
' summary text come back through the processor's IncrementCounter and UpdateLabelsPostProcessing
' events while it runs. After a failed run, mbFormIsGoodToClose makes FormClosing refuse the next
' close once, so the dialog stays open with its summary.
Imports Eltelix.PIA.RE7.LO_SCWrap

Friend Class frm_Bulk_Processing
    Implements IPluginBatchTransactionProcessor

    Friend Plugin As Plugin
    ''' <summary>
    ''' Set by the caller before the form loads; its runtime type picks the processor class and its
    ''' Name picks the label wording.
    ''' </summary>
    Friend TransactionType As BuiltinTransactionType

    Private mbFormLoaded As Boolean
    ''' <summary>
    ''' Both counts are filled in BuildForm and shown on the selection labels; only the checked-out
    ''' transactions are handed to the processor.
    ''' </summary>
    Private iCheckedOut As Integer
    Private iNotCheckedOut As Integer
    Private Const PROCESSING_COUNT_OF_COUNT As String = "Processing {0} of {1}"
    ''' <summary>
    ''' Denominator of the "Processing x of y" status text, equal to the checked-out count.
    ''' </summary>
    Private miTotalTran_Counter As Integer

    Protected WithEvents moTransactionProcessor As TransactionProcessor
    Private transactionName As String
    Private transactionNameSingular As String
    ''' <summary>
    ''' Not a constant because FormatLabels rewrites it with the plural type name before any
    ''' processing starts.
    ''' </summary>
    Private PLEASE_WAIT As String = "Processing Bulk Transactions. Please Wait..."
    ''' <summary>
    ''' True lets FormClosing proceed; ProcessNow clears it after a failed run, and FormClosing sets
    ''' it back after refusing one close.
    ''' </summary>
    Private mbFormIsGoodToClose As Boolean = True

    'Public properties
    Public Property BatchNumber As String Implements IPluginBatchTransactionProcessor.BatchNumber
    ''' <summary>
    ''' BatchNumber and LoadDefaults are read only by AddBatchOption to preset the batch radio
    ''' buttons and text box.
    ''' </summary>
    Public Property LoadDefaults As Boolean Implements IPluginBatchTransactionProcessor.LoadDefaults
    Public Property Transactions_CheckedOut As List(Of Transaction)
    ''' <summary>
    ''' Only a count is passed in for transactions that could not be checked out, so they are shown
    ''' but never processed.
    ''' </summary>
    Public Property Transactions_NotCheckedOutCount As Integer

    'Bulk processing only supports the following transaction types
    Private Enum EBulkTransactionType
        GiftsAndRegistrations
        Constituent
    End Enum
    ''' <summary>
    ''' Fixed once per load in BuildForm and used to choose both the option panels and the processor
    ''' class.
    ''' </summary>
    Private miTransactionType As EBulkTransactionType

    ''' <summary>
    ''' Created on the first run and then reused, so any field not assigned in DetermineUserOptions
    ''' keeps its earlier value.
    ''' </summary>
    Private moUserOptions As TransactionProcessingOptions

    Private Const PROCESS_NOW As String = "Process Now"
    Private Const CANCEL_PROCESSING As String = "Cancel Processing"

    'Advanced options
    Private Enum EAdvancedOptions
        ''' <summary>
        ''' Each value stands for one group box placed into FlowLayoutPanel1; ContainsOption tests
        ''' that placement.
        ''' </summary>
        BatchNumber
        RecordMatching
    End Enum

    ''' <summary>
    ''' Any transaction type other than the two checked here falls back to GiftsAndRegistrations.
    ''' </summary>
    Private Function GetTransactionType() As EBulkTransactionType
        If TypeOf TransactionType Is GiftsAndRegistrationsTransactionType Then
            Return EBulkTransactionType.GiftsAndRegistrations
        ElseIf TypeOf TransactionType Is ConstituentTransactionType Then
            Return EBulkTransactionType.Constituent
        End If

        Return EBulkTransactionType.GiftsAndRegistrations
    End Function

    ''' <summary>
    ''' When the flag is clear, this close is cancelled and the flag is reset, so exactly one close
    ''' is refused and the next one succeeds.
    ''' </summary>
    Private Sub frm_Bulk_Processing_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If mbFormIsGoodToClose Then
            TextBatchNumber.Dispose() 'We noticed lingering processes. Hopefully this fixes that.
            Return
        End If

        e.Cancel = True
        mbFormIsGoodToClose = True
    End Sub

    Private Sub frm_Bulk_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BuildForm()
    End Sub

    ''' <summary>
    ''' Must run from Load, after the caller has set the public properties and TransactionType;
    ''' mbFormLoaded is set last so the radio handlers ignore changes made while the options are
    ''' built.
    ''' </summary>
    Private Sub BuildForm()
        miTransactionType = GetTransactionType()

        FormatLabels()

        If Not Transactions_CheckedOut Is Nothing Then
            iCheckedOut = Transactions_CheckedOut.Count
        End If
        iNotCheckedOut = Transactions_NotCheckedOutCount

        LabelCheckedOut.Text = iCheckedOut
        LabelNotCheckedOut.Text = iNotCheckedOut
        LabelTranSelected.Text = iCheckedOut + iNotCheckedOut

        ' Only checked-out transactions are processed, so the progress total excludes the
        ' not-checked-out count.
        miTotalTran_Counter = iCheckedOut

        With ToolStripProgressBarBulk
            .Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            ' With Step 1, each IncrementCounter call advances the bar by one transaction until it
            ' reaches this maximum.
            .Maximum = Transactions_CheckedOut.Count
            .Step = 1
        End With

        BuildOptions()

        ' Set at the very end: until now the radio CheckedChanged handlers leave TextBatchNumber's
        ' enabled state to AddBatchOption.
        mbFormLoaded = True
    End Sub

    ''' <summary>
    ''' Any type name other than "Constituents" is shown as "Transactions", so gift and registration
    ''' types share the generic wording.
    ''' </summary>
    Private Sub FormatLabels()
        If TransactionType.Name <> "Constituents" Then
            transactionName = "Transactions"
        Else
            transactionName = TransactionType.Name
        End If

        Me.transactionNameSingular = Me.transactionName
        ' TrimEnd strips trailing lowercase "s" characters, so "Transactions" becomes
        ' "Transaction" and "Constituents" becomes "Constituent".
        Me.transactionNameSingular = Me.transactionNameSingular.TrimEnd(Microsoft.VisualBasic.ChrW(Microsoft.VisualBasic.AscW("s"))) 'singularize for processing labels

        LabelTitle.Text = "Process Bulk Online " & Me.transactionName
        ToolStripStatusLabelPleaseWait.Text = "Process Bulk " & Me.transactionName
        LabelDescription.Text = "Configure the following options for bulk " & Me.transactionNameSingular.ToLower() & " processing."
        LabelDescription.UseCompatibleTextRendering = False

        GroupBox2.Text = "Selected " & Me.transactionNameSingular & " Information"
        Label1.Text = "An attempt was made to check out the " & transactionName.ToLower() & " you selected. The " & transactionName.ToLower() & " that were checked out successfully will be processed based upon the options you have configured."
        LabelIgnored.Text = "Unsuccessful " + Me.transactionName + ":"
        Label3.Text = Me.transactionName & " Selected:"

        PLEASE_WAIT = "Processing Bulk " & Me.transactionName & ". Please Wait..."
        Label5.Text = "Data received from Luminate Online must be linked to Raiser's Edge records. Links can be made by matching to an existing record or by linking to a new record. " & Me.transactionName & " that contain unresolved records will be excluded from this bulk process."

        'Line up the right boundary of these colons
        Label3.Left = Label4.Left + (Label4.Width - Label3.Width)
        ' Each label's Left is set so its right edge meets the right edge of the label above; with
        ' Label4 at Left 100 and Width 80, a 60-wide Label3 gets Left 120 and also ends at 180.
        LabelIgnored.Left = LabelSuccessfullyProcessed.Left + (LabelSuccessfullyProcessed.Width - LabelIgnored.Width)
    End Sub

    ''' <summary>
    ''' Clearing first removes the options tab; the constituent type adds nothing back, so it runs
    ''' with no options tab, and ContainsOption then returns False for both options.
    ''' </summary>
    Private Sub BuildOptions()
        ClearAdvancedOptions()
        Select Case miTransactionType
            Case EBulkTransactionType.GiftsAndRegistrations
                AddAdvancedOptionToForm(EAdvancedOptions.BatchNumber)
                AddAdvancedOptionToForm(EAdvancedOptions.RecordMatching)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' The options tab is re-added only on the first option, so adding two options leaves one tab
    ''' page.
    ''' </summary>
    Private Sub AddAdvancedOptionToForm(ByVal e As EAdvancedOptions)
        If Not TabControl1.TabPages.Contains(TabPageOptions) Then
            TabControl1.TabPages.Add(TabPageOptions)
        End If

        Select Case e
            Case EAdvancedOptions.BatchNumber
                FlowLayoutPanel1.Controls.Add(GroupBoxBatchNumber)
                AddBatchOption()
            Case EAdvancedOptions.RecordMatching
                FlowLayoutPanel1.Controls.Add(GroupBoxRecordMatching)
        End Select
    End Sub

    Private Sub ClearAdvancedOptions()
        FlowLayoutPanel1.Controls.Clear()
        If TabControl1.TabPages.Contains(TabPageOptions) Then
            TabControl1.TabPages.Remove(TabPageOptions)
        End If
    End Sub

    ''' <summary>
    ''' DetermineUserOptions and ProcessNow use this to read only the settings whose group box is
    ''' actually on the form.
    ''' </summary>
    Private Function ContainsOption(ByVal e As EAdvancedOptions) As Boolean
        Select Case e
            Case EAdvancedOptions.BatchNumber
                Return FlowLayoutPanel1.Controls.Contains(GroupBoxBatchNumber)
            Case EAdvancedOptions.RecordMatching
                Return FlowLayoutPanel1.Controls.Contains(GroupBoxRecordMatching)
            Case Else
                Return False
        End Select
    End Function


    ''' <summary>
    ''' An empty or Nothing BatchNumber gives Len 0 and selects "use next batch number"; otherwise
    ''' the text box is enabled and prefilled, and LoadDefaults only chooses which radio button is
    ''' checked.
    ''' </summary>
    Private Sub AddBatchOption()

        'Determine if we have a batchnumber in the singleton
        If Len(BatchNumber) > 0 Then
            'If we have a batchnumber from the Templates settings
            'Check to see if the user wants to load defaults
            If LoadDefaults Then
                'Load defaults
                TextBatchNumber.CtlEnabled = True
                RadioButtonLoadDefaults.Checked = True
                TextBatchNumber.TextBoxObject.Text = BatchNumber
            Else
                TextBatchNumber.CtlEnabled = True
                RadioButtonSpecifyBatch.Checked = True 'check this off instead of using next batch number
                TextBatchNumber.TextBoxObject.Text = BatchNumber
            End If
        Else
            ' CtlEnabled is set directly here because the radio handlers do nothing before
            ' mbFormLoaded is set.
            TextBatchNumber.CtlEnabled = False
            RadioButtonUseNextBatchNumber.Checked = True
            TextBatchNumber.TextBoxObject.Text = ""
        End If

        ' BuildForm is the only caller, so this height shift is applied once per load; it shrinks
        ' the batch box and lifts the record matching box by the hidden checkbox's height.
        Me.CheckBoxCreateQ.Visible = False
        GroupBoxBatchNumber.Height -= CheckBoxCreateQ.Height 'Shift other content up
        GroupBoxRecordMatching.Top -= CheckBoxCreateQ.Height 'Hide the empty space.

    End Sub

    ''' <summary>
    ''' Always Reject, whatever the options on the form.
    ''' </summary>
    Private Function GetProfileDataAction() As TransactionProcessor.EProfileDataAction
        'We are only bulk creating new constituents and then linking. Modeled after 'Import As is' Constituents on single transactions.
        Return TransactionProcessor.EProfileDataAction.Reject
    End Function

    ''' <summary>
    ''' The batch radio buttons map as: load defaults gives LoadDefaults True with the typed number;
    ''' specify batch gives False with the typed number; next batch number gives False with an empty
    ''' number.
    ''' </summary>
    Private Sub DetermineUserOptions()
        If moUserOptions Is Nothing Then
            moUserOptions = New TransactionProcessingOptions
        End If

        With moUserOptions

            'Do not prompt users when an error occurs. Just skip it and log it as a failure. 
            .PromptErrors = False
            If ContainsOption(EAdvancedOptions.BatchNumber) Then
                If RadioButtonLoadDefaults.Checked Then
                    .LoadDefaults = True
                    .BatchNumber = TextBatchNumber.TextBoxObject.text
                Else
                    If RadioButtonSpecifyBatch.Checked Then
                        .LoadDefaults = False
                        .BatchNumber = TextBatchNumber.TextBoxObject.text
                    Else
                        ' The empty batch number marks the "use next batch number" choice.
                        .LoadDefaults = False
                        .BatchNumber = ""
                    End If
                End If
            End If

            If ContainsOption(EAdvancedOptions.RecordMatching) Then

                .CreateNewRecords = Me.CheckBoxCreateNewRecords.Checked
                ' Bypass counts only while the box is enabled, and it is enabled only while
                ' CheckBoxCreateNewRecords is checked.
                .BypassRequiredFields = Me.CheckBoxBypassRequired.Enabled AndAlso Me.CheckBoxBypassRequired.Checked
                .ProfileDataAction = GetProfileDataAction()

                'Default the process action to auto link if the create new records are auto create.
                'We can now automatically create a new record. Link to that new record.
                If Me.CheckBoxCreateNewRecords.Checked Then
                    ' When the box is unchecked, UnlinkedRecordAction is left unchanged, keeping
                    ' its default or a value set on an earlier run of this reused object.
                    .UnlinkedRecordAction = TransactionProcessor.EUnlinkedRecordAction.CreateNew
                End If

            End If
        End With

    End Sub

    ''' <summary>
    ''' Runs the processor synchronously from the click handler; results are read back from
    ''' moTransactionProcessor by ButtonProcess_Click after this returns.
    ''' </summary>
    Private Sub ProcessNow()

        ToolStripStatusLabelPleaseWait.Text = PLEASE_WAIT
        TextBoxSummary.Text = PLEASE_WAIT & Environment.NewLine

        'Determine which options the user selected.
        DetermineUserOptions()

        'Create new processor
        Select Case miTransactionType
            Case EBulkTransactionType.GiftsAndRegistrations
                ' Both processors receive the same options object and the checked-out list;
                ' miTransactionType has only these two values, so one of them is always created.
                moTransactionProcessor = New GiftAndRegTransactionProcessor(Plugin, TransactionType, moUserOptions, Transactions_CheckedOut)
            Case EBulkTransactionType.Constituent
                moTransactionProcessor = New ConstituentTransactionProcessor(Plugin, TransactionType, moUserOptions, Transactions_CheckedOut)
        End Select


        If TypeOf moTransactionProcessor Is ITransactionProcessor Then 'This attaches events to the globally referenced moTransactionProcessor
            AddHandler CType(moTransactionProcessor, ITransactionProcessor).IncrementCounter, _
                AddressOf IncrementCounter

            AddHandler CType(moTransactionProcessor, ITransactionProcessor).UpdateLabelsPostProcessing, _
                AddressOf UpdateLabelsPostProcessingHandler
        End If

        ' A False result sets up FormClosing to refuse the close requested just below, keeping the
        ' summary visible.
        If Not moTransactionProcessor.ProcessTransactions() Then
            mbFormIsGoodToClose = False 'The batch list form needed to fail, accept, delete everything 9/4/2008
        End If
        ' This requests the dialog close, and is set only when the batch option group is shown.
        ' It is set after the run, as Mono raises FormClosing at once: after a failed run,
        ' FormClosing vetoes that close.
        If ContainsOption(EAdvancedOptions.BatchNumber) Then DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' The button's caption holds the state: "Process Now" starts a run and "Cancel Processing"
    ''' asks the running processor to stop.
    ''' </summary>
    Private Sub ButtonProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonProcess.Click
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If ButtonProcess.Text = PROCESS_NOW Then

            'Disable close button            
            ButtonCancel.Enabled = False

            'Change button to cancel
            ButtonProcess.Text = CANCEL_PROCESSING

            'Process
            ProcessNow()

            ToolStripStatusLabelPleaseWait.Text = "Bulk Processing Completed."

        ElseIf ButtonProcess.Text = CANCEL_PROCESSING Then

            ButtonProcess.Enabled = False
            ' Cancelling only sets a flag on the processor; it is up to the processor to check it
            ' between transactions.
            moTransactionProcessor.CancelProcessing = True

            ToolStripStatusLabelPleaseWait.Text = "Bulk Processing Canceled."

        End If

        ' Both branches end here: the process button stays disabled, so each dialog allows one
        ' run, and only the close button stays usable.
        ButtonProcess.Enabled = False
        ButtonProcess.Text = PROCESS_NOW

        ButtonCancel.Enabled = True 'reenable close button

        ' Appends the processor's log text and refreshes the success and failure counts once more
        ' after the run.
        TextBoxSummary.AppendText(moTransactionProcessor.GetDeltaLogFile)
        UpdateLabelsPostProcessing(moTransactionProcessor.Transactions_Successful, moTransactionProcessor.Transactions_UnSuccessful)
        ToolStripProgressBarBulk.Value = 0

        Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Event target with no arguments; it pulls both result lists from the processor itself.
    ''' </summary>
    Private Sub UpdateLabelsPostProcessingHandler()

        UpdateLabelsPostProcessing(moTransactionProcessor.Transactions_Successful, moTransactionProcessor.Transactions_UnSuccessful)

    End Sub

    ''' <summary>
    ''' A Nothing list leaves its count label unchanged and disabled, so only result lists that
    ''' exist are shown.
    ''' </summary>
    Private Sub UpdateLabelsPostProcessing(ByVal oArraySuccessful As List(Of Transaction), ByVal oArrayUnSuccessful As List(Of Transaction))

        If Not oArraySuccessful Is Nothing Then
            LabelSuccessfulCount.Text = oArraySuccessful.Count
            LabelSuccessfulCount.Enabled = True
            LabelSuccessfullyProcessed.Enabled = True
        End If
        If Not oArrayUnSuccessful Is Nothing Then
            LabelIgnoredCount.Text = oArrayUnSuccessful.Count
            LabelIgnoredCount.Enabled = True
            LabelIgnored.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Raised by the processor once per transaction; each call advances the bar, updates the status
    ''' text and appends new log text.
    ''' </summary>
    Private Sub IncrementCounter()
        ToolStripProgressBarBulk.PerformStep()
        ' After the third step with ten checked-out transactions, this reads "Processing 3 of 10".
        ToolStripStatusLabelPleaseWait.Text = String.Format(PROCESSING_COUNT_OF_COUNT, ToolStripProgressBarBulk.Value, miTotalTran_Counter)
        ' Repaints the status strip at once so the count shows while the run is still in progress.
        Me.StatusStrip1.Refresh()

        If (Not moTransactionProcessor Is Nothing) Then
            TextBoxSummary.AppendText(moTransactionProcessor.GetDeltaLogFile)
        End If
    End Sub

    'Add batch number button click handler
    Private Sub TextBatchNumber_ButtonClick(ByVal sender As Object, ByVal e As AxEltelix.PIA.RE7.LO_SCWrap.__SEditWrapper_ButtonClickEvent) Handles TextBatchNumber.ButtonClick
        Dim lngBatchUniqueID As Integer
        ' A returned ID of zero or less means no batch was chosen, and the typed text is left as
        ' it was.
        lngBatchUniqueID = BatchCreator.OpenBatchDialoge(Me.Plugin)
        If lngBatchUniqueID > 0 Then
            TextBatchNumber.TextBoxObject.text = Plugin.CommonCode.GetBatchNumber(lngBatchUniqueID)
        End If
    End Sub

    Private Sub ButtonCancel_Click(sender As System.Object, e As System.EventArgs) Handles ButtonCancel.Click
        ' Setting the flag first keeps FormClosing from refusing this close after a failed run.
        mbFormIsGoodToClose = True
        DialogResult = DialogResult.Cancel
    End Sub

    'Added to track whether form is loaded
    'This sub fires when the control is initialized
    'And when we don't want it to fire.
    Private Sub RadioButtonUseNextBatchNumber_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonUseNextBatchNumber.CheckedChanged
        ' Skipped while the form is being built, so the state set by AddBatchOption is kept.
        If mbFormLoaded Then
            TextBatchNumber.CtlEnabled = False
        End If
    End Sub

    Private Sub RadioButtonSpecifyBatch_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonSpecifyBatch.CheckedChanged
        If mbFormLoaded Then
            TextBatchNumber.CtlEnabled = True
        End If
    End Sub

    Private Sub RadioButtonLoadDefaults_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonLoadDefaults.CheckedChanged
        If mbFormLoaded Then
            TextBatchNumber.CtlEnabled = True
        End If
    End Sub

    Private Sub CheckBoxCreateNewRecords_Click(sender As System.Object, e As System.EventArgs) Handles CheckBoxCreateNewRecords.Click
        ' Keeps bypass-required available only while new records may be created;
        ' DetermineUserOptions ignores the bypass box while it is disabled.
        Me.CheckBoxBypassRequired.Enabled = Me.CheckBoxCreateNewRecords.Checked
    End Sub

End Class
