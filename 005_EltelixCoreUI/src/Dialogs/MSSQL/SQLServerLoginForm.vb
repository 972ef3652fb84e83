' Collects credentials for a SQL Server connection, letting the user choose Windows integrated
' login or a SQL login with a name and password. The caller sets ServerName and the Allow flags
' before the form loads. Load then puts the server name into the title and, when Windows login is
' not allowed, hides the mode options and moves the login fields up. Every option or text change
' runs enableControls to keep the fields and the test link in step with the chosen mode.
Option Strict On
Option Explicit On


Imports Eltelix.CoreUI.BBComHandlers

Namespace Dialogs.MSSQL
  Public Class SQLServerLoginForm

    ''' <summary>
    ''' Raised by the test link. With integrated login, the login and password arrive as empty
    ''' strings.
    ''' </summary>
    Public Event TestConnection(ByVal ServerName As String, ByVal Login As String, ByVal Password As String)

    Public Sub New()
      MyBase.New()
      InitializeComponent()
      Dim editMenu As New EditComMenu(Me)
      ' Both text boxes share one EditComMenu instance that is bound to this form.
      LoginNameTextBox.ContextMenu = New BBComContextMenu(editMenu, "EDITCOMMENU")
      PasswordTextBox.ContextMenu = New BBComContextMenu(editMenu, "EDITCOMMENU")
    End Sub

#Region " Auto Variables "
    Private msPassword As String
    Private msServerName As String
    ''' <summary>
    ''' The backing field is read only in Load, so setting this after the form has loaded changes
    ''' nothing.
    ''' </summary>
    Public Property AllowTestConnect() As Boolean
      Get
        AllowTestConnect = mbAllowTestConnect
      End Get
      Set(ByVal Value As Boolean)
        mbAllowTestConnect = Value
      End Set
    End Property
    Private mbAllowTestConnect As Boolean = True
    Public Property AllowWindowsLogin() As Boolean
      Get
        AllowWindowsLogin = mbAllowWindowsLogin
      End Get
      Set(ByVal Value As Boolean)
        mbAllowWindowsLogin = Value
      End Set
    End Property
    Private mbAllowWindowsLogin As Boolean = True
    ''' <summary>
    ''' Reads the radio button directly, so the value is always current. Setting False selects the
    ''' SQL option rather than just clearing the Windows one.
    ''' </summary>
    Public Property IntegratedLogin() As Boolean
      Get
        IntegratedLogin = optUseWinNT.Checked
      End Get
      Set(ByVal Value As Boolean)
        If Value Then
          optUseWinNT.Checked = True
        Else
          optUseSQL.Checked = True
        End If
      End Set
    End Property
    Public Property LoginName() As String
      Get
        LoginName = LoginNameTextBox.Text
      End Get
      Set(ByVal Value As String)
        LoginNameTextBox.Text = Value
      End Set
    End Property
    Public ReadOnly Property Password() As String
      Get
        Password = PasswordTextBox.Text
      End Get
    End Property
    ''' <summary>
    ''' Kept in a field rather than a control. It fills the title in Load and is passed with every
    ''' TestConnection event.
    ''' </summary>
    Public Property ServerName() As String
      Get
        ServerName = msServerName
      End Get
      Set(ByVal Value As String)
        msServerName = Value
      End Set
    End Property
#End Region

#Region "Event Handlers"
    Private Sub SQLServerLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      Me.Title = Replace(Me.Title, "%1", msServerName)
      Me.TestLinkLabel.Visible = mbAllowTestConnect
      If Not mbAllowWindowsLogin Then
        optUseWinNT.Visible = False
        optUseSQL.Visible = False
        optUseSQL.Checked = True
        ' With the options hidden, the login row takes the SQL option's position, and the password
        ' row sits one label height plus 4 pixels below it.
        LoginLabel.Top = optUseSQL.Top
        LoginNameTextBox.Top = optUseSQL.Top
        PasswordLabel.Top = optUseSQL.Top + LoginLabel.Height + 4
        PasswordTextBox.Top = PasswordLabel.Top
        ' Disabling the Windows option makes enableControls force SQL mode on every later call, so
        ' integrated login cannot be chosen again.
        optUseWinNT.Enabled = mbAllowWindowsLogin
      End If

      enableControls()

      ' set initial focus
      If LoginNameTextBox.Enabled Then
        LoginNameTextBox.Focus()
      Else
        OKBtn.Focus()
      End If
    End Sub
    Private Sub handlesEnableControls(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optUseWinNT.CheckedChanged, optUseSQL.CheckedChanged, LoginNameTextBox.TextChanged, PasswordTextBox.TextChanged
      enableControls()
    End Sub
    ''' <summary>
    ''' Focuses the first empty SQL field, or OK when both are filled or integrated login is chosen.
    ''' </summary>
    Private Sub setInitialFocus()
      If optUseSQL.Checked Then
        If Len(LoginNameTextBox.Text) = 0 Then
          LoginNameTextBox.Select()
        ElseIf Len(PasswordTextBox.Text) = 0 Then
          PasswordTextBox.Select()
        Else
          OKBtn.Select()
        End If
      Else
        OKBtn.Select()
      End If

    End Sub
    Private Sub enableControls()
      ' Keeps SQL mode selected whenever Load has disabled the Windows option.
      If Not optUseWinNT.Enabled Then optUseSQL.Checked = True

      If optUseSQL.Checked Then
        ' A SQL login needs at least a name before it can be tested. The password may be empty.
        TestLinkLabel.Enabled = Len(LoginNameTextBox.Text) > 0
      Else
        TestLinkLabel.Enabled = True
      End If

      LoginLabel.Enabled = optUseSQL.Checked
      LoginNameTextBox.Enabled = optUseSQL.Checked
      PasswordLabel.Enabled = optUseSQL.Checked
      PasswordTextBox.Enabled = optUseSQL.Checked
    End Sub
    Private Sub TestLinkLabel_LinkClicked(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
            Handles TestLinkLabel.LinkClicked
      raiseTestConnection()
    End Sub
#End Region

#Region "Methods"
    Private Sub raiseTestConnection()
      If optUseSQL.Checked Then
        RaiseEvent TestConnection(msServerName, LoginNameTextBox.Text, PasswordTextBox.Text)
      Else
        RaiseEvent TestConnection(msServerName, "", "")
      End If
    End Sub
#End Region

    Private Sub handleSelect(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoginNameTextBox.Enter, PasswordTextBox.Enter
      ' Selecting all text on entry lets typing replace the whole current value.
      CType(sender, TextBox).SelectAll()
    End Sub
    Private Sub SQLServerLoginForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
      ' A Static local keeps its value between calls, so initial focus is set on the first
      ' activation only, not each time the form is reactivated.
      Static bFirstTime As Boolean
      If Not bFirstTime Then
        bFirstTime = True
        Me.setInitialFocus()
      End If
    End Sub
  End Class
End Namespace
