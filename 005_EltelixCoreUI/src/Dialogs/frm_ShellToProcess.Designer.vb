Namespace Dialogs

Partial Class frm_ShellToProcess
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            If Not m_oProcess Is Nothing Then
                Try
                    m_oProcess.Close()
                Catch ex As System.Exception

                End Try
            End If

            If Not (components Is Nothing) Then
                components.Dispose()
            End If

        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private WithEvents btn_SwitchToProcess As System.Windows.Forms.Button
    Private WithEvents btn_ReturnToApp As System.Windows.Forms.Button

    Private WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btn_SwitchToProcess = New System.Windows.Forms.Button
        Me.btn_ReturnToApp = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btn_SwitchToProcess
        '
        Me.btn_SwitchToProcess.Location = New System.Drawing.Point(121, 85)
        Me.btn_SwitchToProcess.Name = "btn_SwitchToProcess"
        Me.btn_SwitchToProcess.Size = New System.Drawing.Size(128, 32)
        Me.btn_SwitchToProcess.TabIndex = 1009
        Me.btn_SwitchToProcess.Text = "Switch to Process"
        Me.btn_SwitchToProcess.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'btn_ReturnToApp
        '
        Me.btn_ReturnToApp.Location = New System.Drawing.Point(121, 125)
        Me.btn_ReturnToApp.Name = "btn_ReturnToApp"
        Me.btn_ReturnToApp.Size = New System.Drawing.Size(128, 32)
        Me.btn_ReturnToApp.TabIndex = 1010
        Me.btn_ReturnToApp.Text = "Return to Application"
        Me.btn_ReturnToApp.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.Controls.Add(Me.DescriptionLabel)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(384, 54)
        Me.Panel1.TabIndex = 1011
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)
        Me.DescriptionLabel.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DescriptionLabel.Location = New System.Drawing.Point(5, 5)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(360, 45)
        Me.DescriptionLabel.TabIndex = 1009
        Me.DescriptionLabel.Text = "Description"
        '
        'frm_ShellToProcess
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(370, 184)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btn_ReturnToApp)
        Me.Controls.Add(Me.btn_SwitchToProcess)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_ShellToProcess"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Switch to Process"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
