Namespace Export
Partial Class frm_ExportOption
    Inherits Eltelix.CoreUI.Dialogs.BBDialog

    Friend WithEvents chk_IncludeHeader As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chk_Quotes As System.Windows.Forms.CheckBox
    Friend WithEvents chk_OpenInApplication As System.Windows.Forms.CheckBox
    Friend WithEvents cmb_Separator As System.Windows.Forms.ComboBox

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.chk_IncludeHeader = New System.Windows.Forms.CheckBox
        Me.chk_Quotes = New System.Windows.Forms.CheckBox
        Me.cmb_Separator = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.chk_OpenInApplication = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'ApplyBtn
        '
        Me.ApplyBtn.Name = "ApplyBtn"
        Me.ApplyBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'FinishBtn
        '
        Me.FinishBtn.Name = "FinishBtn"
        Me.FinishBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'OKBtn
        '
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.TabIndex = 1009
        Me.OKBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'BackBtn
        '
        Me.BackBtn.Name = "BackBtn"
        Me.BackBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'NextBtn
        '
        Me.NextBtn.Name = "NextBtn"
        Me.NextBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'CancelBtn
        '
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.TabIndex = 1010
        Me.CancelBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'CustomBtn
        '
        Me.CustomBtn.Name = "CustomBtn"
        Me.CustomBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'chk_IncludeHeader
        '
        Me.chk_IncludeHeader.Checked = True
        Me.chk_IncludeHeader.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_IncludeHeader.ForeColor = System.Drawing.SystemColors.WindowText
        Me.chk_IncludeHeader.Location = New System.Drawing.Point(8, 80)
        Me.chk_IncludeHeader.Name = "chk_IncludeHeader"
        Me.chk_IncludeHeader.Size = New System.Drawing.Size(208, 16)
        Me.chk_IncludeHeader.TabIndex = 1004
        Me.chk_IncludeHeader.Text = "Include header"
        Me.chk_IncludeHeader.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'chk_Quotes
        '
        Me.chk_Quotes.Checked = True
        Me.chk_Quotes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_Quotes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.chk_Quotes.Location = New System.Drawing.Point(8, 106)
        Me.chk_Quotes.Name = "chk_Quotes"
        Me.chk_Quotes.Size = New System.Drawing.Size(208, 16)
        Me.chk_Quotes.TabIndex = 1005
        Me.chk_Quotes.Text = "Enclose fields in quotes"
        Me.chk_Quotes.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'cmb_Separator
        '
        Me.cmb_Separator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_Separator.Items.AddRange(New Object() {",", ";", "{Tab}", "{Space}"})
        Me.cmb_Separator.Location = New System.Drawing.Point(88, 128)
        Me.cmb_Separator.Name = "cmb_Separator"
        Me.cmb_Separator.Size = New System.Drawing.Size(72, 21)
        Me.cmb_Separator.TabIndex = 1006
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label1.Location = New System.Drawing.Point(8, 133)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 16)
        Me.Label1.TabIndex = 1007
        Me.Label1.Text = "Field delimiter:"
        '
        'chk_OpenInApplication
        '
        Me.chk_OpenInApplication.ForeColor = System.Drawing.SystemColors.WindowText
        Me.chk_OpenInApplication.Location = New System.Drawing.Point(8, 162)
        Me.chk_OpenInApplication.Name = "chk_OpenInApplication"
        Me.chk_OpenInApplication.Size = New System.Drawing.Size(208, 16)
        Me.chk_OpenInApplication.TabIndex = 1007
        Me.chk_OpenInApplication.Text = "Open file in Excel after export"
        Me.chk_OpenInApplication.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'frm_ExportOption
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(272, 222)
        Me.Controls.Add(Me.chk_OpenInApplication)
        Me.Controls.Add(Me.cmb_Separator)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chk_Quotes)
        Me.Controls.Add(Me.chk_IncludeHeader)
        Me.Description = "Select from the following options to customize the format of the output file."
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MinimumSize = New System.Drawing.Size(184, 184)
        Me.Name = "frm_ExportOption"
        Me.ShowInTaskbar = False
        Me.ShowPictureBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export Options"
        Me.Title = "Export Options"
        Me.Controls.SetChildIndex(Me.chk_IncludeHeader, 0)
        Me.Controls.SetChildIndex(Me.chk_Quotes, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.cmb_Separator, 0)
        Me.Controls.SetChildIndex(Me.chk_OpenInApplication, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
