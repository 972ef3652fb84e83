Namespace Dialogs

    Partial Public NotInheritable Class BBNameDialog

    Private WithEvents lblName As CoreUI.Controls.BBLabel
    Private WithEvents txtName As System.Windows.Forms.TextBox
    Private WithEvents lblLegend As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblDesc As CoreUI.Controls.BBLabel

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Form Designer generated code "

    '	Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()


        Me.lblName = New Eltelix.CoreUI.Controls.BBLabel
        Me.txtName = New System.Windows.Forms.TextBox
        Me.lblLegend = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.lblDesc = New Eltelix.CoreUI.Controls.BBLabel
        Me.SuspendLayout()
        '
        'ApplyBtn
        '
        Me.ApplyBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ApplyBtn.Name = "ApplyBtn"
        '
        'CustomBtn
        '
        Me.CustomBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CustomBtn.Name = "CustomBtn"
        '
        'CancelBtn
        '
        Me.CancelBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CancelBtn.Location = New System.Drawing.Point(288, 10)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.TabIndex = 4
        '
        'FinishBtn
        '
        Me.FinishBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.FinishBtn.Name = "FinishBtn"
        '
        'OKBtn
        '
        Me.OKBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.OKBtn.Location = New System.Drawing.Point(230, 10)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.TabIndex = 3
        '
        'NextBtn
        '
        Me.NextBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.NextBtn.Name = "NextBtn"
        '
        'BackBtn
        '
        Me.BackBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BackBtn.Name = "BackBtn"
        '
        'lblName
        '
        Me.lblName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblName.Location = New System.Drawing.Point(0, 78)
        Me.lblName.Name = "lblName"
        Me.lblName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblName.ShowToolTip = False
        Me.lblName.Size = New System.Drawing.Size(74, 20)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Name:"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblName.TrimStyle = Eltelix.CoreUI.Controls.BBLabel.BBLabelTrimStyle.EllipsesCharacter
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(76, 79)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(256, 20)
        Me.txtName.TabIndex = 1
        Me.txtName.Text = "Name"
        '
        'lblLegend
        '
        Me.lblLegend.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblLegend.Location = New System.Drawing.Point(76, 170)
        Me.lblLegend.Name = "lblLegend"
        Me.lblLegend.Size = New System.Drawing.Size(256, 62)
        Me.lblLegend.TabIndex = 4
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(76, 104)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(256, 62)
        Me.txtDescription.TabIndex = 3
        Me.txtDescription.Text = "Description"
        '
        'lblDesc
        '
        Me.lblDesc.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblDesc.Location = New System.Drawing.Point(0, 104)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblDesc.ShowToolTip = False
        Me.lblDesc.Size = New System.Drawing.Size(74, 20)
        Me.lblDesc.TabIndex = 2
        Me.lblDesc.Text = "Description:"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblDesc.TrimStyle = Eltelix.CoreUI.Controls.BBLabel.BBLabelTrimStyle.EllipsesCharacter
        '
        'BBNameDialog
        '
        Me.AcceptButton = Me.OKBtn
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(346, 274)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lblLegend)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblDesc)
        Me.Controls.Add(Me.lblName)
        Me.Description = "Select a name for your entity in this step."
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.ImageWidth = 10
        Me.MinimumSize = New System.Drawing.Size(184, 184)
        Me.Name = "BBNameDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = ""
        Me.Title = "Name"
        Me.Controls.SetChildIndex(Me.lblName, 0)
        Me.Controls.SetChildIndex(Me.lblDesc, 0)
        Me.Controls.SetChildIndex(Me.txtName, 0)
        Me.Controls.SetChildIndex(Me.lblLegend, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class


End Namespace
