Imports System.IO
Imports Eltelix.Core

Namespace ProcessForm

''' <summary>
''' Modal dialog that runs IBBProcessClient.StartProcessing on its first activation and shows Status
''' messages in the legend. Task exceptions are raised inside ShowDialog, so they are kept in
''' ProcessHadError and ProcessException instead of escaping.
''' </summary>
Public Class frm_Processing

#Region "Indigenous Data Members"

    '   Reference to the BBProcess object
    Private moCallBack As IBBProcessClient

    '   Delegate useful for thread safe GUI updates
    Private Delegate Sub UpdateLegendHandler(ByVal sText As String)
    ''' <summary>
    ''' Created in Load. StatusUpdate goes through Invoke with this delegate so the label is set on
    ''' its own thread.
    ''' </summary>
    Private moLegendUpdate As UpdateLegendHandler

    Private msPath As String = ""
    Private mbHasAnimation As Boolean = False

    '   Track if we have been properly initialized
    Private mbInited As Boolean = False

    Public ProcessHadError As Boolean
    Public ProcessException As System.Exception


#End Region
#Region "Constructors"

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' The dialog closes itself once the task returns. With no control box the user cannot
        ' dismiss it while the task runs.
        Me.ControlBox = False
    End Sub

#End Region
#Region "Nested Class FormShower"

    Partial Private Class FormShower

        Private Delegate Sub CloseDelegate()
        Private Delegate Sub CloseDownDelegate()

        Private Shared moBusyForm As frm_Processing

        Private msCaption As String
        Private msMessage As String

        Friend Sub New(ByVal sCaption As String, ByVal sMessage As String)
            msCaption = sCaption
            msMessage = sMessage
        End Sub

        ''' <summary>
        ''' Blocks until the dialog closes. A captured task exception is rethrown only after the
        ''' form is disposed, so Process receives it.
        ''' </summary>
        Friend Sub ShowBusyForm(ByVal oCallBack As IBBProcessClient)
            '   Close any current busy form
            HideBusyForm()

            Dim oErrException As Exception = Nothing
            Dim oBusyForm As New frm_Processing

            '   Set the message
            oBusyForm.Text = Me.msCaption
            oBusyForm.lblLegend.Text = Me.msMessage

            '   Register the busy form
            moBusyForm = oBusyForm

            '   Initialize to current BusyForm and start
            oBusyForm.Init(oCallBack)

            oBusyForm.ShowDialog()


            If oBusyForm.ProcessHadError = True Then
                'If the subsequent show of the Dialog Form threw an exception,
                'close down the process dialog and throw the exception.

                oErrException = oBusyForm.ProcessException
            End If

            'the disposal of these objects must occur prior to the throwing of the exception.

            oBusyForm.Dispose()

            'if an error was thrown above, then do the subsequent 
            'throw here
            If oErrException IsNot Nothing Then
                Throw oErrException
            End If

        End Sub

    End Class

#End Region
#Region "Friend Methods"

    ''' <summary>
    ''' Must be called before ShowDialog. Without a callback the Activated handler never starts
    ''' processing, and CloseDown does nothing until mbInited is set.
    ''' </summary>
    Friend Sub Init(ByVal oCallBack As IBBProcessClient)
        moCallBack = oCallBack
        mbInited = True
    End Sub

    ''' <summary>
    ''' Releases what Load acquired: the temporary animation file and the Status subscription.
    ''' Repeated calls do nothing because mbInited is cleared.
    ''' </summary>
    Friend Sub CloseDown()
        '   Perform any necessary cleanup
        If mbInited Then
            Try
                If mbHasAnimation Then
                    With aniPicture
                        ' The animation is closed before its file is deleted.
                        .Close()
                        .AutoPlay = False
                    End With
                    If File.Exists(msPath) Then File.Delete(msPath)
                    mbHasAnimation = False
                End If

                RemoveHandler Status.StatusUpdate, AddressOf Me.StatusUpdate
            Catch ex As Exception
                'just swallow the error
            End Try
            mbInited = False
        End If
    End Sub

#End Region
#Region "Public Shared Methods"

    ''' <summary>
    ''' Returns True when the task completed without an exception. Otherwise it shows the message
    ''' and returns False, so task exceptions do not reach the caller.
    ''' </summary>
    Public Shared Function Process(ByVal sCaption As String, ByVal sMessage As String, ByVal oCallBack As IBBProcessClient) As Boolean


        Dim oShower As New FormShower(sCaption, sMessage)

        Try
            '   Set the cursor to wait for this form
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' Initialize and start processing      
            oShower.ShowBusyForm(oCallBack)
            Process = True

        Catch ex As Exception
            '   Failed
            oShower.HideBusyForm()
            MsgBox(ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, sCaption)
            Process = False

        Finally
            '   Clean up
            oShower.HideBusyForm()
        End Try

    End Function

#End Region
#Region "Private Methods"

    Private Sub UpdateLegend(ByVal sText As String)

        ' An empty status message shows a default legend instead of blanking the label.
        If Len(sText) > 0 Then
            lblLegend.Text = sText
        Else
            lblLegend.Text = "Please wait..."
        End If

        ' The task runs on the UI thread, so no paint messages are pumped. Refresh repaints the
        ' label immediately.
        lblLegend.Refresh()

    End Sub

#End Region
#Region "Event Handlers"

    Private Sub StatusUpdate(ByVal sender As Object, ByVal args As Eltelix.Core.Status.StatusUpdateArgs)

        Try
            ' Failures here are only traced, so a status update cannot interrupt the task.
            lblLegend.Invoke(moLegendUpdate, New String() {args.Message})

        Catch e As Exception
            System.Diagnostics.Trace.WriteLine(e.Message)
        End Try

    End Sub

    Private Sub frm_Processing2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '  Instantiate the handler delegate
        moLegendUpdate = New UpdateLegendHandler(AddressOf UpdateLegend)
        ' Detached again in CloseDown.
        AddHandler Status.StatusUpdate, AddressOf Me.StatusUpdate

        Try
            msPath = FileFromResource()

            ' The animation is optional. Any failure leaves mbHasAnimation False, which also tells
            ' CloseDown there is no file to delete.
            If Not msPath Is Nothing AndAlso msPath.Length > 0 Then
                With aniPicture
                    .Open(msPath)
                    .AutoPlay = True
                End With
                mbHasAnimation = True
            Else
                mbHasAnimation = False
            End If
        Catch ex As Exception
            'An error occured drawing the animation - swallow it and disable the animation
            mbHasAnimation = False
        End Try

    End Sub

    ''' <summary>
    ''' Copies the embedded world.avi resource to a temporary file, because the animation control
    ''' opens a path. Returns "" on any failure, including a missing resource.
    ''' </summary>
    Private Function FileFromResource() As String
        Dim oStream As Stream
        Dim oAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim bytes() As Byte
        Dim sPath As String

        Try
            '  Read the avi stream from the resource
            oStream = oAssembly.GetManifestResourceStream(oAssembly.GetName.Name & ".world.avi")
            oStream.Position = 0
            ' VB array bounds are inclusive: a 1000-byte stream gives bytes(0 To 999).
            ReDim bytes(oStream.Length - 1)
            oStream.Read(bytes, 0, bytes.Length)

            sPath = UtilityCode.UniqueFileNameGenerator.UniqueFileName("bb", ".tmp", "")

            With IO.File.Create(sPath, bytes.Length)
                .Write(bytes, 0, bytes.Length)
                '  Release the handle to the file
                .Close()
            End With

            FileFromResource = sPath
        Catch ex As Exception
            FileFromResource = ""
        Finally
            If Not oStream Is Nothing Then
                oStream.Close()
                oStream = Nothing
            End If

        End Try
    End Function

    Private Sub frm_Processing2_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        ' Static keeps the flag for this instance across activations. The task starts on the first
        ' activation only, and later activations just repaint.
        Static bCustomBtnPressed As Boolean

        Me.Refresh()
        If Not (bCustomBtnPressed) AndAlso Not moCallBack Is Nothing Then
            Try
                ProcessHadError = False
                ProcessException = Nothing
                bCustomBtnPressed = True

                '   Yield to allow an opportunity to alive the screen
                Application.DoEvents()

                '   Set the cursor to wait for this form
                Windows.Forms.Cursor.Current = Cursors.WaitCursor

                ' Runs synchronously on the UI thread inside Activated. The dialog closes only
                ' after this returns or throws.
                moCallBack.StartProcessing()
            Catch ex As Exception
                ProcessHadError = True
                ProcessException = ex
            Finally
                '   Clean up
                Me.CloseDown()
                ' Closing ends ShowDialog in ShowBusyForm, which then reads ProcessHadError.
                Me.Close()
            End Try
        End If
    End Sub

#End Region

End Class
End Namespace
