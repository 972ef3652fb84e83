Namespace Dialogs
Partial Class BBDialog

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

    Friend WithEvents TitlePanel As System.Windows.Forms.Panel
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents CommandPanel As System.Windows.Forms.Panel
    Protected WithEvents ApplyBtn As System.Windows.Forms.Button
    Protected WithEvents FinishBtn As System.Windows.Forms.Button
    Protected WithEvents OKBtn As System.Windows.Forms.Button
    Protected WithEvents BackBtn As System.Windows.Forms.Button
    Protected WithEvents NextBtn As System.Windows.Forms.Button
    Protected WithEvents CancelBtn As System.Windows.Forms.Button
    Protected WithEvents CustomBtn As System.Windows.Forms.Button
    Friend WithEvents TopBorderLabel As System.Windows.Forms.Label
    Friend WithEvents PictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents lblDiv As System.Windows.Forms.Label
    Friend WithEvents InnerTopPanel As System.Windows.Forms.Panel
    Friend WithEvents TopPanel As System.Windows.Forms.Panel

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TopPanel = New System.Windows.Forms.Panel
        Me.InnerTopPanel = New System.Windows.Forms.Panel
        Me.TitlePanel = New System.Windows.Forms.Panel
        Me.DescriptionPanel = New System.Windows.Forms.Panel
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.lblDiv = New System.Windows.Forms.Label
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.PictureBox = New System.Windows.Forms.PictureBox
        Me.BottomPanel = New System.Windows.Forms.Panel
        Me.CommandPanel = New System.Windows.Forms.Panel
        Me.ApplyBtn = New System.Windows.Forms.Button
        Me.FinishBtn = New System.Windows.Forms.Button
        Me.OKBtn = New System.Windows.Forms.Button
        Me.BackBtn = New System.Windows.Forms.Button
        Me.NextBtn = New System.Windows.Forms.Button
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.CustomBtn = New System.Windows.Forms.Button
        Me.TopBorderLabel = New System.Windows.Forms.Label
        Me.TopPanel.SuspendLayout()
        Me.TitlePanel.SuspendLayout()
        Me.DescriptionPanel.SuspendLayout()
        Me.BottomPanel.SuspendLayout()
        Me.CommandPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'InnerTopPanel
        '
        Me.InnerTopPanel.BackColor = System.Drawing.SystemColors.Window
        Me.InnerTopPanel.Controls.Add(Me.TitlePanel)
        Me.InnerTopPanel.Controls.Add(Me.PictureBox)
        Me.InnerTopPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InnerTopPanel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.InnerTopPanel.Location = New System.Drawing.Point(0, 0)
        Me.InnerTopPanel.Name = "InnerTopPanel"
        Me.InnerTopPanel.Size = New System.Drawing.Size(272, 68)
        Me.InnerTopPanel.TabIndex = 1000
        '
        'lblDiv
        '
        Me.lblDiv.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDiv.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblDiv.Location = New System.Drawing.Point(0, 269)
        Me.lblDiv.Name = "lblDiv"
        Me.lblDiv.Size = New System.Drawing.Size(342, 3)
        Me.lblDiv.TabIndex = 5
        Me.lblDiv.Text = ""
        '
        'TopPanel
        '
        Me.TopPanel.BackColor = System.Drawing.SystemColors.Control
        Me.TopPanel.Controls.Add(Me.lblDiv)
        Me.TopPanel.Controls.Add(Me.InnerTopPanel)
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPanel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TopPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopPanel.Name = "TopPanel"
        Me.TopPanel.Size = New System.Drawing.Size(272, 68)
        Me.TopPanel.TabIndex = 1000
        Me.lblDiv.BringToFront()
        '
        'TitlePanel
        '
        Me.TitlePanel.Controls.Add(Me.DescriptionPanel)
        Me.TitlePanel.Controls.Add(Me.TitleLabel)
        Me.TitlePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TitlePanel.Location = New System.Drawing.Point(34, 0)
        Me.TitlePanel.Name = "TitlePanel"
        Me.TitlePanel.Size = New System.Drawing.Size(238, 68)
        Me.TitlePanel.TabIndex = 1001
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.Controls.Add(Me.DescriptionLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 22)
        Me.DescriptionPanel.Name = "DescriptionPanel"
        Me.DescriptionPanel.Size = New System.Drawing.Size(238, 46)
        Me.DescriptionPanel.TabIndex = 1007
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DescriptionLabel.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.DescriptionLabel.Location = New System.Drawing.Point(18, 4)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(216, 38)
        Me.DescriptionLabel.TabIndex = 1007
        Me.DescriptionLabel.Text = "Description"
        '
        'TitleLabel
        '
        Me.TitleLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TitleLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.Location = New System.Drawing.Point(0, 0)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(238, 22)
        Me.TitleLabel.TabIndex = 1005
        Me.TitleLabel.Text = "Title "
        Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox
        '
        Me.PictureBox.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox.Name = "PictureBox"
        Me.PictureBox.Size = New System.Drawing.Size(34, 68)
        Me.PictureBox.TabIndex = 1000
        Me.PictureBox.TabStop = False
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.CommandPanel)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 225)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(272, 38)
        Me.BottomPanel.TabIndex = 1003
        '
        'CommandPanel
        '
        Me.CommandPanel.Controls.Add(Me.ApplyBtn)
        Me.CommandPanel.Controls.Add(Me.FinishBtn)
        Me.CommandPanel.Controls.Add(Me.OKBtn)
        Me.CommandPanel.Controls.Add(Me.BackBtn)
        Me.CommandPanel.Controls.Add(Me.NextBtn)
        Me.CommandPanel.Controls.Add(Me.CancelBtn)
        Me.CommandPanel.Controls.Add(Me.CustomBtn)
        Me.CommandPanel.Controls.Add(Me.TopBorderLabel)
        Me.CommandPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CommandPanel.Location = New System.Drawing.Point(0, 0)
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Size = New System.Drawing.Size(272, 38)
        Me.CommandPanel.TabIndex = 1003
        '
        'ApplyBtn
        '
        Me.ApplyBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ApplyBtn.Location = New System.Drawing.Point(212, 10)
        Me.ApplyBtn.Name = "ApplyBtn"
        Me.ApplyBtn.Size = New System.Drawing.Size(56, 22)
        Me.ApplyBtn.TabIndex = 1008
        Me.ApplyBtn.Text = "Apply"
        Me.ApplyBtn.Visible = False
        '
        'FinishBtn
        '
        Me.FinishBtn.Location = New System.Drawing.Point(212, 10)
        Me.FinishBtn.Name = "FinishBtn"
        Me.FinishBtn.Size = New System.Drawing.Size(56, 22)
        Me.FinishBtn.TabIndex = 1007
        Me.FinishBtn.Text = "Finish"
        Me.FinishBtn.Visible = False
        '
        'OKBtn
        '
        Me.OKBtn.Location = New System.Drawing.Point(212, 10)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(56, 22)
        Me.OKBtn.TabIndex = 1006
        Me.OKBtn.Text = "OK"
        Me.OKBtn.Visible = False
        '
        'BackBtn
        '
        Me.BackBtn.Location = New System.Drawing.Point(212, 10)
        Me.BackBtn.Name = "BackBtn"
        Me.BackBtn.Size = New System.Drawing.Size(56, 22)
        Me.BackBtn.TabIndex = 1005
        Me.BackBtn.Text = "< Back"
        Me.BackBtn.Visible = False
        '
        'NextBtn
        '
        Me.NextBtn.Location = New System.Drawing.Point(212, 10)
        Me.NextBtn.Name = "NextBtn"
        Me.NextBtn.Size = New System.Drawing.Size(56, 22)
        Me.NextBtn.TabIndex = 1004
        Me.NextBtn.Text = "Next >"
        Me.NextBtn.Visible = False
        '
        'CancelBtn
        '
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(212, 10)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(56, 22)
        Me.CancelBtn.TabIndex = 1003
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.Visible = False
        '
        'CustomBtn
        '
        Me.CustomBtn.Location = New System.Drawing.Point(2, 10)
        Me.CustomBtn.Name = "CustomBtn"
        Me.CustomBtn.Size = New System.Drawing.Size(56, 22)
        Me.CustomBtn.TabIndex = 1002
        Me.CustomBtn.Text = "custom"
        Me.CustomBtn.Visible = False
        '
        'TopBorderLabel
        '
        Me.TopBorderLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TopBorderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopBorderLabel.Location = New System.Drawing.Point(0, 0)
        Me.TopBorderLabel.Name = "TopBorderLabel"
        Me.TopBorderLabel.Size = New System.Drawing.Size(272, 3)
        Me.TopBorderLabel.TabIndex = 1001
        '
        'BBDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(272, 263)
        Me.Controls.Add(Me.BottomPanel)
        Me.Controls.Add(Me.TopPanel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(280, 250)
        Me.Name = "BBDialog"
        Me.Text = "BBDialog"
        Me.TopPanel.ResumeLayout(False)
        Me.TitlePanel.ResumeLayout(False)
        Me.DescriptionPanel.ResumeLayout(False)
        Me.BottomPanel.ResumeLayout(False)
        Me.CommandPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
