Imports Eltelix.PIA.RE7

''' <summary>
''' Lists the users who have the plug-in open (the holders of the shared master lock), shown when
''' the options cannot be changed because others are using the plug-in.
''' </summary>
<CLSCompliant(False)>
Public Class frm_CurrentUsers
    Inherits System.Windows.Forms.Form

    Friend WithEvents LabelInfo As System.Windows.Forms.Label
    Friend WithEvents ListBoxUsers As System.Windows.Forms.ListBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button

    ''' <summary>
    ''' Must be set before the form is shown, since Load uses its session context to read the locks.
    ''' </summary>
    Public Property DorrivoPlugin As Plugin

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frm_CurrentUsers_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim lockMgr As New RELibA.CLockManagerClass
        lockMgr.Init(DorrivoPlugin.SessionContext)
        ' Holders are read by index from 0 to the count minus one, so with no holders the list
        ' stays empty.
        For i As Integer = 0 To lockMgr.NumLocksForNamedLock(Plugin.MASTER_LOCK_NAME) - 1
            Dim sComputer As String = Nothing
            Dim sUserName As String = Nothing
            ' Only the computer and user name are used, and the remaining arguments are given as
            ' 0.
            lockMgr.GetNextNamedLockInfo(Plugin.MASTER_LOCK_NAME, i, sComputer, sUserName, 0, 0, 0, 0, 0)
            ListBoxUsers.Items.Add(sUserName & " on " & sComputer)
        Next
    End Sub

    Private Sub InitializeComponent()
        Me.LabelInfo = New System.Windows.Forms.Label()
        Me.ListBoxUsers = New System.Windows.Forms.ListBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.LabelInfo.Location = New System.Drawing.Point(12, 12)
        Me.LabelInfo.Name = "LabelInfo"
        Me.LabelInfo.Size = New System.Drawing.Size(356, 32)
        Me.LabelInfo.Text = "Other users are using the plug-in. The options may be viewed but not changed until they close it."
        Me.ListBoxUsers.Location = New System.Drawing.Point(12, 50)
        Me.ListBoxUsers.Name = "ListBoxUsers"
        Me.ListBoxUsers.Size = New System.Drawing.Size(356, 108)
        Me.ListBoxUsers.TabIndex = 1
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(293, 166)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "OK"
        Me.AcceptButton = Me.ButtonOK
        Me.CancelButton = Me.ButtonOK
        Me.ClientSize = New System.Drawing.Size(380, 200)
        Me.Controls.Add(Me.LabelInfo)
        Me.Controls.Add(Me.ListBoxUsers)
        Me.Controls.Add(Me.ButtonOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_CurrentUsers"
        Me.ShowInTaskbar = False
        Me.Text = "Current users"
        Me.ResumeLayout(False)
    End Sub

End Class
