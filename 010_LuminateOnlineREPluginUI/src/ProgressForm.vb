''' <summary>
''' Modal dialog that shows an IProgress job's status and closes when the job completes. Once shown,
''' it starts the job's StartProcess on a new thread. Status and completion events arrive on that
''' worker thread and are marshalled back with Invoke before any control is touched. On completion
''' it shows a message box only for a non-empty message, captioned with Title. It then sets
''' DialogResult to OK on success or Abort on failure and closes. After disposal the flag makes
''' completion events be ignored, but status events have no such check.
''' </summary>
Public NotInheritable Class ProgressForm
    Private Delegate Sub StatusChangeCallback(ByVal currentStatus As String)
    Private Delegate Sub StatusCompleteCallback(ByVal completeMessage As String, ByVal isSuccessful As Boolean)

    Private WithEvents _progress As IProgress
    Private _disposed As Boolean
    Public Property Title As String

    Public Sub New(progress As IProgress)
        InitializeComponent()
        _progress = progress
        lblStatus.Text = _progress.CurrentStatus
    End Sub

    Private Sub StartProcess()
        'Set Job to progress on different thread so can continue to draw to the client area
        Dim thread As New Threading.Thread(AddressOf _progress.StartProcess)
        thread.Start()
    End Sub

    Private Sub _progress_StatusChange(ByVal currentStatus As String) Handles _progress.StatusChange
        If Me.InvokeRequired Then
            Dim callback As New StatusChangeCallback(AddressOf _progress_StatusChange)
            Me.Invoke(callback, New Object() {currentStatus})
            Return
        End If

        lblStatus.Text = currentStatus
    End Sub

    Private Sub _progress_StatusComplete(ByVal completeMessage As String, ByVal isSuccessful As Boolean) Handles _progress.StatusComplete
        If _disposed Then
            Return
        End If

        If Me.InvokeRequired Then
            Dim callback As New StatusCompleteCallback(AddressOf _progress_StatusComplete)
            Me.Invoke(callback, New Object() {completeMessage, isSuccessful})
            Return
        End If

        If Not String.IsNullOrEmpty(completeMessage) AndAlso completeMessage.Length > 0 Then
            MessageBox.Show(completeMessage, Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        If isSuccessful Then
            Me.DialogResult = DialogResult.OK
        Else
            Me.DialogResult = DialogResult.Abort
        End If
        Me.Close()
    End Sub

    Private Sub ProgressForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        _disposed = True
    End Sub

    Private Sub ProgressForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        StartProcess()
    End Sub

End Class
