' Builds a list of labelled lookups when the form is constructed, then runs each one in the
' background once the form is shown and appends its result or an error to the text box.
' GenerateInfos fills _infos using the constructor's options and session context. AboutForm_Shown
' starts each entry, skipping those hidden when client-hosted, and UpdateInfo sends every write to
' the UI thread through DoSomethingOnUIThread. Lines appear in the order the lookups finish, not
' the order they were added. The parameterless constructor never calls GenerateInfos, so that form
' shows nothing.
Imports Eltelix.WebServices.Adapter.RE.LO
Imports Eltelix.WebServices.Adapter.RE.LO.Shared
Imports Eltelix.PIA.RE7.BBInterfaces

Public Class AboutForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The getters built by GenerateInfos read _ctx and _options only when AboutForm_Shown runs
    ''' them, not when they are created.
    ''' </summary>
    Public Sub New(ByVal ctx As IBBSessionContext, ByVal options As Eltelix.WebServices.Adapter.RE.LO.Options, ByVal clientHosted As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me._options = options
        Me._ctx = ctx
        Me._clientHosted = clientHosted
        Me.GenerateInfos()
    End Sub

#End Region

    Private _options As Options
    Private _ctx As IBBSessionContext

    ''' <summary>
    ''' Keyed by display label, and Dictionary.Add throws if the same label is added twice.
    ''' </summary>
    Private _infos As New Dictionary(Of String, AboutInfo)

    ''' <summary>
    ''' DisplayInHosting set to False hides the entry when the form is client-hosted, and Getter
    ''' produces the entry's display text asynchronously.
    ''' </summary>
    Private Class AboutInfo
        Friend DisplayInHosting As Boolean = True
        Friend Getter As Func(Of Task(Of String))

    End Class

    ' Shown, not Load: under Mono, Load runs inside CreateHandle, before InvokeRequired tells the lookups' threads from the UI thread.
    Private Sub AboutForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        For Each kvp As KeyValuePair(Of String, AboutInfo) In Me._infos
            ' An entry whose value is Nothing is skipped without output.
            If kvp.Value Is Nothing Then
            ElseIf Me._clientHosted AndAlso Not kvp.Value.DisplayInHosting Then
            Else
                ' StartNew given an Async Sub returns a task that finishes at the lambda's first
                ' Await, so the lookup's own failures are caught by the inner Try, and the
                ' continuation only reports a fault of this outer task.
                Task.Factory.StartNew( _
                    Async Sub()
                        Try
                            Dim result As String = Await kvp.Value.Getter()
                            Me.UpdateInfo(kvp.Key, result)
                        Catch ex As Exception
                            Me.UpdateInfo(kvp.Key, "Error: " & modPlugin.CombineAggregate(ex))
                        End Try
                    End Sub) _
                 .ContinueWith(Sub(antecedent)
                                   ' For a canceled task Exception is Nothing, so a cancellation
                                   ' adds no line.
                                   Dim aggEx As AggregateException = antecedent.Exception
                                   If aggEx IsNot Nothing Then
                                       Me.UpdateInfo(kvp.Key, "Error: " & modPlugin.CombineAggregate(aggEx))
                                   End If
                               End Sub,
                               TaskContinuationOptions.NotOnRanToCompletion)
            End If
        Next

    End Sub

    Private Sub GenerateInfos()
        ' Synchronous values are wrapped in StartNew so that every Getter has the same Func(Of
        ' Task(Of String)) shape.
        Me._infos.Add("Plug-in version", New AboutInfo() With {.Getter = Async Function() Await Task.Factory.StartNew(Function() System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString())})
        Me._infos.Add("Plug-in revision ID", New AboutInfo() With {.Getter = Async Function() Await Task.Factory.StartNew(Function() Me.RevisionID)})
        ' A blank or missing URL is shown as "?".
        Me._infos.Add("Web service URL", New AboutInfo() With {.DisplayInHosting = False, .Getter = Async Function()
                                                                                                      Dim url As String = Await GeneralInfo.GetWebServiceURLAsync(Me._ctx)
                                                                                                      Return If(String.IsNullOrWhiteSpace(url), UNKNOWN_DISPLAY_VALUE, url)
                                                                                                  End Function})
        Me._infos.Add("Web service version", New AboutInfo() With {.DisplayInHosting = False, .Getter = Async Function()
                                                                                                          ' The URL is fetched again here, independently of
                                                                                                          ' the previous entry, because each entry runs on its
                                                                                                          ' own task.
                                                                                                          Dim ws As String = Await GeneralInfo.GetWebServiceURLAsync(Me._ctx)
                                                                                                          ' With no URL the version request is not made, and
                                                                                                          ' "?" is shown.
                                                                                                          If String.IsNullOrWhiteSpace(ws) Then
                                                                                                              Return UNKNOWN_DISPLAY_VALUE
                                                                                                          Else
                                                                                                              Dim ver As Version = Await GeneralInfo.GetWebServiceVersionAsync(ws)
                                                                                                              Return If(ver Is Nothing, UNKNOWN_DISPLAY_VALUE, ver.ToString())
                                                                                                          End If
                                                                                                      End Function})
        Me._infos.Add("Local web service assembly version", New AboutInfo() With {.Getter = Async Function() Await Task.Factory.StartNew(Function() GeneralInfo.GetLocalWebServiceAssemblyVersion().ToString())})
    End Sub

    Private Sub UpdateInfo(ByVal label As String, ByVal val As String)
        ' Each result becomes "label: value" followed by a blank line, for example "Plug-in
        ' revision ID: ?" when options is Nothing.
        Me.DoSomethingOnUIThread(Sub() Me.txtInfo.Text &= String.Format("{0}: {1}" & vbCrLf & vbCrLf, label, val))
    End Sub

    ''' <summary>
    ''' Invoke blocks the calling background thread until the UI thread has run the action.
    ''' </summary>
    Private Sub DoSomethingOnUIThread(ByVal thingToDo As Action)
        If Me.IsDisposed Then
            ' A lookup that ends after the form was closed (and disposed by frm_Options) shows nothing.
        ElseIf Me.InvokeRequired() Then
            Me.Invoke(thingToDo)
        Else
            thingToDo.Invoke()
        End If
    End Sub

    Private Const UNKNOWN_DISPLAY_VALUE As String = "?"

    Private ReadOnly Property RevisionID() As String
        Get
            ' With no options the revision shows as "?".
            Return If(Me._options Is Nothing, UNKNOWN_DISPLAY_VALUE, Me._options.RevisionID)
        End Get
    End Property

    ''' <summary>
    ''' Set only by the full constructor, and False for a form built without arguments.
    ''' </summary>
    Private _clientHosted As Boolean
End Class
