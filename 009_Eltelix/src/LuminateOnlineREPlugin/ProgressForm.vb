Namespace LuminateOnlineREPlugin
''' <summary>
''' Status dialog with no Cancel button for the update check; it closes when VersionManager
''' reports completion (OK on success, Abort on failure).
''' </summary>
Public NotInheritable Class ProgressForm
    Private Delegate Sub StatusChangeCallback(ByVal currentStatus As String)
    Private Delegate Sub StatusCompleteCallback(ByVal completeMessage As String, ByVal isSuccessful As Boolean)

    ''' <summary>
    ''' WithEvents wires the StatusChange and StatusComplete handlers below; both events arrive on
    ''' the worker thread that StartProcess creates, not on the UI thread.
    ''' </summary>
    Private WithEvents _progress As IProgress
    ''' <summary>
    ''' Set once the form is disposed, so that a completion arriving afterwards returns instead of
    ''' invoking onto a form that no longer exists.
    ''' </summary>
    Private _disposed As Boolean
    Public Property Title As String

    Public Sub New(progress As VersionManager)
        InitializeComponent()
        _progress = progress
        lblStatus.Text = progress.CurrentStatus
    End Sub

    Private Sub StartProcess()
        'Set Job to progress on different thread so can continue to draw to the client area
        Dim thread As New Threading.Thread(AddressOf _progress.StartProcess)
        thread.Start()
    End Sub

    Private Sub _progress_StatusChange(ByVal currentStatus As String) Handles _progress.StatusChange
        ' Invoke blocks the worker while this same handler runs again on the UI thread, where
        ' InvokeRequired is False and the label is set.
        If Me.InvokeRequired Then
            Me.Invoke(New StatusChangeCallback(AddressOf _progress_StatusChange), New Object() {currentStatus})
            Return
        End If

        lblStatus.Text = currentStatus
    End Sub

    Private Sub _progress_StatusComplete(ByVal completeMessage As String, ByVal isSuccessful As Boolean) Handles _progress.StatusComplete
        ' Checked before InvokeRequired, because Invoke on a disposed form would fail.
        If _disposed Then
            Return
        End If

        If Me.InvokeRequired Then
            Me.Invoke(New StatusCompleteCallback(AddressOf _progress_StatusComplete), New Object() {completeMessage, isSuccessful})
            Return
        End If

        ' An empty message closes the dialog silently; otherwise the box uses Title as its
        ' caption.
        If Not String.IsNullOrEmpty(completeMessage) Then
            MessageBox.Show(completeMessage, Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' The ShowDialog caller reads the outcome from DialogResult, which is OK or Abort.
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
        ' Starting in Shown means the form is painted before the worker begins raising status
        ' events.
        StartProcess()
    End Sub

End Class
End Namespace
