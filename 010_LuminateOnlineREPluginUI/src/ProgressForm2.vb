''' <summary>
''' Dialog with a Cancel button that shows the job's status while the job runs on a worker thread.
''' </summary>
Public NotInheritable Class ProgressForm2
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
        ' Called from Shown, so the window handle exists before the first Invoke from the worker.
        thread.Start()
    End Sub

    Private Sub _progress_StatusChange(ByVal currentStatus As String) Handles _progress.StatusChange
        ' Events come from the worker thread, and Invoke blocks it until the label is updated on
        ' the UI thread.
        If Me.InvokeRequired Then
            Dim callback As New StatusChangeCallback(AddressOf _progress_StatusChange)
            Try
                Me.Invoke(callback, New Object() {currentStatus})
            Catch ex As InvalidOperationException When Me.IsDisposed OrElse Not Me.IsHandleCreated
                ' The form was closed (Cancel) while the job still runs; the status is dropped.
            End Try
            Return
        End If

        lblStatus.Text = currentStatus
    End Sub

    Private Sub _progress_StatusComplete(ByVal completeMessage As String, ByVal isSuccessful As Boolean) Handles _progress.StatusComplete
        ' A completion that arrives after disposal is dropped, because Invoke on a disposed form
        ' throws.
        If _disposed Then
            Return
        End If

        If Me.InvokeRequired Then
            Dim callback As New StatusCompleteCallback(AddressOf _progress_StatusComplete)
            Try
                Me.Invoke(callback, New Object() {completeMessage, isSuccessful})
            Catch ex As ObjectDisposedException
                ' The form was disposed after the check above; the completion is dropped.
            Catch ex As InvalidOperationException When Me.IsDisposed OrElse Not Me.IsHandleCreated
                ' The window handle was destroyed after the check above; the completion is dropped.
            End Try
            Return
        End If

        ' Success usually carries an empty message, so no box is shown.
        If Not String.IsNullOrEmpty(completeMessage) AndAlso completeMessage.Length > 0 Then
            MessageBox.Show(completeMessage, Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        If isSuccessful Then
            Me.DialogResult = DialogResult.OK
        Else
            ' Abort marks failure, while Cancel is kept for the user's button.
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

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Only sets the result; nothing here signals the worker to stop.
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
