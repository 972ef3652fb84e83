' Launches an external program from a modal dialog, raises that program's window, and closes the
' dialog with OK once the program exits. ExeName must be set before the form loads, because OnLoad
' starts the process through the lazily created MyProcess. OnLoad also routes the Exited event to
' ProcessExited on the form's thread. The switch button raises the child's window again. The
' return button, after a Yes/No prompt, asks the child to close and ends the dialog with Cancel,
' which is also the result when the launch fails.
Imports System.Windows.Forms

Imports Eltelix.Core.UtilityCode

Namespace Dialogs

Public Class frm_ShellToProcess

#Region "Windows API"
    Private Declare Auto Function BringWindowToTop Lib "user32.dll" Alias "BringWindowToTop" (ByVal hWnd As IntPtr) As Integer
    Private Declare Auto Function SendMessage Lib "user32" Alias "SendMessage" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

#Region " Private Constants "
    Private Const DIALOG_CUSTOM As String = "Custom"
    Private Const WM_ACTIVATEAPP As Integer = &H1C
    Private Const WM_SHOWWINDOW As Integer = &H18
    Private Const WM_SETFOCUS As Integer = &H7
    Private Const WM_MOUSEACTIVATE As Integer = &H21
#End Region

#Region " Private Member Variables "
    Private m_sExeName As String
    Private m_oProcess As System.Diagnostics.Process
    Private m_sMsgBoxCaption As String
    Private m_sDoYouWantToReturnMessage As String
#End Region

#Region " Public Property Procedures "
    ''' <summary>
    ''' Text-backed caption setters store the localized form of the value in the control, so each
    ''' getter returns that localized text rather than the string assigned.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True), System.ComponentModel.CategoryAttribute(DIALOG_CUSTOM)> Public Property Description() As String
        Get
            Return DescriptionLabel.Text
        End Get
        Set(ByVal Value As String)
            DescriptionLabel.Text = Eltelix.Core.UtilityCode.StringLocalizer.BBString(Value)
        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(True), System.ComponentModel.CategoryAttribute(DIALOG_CUSTOM)> Public Property ReturnToButtonCaption() As String
        Get
            Return btn_ReturnToApp.Text
        End Get
        Set(ByVal Value As String)
            btn_ReturnToApp.Text = Eltelix.Core.UtilityCode.StringLocalizer.BBString(Value)
        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(True), System.ComponentModel.CategoryAttribute(DIALOG_CUSTOM)> Public Property SwitchToButtonCaption() As String
        Get
            Return btn_SwitchToProcess.Text
        End Get
        Set(ByVal Value As String)
            btn_SwitchToProcess.Text = Eltelix.Core.UtilityCode.StringLocalizer.BBString(Value)
        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(True), System.ComponentModel.CategoryAttribute(DIALOG_CUSTOM)> Public Property ExeName() As String
        Get
            Return m_sExeName
        End Get
        Set(ByVal Value As String)
            m_sExeName = Value
        End Set
    End Property

    ''' <summary>
    ''' When this is left empty, the return button substitutes a fixed English prompt that is not
    ''' passed through the localizer.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True), System.ComponentModel.CategoryAttribute(DIALOG_CUSTOM)> Public Property DoYouWantToReturnToAppMessage() As String
        Get
            Return m_sDoYouWantToReturnMessage
        End Get
        Set(ByVal Value As String)
            m_sDoYouWantToReturnMessage = Eltelix.Core.UtilityCode.StringLocalizer.BBString(Value)
        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(True), System.ComponentModel.CategoryAttribute(DIALOG_CUSTOM)> Public Property MessageBoxCaption() As String
        Get
            Return m_sMsgBoxCaption
        End Get
        Set(ByVal Value As String)
            m_sMsgBoxCaption = Eltelix.Core.UtilityCode.StringLocalizer.BBString(Value)
        End Set
    End Property

    ''' <summary>
    ''' Created on first access, so after the return button clears the field, a later access yields
    ''' a new, unstarted Process.
    ''' </summary>
    Public ReadOnly Property MyProcess() As System.Diagnostics.Process
        Get
            If m_oProcess Is Nothing Then
                m_oProcess = New System.Diagnostics.Process
            End If
            Return m_oProcess
        End Get
    End Property

#End Region

