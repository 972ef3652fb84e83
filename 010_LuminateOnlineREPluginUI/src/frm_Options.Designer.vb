Partial Public Class frm_Options

  'Form overrides dispose to clean up the component list.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer
  Private grpLinks As Eltelix.CoreUI.Controls.BBTranslucentControlBase

  Private WithEvents pnl_Buttons As System.Windows.Forms.Panel
  Friend WithEvents btn_Cancel As System.Windows.Forms.Button
  Friend WithEvents btn_OK As System.Windows.Forms.Button
  Friend WithEvents lnk_About As System.Windows.Forms.LinkLabel

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Options))
    Me.pnl_Buttons = New System.Windows.Forms.Panel()
    Me.lnk_About = New System.Windows.Forms.LinkLabel()
    Me.btn_Cancel = New System.Windows.Forms.Button()
    Me.btn_OK = New System.Windows.Forms.Button()
    Me.pnl_Buttons.SuspendLayout()
    Me.SuspendLayout()
    '
    'pnl_Buttons
    '
    Me.pnl_Buttons.BackColor = System.Drawing.SystemColors.Control
    Me.pnl_Buttons.Controls.Add(Me.lnk_About)
    Me.pnl_Buttons.Controls.Add(Me.btn_Cancel)
    Me.pnl_Buttons.Controls.Add(Me.btn_OK)
    Me.pnl_Buttons.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.pnl_Buttons.Location = New System.Drawing.Point(0, 332)
    Me.pnl_Buttons.Name = "pnl_Buttons"
    Me.pnl_Buttons.Size = New System.Drawing.Size(520, 38)
    Me.pnl_Buttons.TabIndex = 2
    '
    'lnk_About
    '
    Me.lnk_About.Location = New System.Drawing.Point(6, 12)
    Me.lnk_About.Name = "lnk_About"
    Me.lnk_About.Size = New System.Drawing.Size(62, 18)
    Me.lnk_About.TabIndex = 5
    Me.lnk_About.TabStop = True
    Me.lnk_About.Text = "About"
    '
    'btn_Cancel
    '
    Me.btn_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btn_Cancel.Location = New System.Drawing.Point(454, 8)
    Me.btn_Cancel.Name = "btn_Cancel"
    Me.btn_Cancel.Size = New System.Drawing.Size(64, 24)
    Me.btn_Cancel.TabIndex = 4
    Me.btn_Cancel.Text = "Cancel"
    '
    'btn_OK
    '
    Me.btn_OK.Location = New System.Drawing.Point(382, 8)
    Me.btn_OK.Name = "btn_OK"
    Me.btn_OK.Size = New System.Drawing.Size(64, 24)
    Me.btn_OK.TabIndex = 3
    Me.btn_OK.Text = "OK"
    '
    'frm_Options
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.BackColor = System.Drawing.SystemColors.Window
    Me.ClientSize = New System.Drawing.Size(584, 566)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frm_Options"
    Me.ShowInTaskbar = False
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Luminate Online Options"
    Me.pnl_Buttons.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

End Class
