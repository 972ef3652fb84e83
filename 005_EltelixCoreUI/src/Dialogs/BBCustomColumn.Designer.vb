Namespace Dialogs
Partial Class BBCustomColumn

    Private WithEvents BBCustomColumnControl1 As BBCustomColumnControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.BBCustomColumnControl1 = New Eltelix.CoreUI.Dialogs.BBCustomColumnControl(mColumns)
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
        'CustomBtn
        '
        Me.CustomBtn.Name = "CustomBtn"
        Me.CustomBtn.Text = "&Reset to Defaults"
        Me.CustomBtn.Width = 100
        Me.CustomBtn.Visible = True
        Me.CustomBtn.TabIndex = 3
        Me.CustomBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'OKBtn
        '
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.TabIndex = 4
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
        Me.CancelBtn.TabIndex = 5
        Me.CancelBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'BBCustomColumn
        '
        Me.AcceptButton = Me.OKBtn
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(250, 430)
        Me.Controls.Add(Me.BBCustomColumnControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimumSize = New System.Drawing.Size(200, 300)
        Me.Name = "BBNameDialog"
        Me.ShowInTaskbar = False
        Me.ShowPictureBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Controls.SetChildIndex(Me.BBCustomColumnControl1, 0)
        Me.Title = "Select the columns you want to view"
        Me.Description = "Place a checkmark next to each column you want to see.  Use the Up and Down butto" & _
            "ns to change the order in which the columns will appear."
        Me.TopPanelHeight = 80
        Me.Text = "Customize Columns"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
