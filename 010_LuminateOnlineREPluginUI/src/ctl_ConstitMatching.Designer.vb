Partial Class ctl_ConstitMatching
    Inherits ctlPluginOptionBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents CheckBoxMatchExact As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxInactive As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxDeceased As System.Windows.Forms.CheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CheckBoxMatchExact = New System.Windows.Forms.CheckBox()
        Me.CheckBoxInactive = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDeceased = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'CheckBoxMatchExact
        '
        Me.CheckBoxMatchExact.AutoSize = True
        Me.CheckBoxMatchExact.Location = New System.Drawing.Point(12, 461)
        Me.CheckBoxMatchExact.Name = "CheckBoxMatchExact"
        Me.CheckBoxMatchExact.Size = New System.Drawing.Size(86, 17)
        Me.CheckBoxMatchExact.TabIndex = 13
        Me.CheckBoxMatchExact.Text = "Exact Match"
        Me.CheckBoxMatchExact.UseVisualStyleBackColor = True
        '
        'CheckBoxInactive
        '
        Me.CheckBoxInactive.AutoSize = True
        Me.CheckBoxInactive.Location = New System.Drawing.Point(104, 461)
        Me.CheckBoxInactive.Name = "CheckBoxInactive"
        Me.CheckBoxInactive.Size = New System.Drawing.Size(102, 17)
        Me.CheckBoxInactive.TabIndex = 14
        Me.CheckBoxInactive.Text = "Include Inactive"
        Me.CheckBoxInactive.UseVisualStyleBackColor = True
        '
        'CheckBoxDeceased
        '
        Me.CheckBoxDeceased.AutoSize = True
        Me.CheckBoxDeceased.Location = New System.Drawing.Point(212, 461)
        Me.CheckBoxDeceased.Name = "CheckBoxDeceased"
        Me.CheckBoxDeceased.Size = New System.Drawing.Size(113, 17)
        Me.CheckBoxDeceased.TabIndex = 15
        Me.CheckBoxDeceased.Text = "Include Deceased"
        Me.CheckBoxDeceased.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Location = New System.Drawing.Point(12, 74)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(3)
        Me.Panel1.Size = New System.Drawing.Size(320, 381)
        Me.Panel1.TabIndex = 16
        '
        'ctl_ConstitMatching
        '
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.CheckBoxDeceased)
        Me.Controls.Add(Me.CheckBoxInactive)
        Me.Controls.Add(Me.CheckBoxMatchExact)
        Me.Name = "ctl_ConstitMatching"
        Me.Size = New System.Drawing.Size(340, 481)
        Me.Controls.SetChildIndex(Me.CheckBoxMatchExact, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxInactive, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxDeceased, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
