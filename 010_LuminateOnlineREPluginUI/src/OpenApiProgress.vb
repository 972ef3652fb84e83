' Runs a Luminate Online job behind a progress dialog. ShowProgress stores the job callback and
' shows a ProgressForm, which runs StartProcess on a worker thread. The job gets two delegates: it
' reports status text through OnStatusChange and its outcome through OnStatusComplete. These
' methods raise the matching IProgress events for the form. Only the first completion is raised.
Imports Eltelix.OpenAPI.Proxy.V1_0


Public Class OpenApiProgress
    Implements IProgress
    Private _currentStatus As String = "Connecting..."

    Public Delegate Sub StartProcessCallback(ByVal onStatusChange As StatusChangeCallback, ByVal onStatusComplete As StatusCompleteCallback)
    Public Delegate Sub StatusChangeCallback(ByVal status As String)
    Public Delegate Sub StatusCompleteCallback(ByVal completeMessage As String, ByVal successful As Boolean)

    Private _callback As StartProcessCallback
    Private _successful As Boolean = True
    Private _statusComplete As Boolean = False

    Public Event StatusChange As IProgress.StatusChangeEventHandler Implements IProgress.StatusChange
    Public Event StatusComplete As IProgress.StatusCompleteEventHandler Implements IProgress.StatusComplete

    Public ReadOnly Property CurrentStatus() As String Implements IProgress.CurrentStatus
        Get
            Return _currentStatus
        End Get
    End Property

    ''' <summary>
    ''' Instances must be created with a job callback.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Sub New(callback As StartProcessCallback)
        _callback = callback
    End Sub

    Public Sub StartProcess() Implements IProgress.StartProcess
        Try
            _callback.Invoke(New StatusChangeCallback(AddressOf Me.OnStatusChange), New StatusCompleteCallback(AddressOf Me.OnStatusComplete))
            ' Reports success with an empty message when the job returns without reporting an
            ' outcome. If the job already reported one, OnStatusComplete ignores this call.
            Me.OnStatusComplete(String.Empty, _successful)
        Catch ex As ApiException
            ' Exceptions from the job become a failed completion, and the form shows their
            ' message.
            Me.OnStatusComplete("Luminate Online responded with the following error:" & vbCrLf & ex.Message, False)
        Catch ex As Exception
            Me.OnStatusComplete("Connection to Luminate Online could not be established." & vbCrLf & ex.Message, False)
        End Try
    End Sub

    ''' <summary>Runs the callback in a progress dialog; True when it completed successfully.</summary>
    Public Function ShowProgress(callback As StartProcessCallback) As Boolean
        _callback = callback
        Using pf As New ProgressForm(Me)
            Return pf.ShowDialog() = DialogResult.OK
        End Using
    End Function

    Public Sub OnStatusChange(status As String)
        Me._currentStatus = status
        RaiseEvent StatusChange(status)
    End Sub

    Public Sub OnStatusComplete(status As String, isSuccessful As Boolean)
        ' The flag is never reset, so only the first completion on an instance raises
        ' StatusComplete.
        If _statusComplete Then
            Return
        End If

        _statusComplete = True
        _successful = isSuccessful

        RaiseEvent StatusComplete(status, isSuccessful)
    End Sub

End Class