#Region "Form Level Events"
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Try
            ' Len of Nothing is 0, so an unset name fails here too; the general exception thrown
            ' is not caught by the Win32Exception handler below and leaves OnLoad.
            If Len(m_sExeName) = 0 Then
                Throw New System.Exception(Eltelix.Core.UtilityCode.StringLocalizer.BBString("You must specify which process you want to launch."))
            End If

            With MyProcess
                ' The handler and EnableRaisingEvents are set before Start so that an early exit
                ' is still reported. SynchronizingObject = Me marshals the handler onto the form's
                ' thread, where it may set DialogResult.
                AddHandler .Exited, AddressOf Me.ProcessExited
                .EnableRaisingEvents = True
                .SynchronizingObject = Me

                With .StartInfo
                    .UseShellExecute = False
                    .FileName = m_sExeName
                    .WindowStyle = ProcessWindowStyle.Maximized
                End With

                .Start()
                ' Waits at most 1000 ms for the child to reach an idle message loop, so that its
                ' main window is more likely to exist before the handle is read.
                .WaitForInputIdle(1000)

                If Not .HasExited Then
                    Dim ptrWnd As IntPtr = IntPtr.Zero
                    Try
                        ' A fresh lookup by Id reads the current main window handle; if it fails,
                        ' the handle stays zero and the bring-to-top step is skipped.
                        ptrWnd = System.Diagnostics.Process.GetProcessById(MyProcess.Id).MainWindowHandle
                    Catch ex As Exception
                    End Try

                    ' A nonzero handle converts to True; zero means no window was found.
                    If ptrWnd.ToInt32 Then
                        BringWindowToTop(ptrWnd)
                    End If
                End If
            End With
        Catch ex As System.ComponentModel.Win32Exception
            ' Error 2 produces the missing-file message and error 5 the permission message, each
            ' with the exe name supplied for "%1"; any other code shows the system text.
            If ex.NativeErrorCode = 2 Then
                MsgBox(Eltelix.Core.UtilityCode.StringLocalizer.BBString("File ""%1"" does not exist.", m_sExeName), MsgBoxStyle.Information, Me.MessageBoxCaption)
            ElseIf ex.NativeErrorCode = 5 Then
                MsgBox(Eltelix.Core.UtilityCode.StringLocalizer.BBString("You do not have permission to execute ""%1"".", m_sExeName), MsgBoxStyle.Information, Me.MessageBoxCaption)
            Else
                MsgBox(ex.Message, MsgBoxStyle.Information, Me.MessageBoxCaption)
            End If
            ' Setting DialogResult on a shown modal form closes it, so a failed launch ends the
            ' dialog immediately.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Runs on the form's thread because of SynchronizingObject; it releases the Process object and
    ''' ends the dialog with OK.
    ''' </summary>
    Friend Sub ProcessExited(ByVal oSender As Object, ByVal oArgs As System.EventArgs)

        If Not (oSender Is Nothing) Then
            CType(oSender, System.Diagnostics.Process).Close()
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub

#Region "Control Level Events"
    Private Sub btn_SwitchToProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SwitchToProcess.Click
        Try
            If Not m_oProcess Is Nothing Then
                ' Uses the tracked process's current MainWindowHandle, and any error raised while
                ' reading or raising it is ignored.
                BringWindowToTop(m_oProcess.MainWindowHandle)
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    Private Sub btn_ReturnToApp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ReturnToApp.Click
        If Len(m_sDoYouWantToReturnMessage) = 0 Then
            m_sDoYouWantToReturnMessage = "Do you want to return control to your application?"
        End If

        If MsgBox(m_sDoYouWantToReturnMessage, MsgBoxStyle.YesNo + MsgBoxStyle.Question, m_sMsgBoxCaption) = MsgBoxResult.Yes Then
            Try
                If Not m_oProcess Is Nothing Then
                    ' CloseMainWindow only posts a close request to the child and does not wait
                    ' for it; the field is then cleared and the dialog ends with Cancel, whether
                    ' or not the child has actually exited.
                    m_oProcess.CloseMainWindow()
                    m_oProcess.Close()
                    m_oProcess = Nothing
                End If
            Catch ex As System.Exception

            End Try

            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If

    End Sub
#End Region

#Region "Private Procedures"
    ''' <summary>
    ''' Packs two 16-bit values into one Integer, with LoWord in bytes 0–1 and HiWord in bytes 2–3
    ''' in machine byte order; on little-endian hardware, LoWord 1 and HiWord 2 give &amp;H00020001
    ''' = 131073.
    ''' </summary>
    Private Function MakeInteger(ByVal LoWord As Short, ByVal HiWord As Short) As Integer
        Dim byt() As Byte = New Byte(3) {}
        System.BitConverter.GetBytes(LoWord).CopyTo(byt, 0)
        System.BitConverter.GetBytes(HiWord).CopyTo(byt, 2)
        Return System.BitConverter.ToInt32(byt, 0)
    End Function
#End Region

End Class
End Namespace
