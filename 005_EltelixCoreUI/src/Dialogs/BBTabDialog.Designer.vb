Namespace Dialogs
    Partial Class BBTabDialog

#Region " Windows Form Designer generated code "

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub

        'Form overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Protected WithEvents TabPage1 As System.Windows.Forms.TabPage
        Protected WithEvents TabControl As System.Windows.Forms.TabControl

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.TabControl = New System.Windows.Forms.TabControl
            Me.TabPage1 = New System.Windows.Forms.TabPage
            Me.TabControl.SuspendLayout()
            Me.SuspendLayout()
            '
            'TabControl
            '
            Me.TabControl.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
            Me.TabControl.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabPage1})
            Me.TabControl.Location = New System.Drawing.Point(0, 76)
            Me.TabControl.Name = "TabControl"
            Me.TabControl.SelectedIndex = 0
            Me.TabControl.Size = New System.Drawing.Size(420, 270)
            Me.TabControl.TabIndex = 3
            '
            'TabPage1
            '
            Me.TabPage1.Location = New System.Drawing.Point(4, 22)
            Me.TabPage1.Name = "TabPage1"
            Me.TabPage1.Size = New System.Drawing.Size(412, 244)
            Me.TabPage1.TabIndex = 0
            Me.TabPage1.Text = "General"
            '
            'BBTabDialog
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.ClientSize = New System.Drawing.Size(420, 389)
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabControl})
            Me.MinimumSize = New System.Drawing.Size(184, 184)
            Me.Name = "BBTabDialog"
            Me.Text = "BBTabDialog"
            Me.TabControl.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class
End Namespace
