' A dialog that picks how a transaction's batch is chosen: the next batch number, a named batch,
' or a named batch whose defaults are loaded. The caller sets TransactionType, BatchNumber and
' LoadDefaults before showing it. On load, the batch group appears only for types that support
' batch processing, and the radio buttons are set from those values. OK writes the choice back
' into the same properties, so the caller reads them after DialogResult.OK.
Imports System.Drawing
Imports System.Windows.Forms

Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.PIA.RE7.SuperData7_2
Imports Eltelix.PIA.RE7.RELibUI

<System.CLSCompliant(False)> _
Public Class frm_transaction_options


    Public Plugin As Plugin
    ''' <summary>
    ''' Keep track of whether the form is done loading so we can detect changes.
    ''' </summary>
    Private mbFormLoaded As Boolean
    ''' <summary>
    ''' Read on load only when BatchNumber is not empty.
    ''' </summary>
    Private _LoadDefaults As Boolean
    ''' <summary>
    ''' Empty, or Nothing, since Len gives 0 for it, means the next batch number on load, and OK
    ''' stores "" for that choice.
    ''' </summary>
    Private _BatchNumber As String
    Private _TransactionType As BuiltinTransactionType

#Region "Properties"
    Public Property LoadDefaults() As Boolean
        Get
            Return _LoadDefaults
        End Get
        Set(ByVal value As Boolean)
            _LoadDefaults = value
        End Set
    End Property
    Public Property BatchNumber() As String
        Get
            Return _BatchNumber
        End Get
        Set(ByVal value As String)
            _BatchNumber = value
        End Set
    End Property
    Public Property TransactionType() As BuiltinTransactionType
        Get
            Return _TransactionType
        End Get
        Set(ByVal value As BuiltinTransactionType)
            _TransactionType = value
        End Set
    End Property
#End Region

    Private Sub frm_transaction_options_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        BuildOptions()

        ' Set only after BuildOptions, so the CheckedChanged handlers ignore the radio changes
        ' made during setup.
        mbFormLoaded = True

    End Sub
    Private Sub BuildOptions()
        ' When the group is hidden, this method checks no radio button, so OK falls to its last
        ' branch and clears the batch.
        If TransactionType.SupportsBatchProcessing Then
            GroupBoxBatchNumber.Visible = True

            ' With BatchNumber "B12" and LoadDefaults False, the specific-batch option is checked
            ' and the enabled text box shows B12.
            If Len(Me.BatchNumber) > 0 Then
                If LoadDefaults Then
                    RadioButtonLoadDefaults.Checked = True
                Else
                    RadioButtonSpecifyBatch.Checked = True
                End If
                TextBatchNumber.CtlEnabled = True
                TextBatchNumber.TextBoxObject.Text = Me.BatchNumber
            Else
                TextBatchNumber.CtlEnabled = False
                RadioButtonUseNextBatchNumber.Checked = True
                TextBatchNumber.TextBoxObject.Text = ""
            End If
        Else
            GroupBoxBatchNumber.Visible = False

        End If

    End Sub
    Private Sub TextBatchNumber_ButtonClick(ByVal sender As Object, ByVal e As AxEltelix.PIA.RE7.LO_SCWrap.__SEditWrapper_ButtonClickEvent) Handles TextBatchNumber.ButtonClick
        Dim nBatchID As Integer

        nBatchID = BatchCreator.OpenBatchDialoge(Me.Plugin)

        ' Only a positive ID fills the box, and any other value leaves the text as it was.
        If nBatchID > 0 Then
            'Put the BatchNumber in.
            TextBatchNumber.TextBoxObject.text = Me.Plugin.CommonCode.GetBatchNumber(nBatchID)
        End If
    End Sub
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' Both batch options take the box text as it stands, even if empty, while the next-number
        ' option stores "".
        If Me.RadioButtonLoadDefaults.Checked Then
            LoadDefaults = True
            BatchNumber = CStr(TextBatchNumber.TextBoxObject.text)
        ElseIf Me.RadioButtonSpecifyBatch.Checked Then
            LoadDefaults = False
            BatchNumber = CStr(TextBatchNumber.TextBoxObject.text)
        Else
            LoadDefaults = False
            BatchNumber = ""
        End If
        ' Setting DialogResult closes a modally shown form.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub


    ''' <summary>
    ''' Each of these handlers also runs when its button is unchecked, since it does not test
    ''' Checked.
    ''' </summary>
    Private Sub RadioButtonUseNextBatchNumber_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonUseNextBatchNumber.CheckedChanged
        If mbFormLoaded Then
            TextBatchNumber.CtlEnabled = False
        End If
    End Sub

    Private Sub RadioButtonSpecifyBatch_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonSpecifyBatch.CheckedChanged
        If mbFormLoaded Then
            TextBatchNumber.CtlEnabled = True
        End If
    End Sub

    Private Sub RadioButtonLoadDefaults_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonLoadDefaults.CheckedChanged
        If mbFormLoaded Then
            TextBatchNumber.CtlEnabled = True
        End If
    End Sub

End Class
