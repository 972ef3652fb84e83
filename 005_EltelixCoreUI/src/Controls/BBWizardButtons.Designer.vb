Namespace Controls
    Partial Class BBWizardButtons
        Inherits BBTranslucentControlBase

        'UserControl overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Public WithEvents CancelButton As System.Windows.Forms.Button
        Private WithEvents BackButton As System.Windows.Forms.Button
        Private WithEvents NextButton As System.Windows.Forms.Button
        Public WithEvents OKButton As System.Windows.Forms.Button
        Public WithEvents FinishButton As System.Windows.Forms.Button
        Public WithEvents HelpButton As System.Windows.Forms.Button

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.CancelButton = New System.Windows.Forms.Button
            Me.BackButton = New System.Windows.Forms.Button
            Me.NextButton = New System.Windows.Forms.Button
            Me.OKButton = New System.Windows.Forms.Button
            Me.FinishButton = New System.Windows.Forms.Button
            Me.HelpButton = New System.Windows.Forms.Button
            Me.SuspendLayout()
            '
            'CancelButton
            '
            Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.CancelButton.Location = New System.Drawing.Point(286, 6)
            Me.CancelButton.Name = "CancelButton"
            Me.CancelButton.Size = New System.Drawing.Size(66, 22)
            Me.CancelButton.TabIndex = 4
            Me.CancelButton.Text = "Cancel"
            '
            'BackButton
            '
            Me.BackButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.BackButton.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.BackButton.Location = New System.Drawing.Point(78, 6)
            Me.BackButton.Name = "BackButton"
            Me.BackButton.Size = New System.Drawing.Size(66, 22)
            Me.BackButton.TabIndex = 0
            Me.BackButton.Text = "< Back"
            '
            'NextButton
            '
            Me.NextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.NextButton.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.NextButton.Location = New System.Drawing.Point(148, 6)
            Me.NextButton.Name = "NextButton"
            Me.NextButton.Size = New System.Drawing.Size(66, 22)
            Me.NextButton.TabIndex = 1
            Me.NextButton.Text = "Next >"
            '
            'OKButton
            '
            Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.OKButton.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.OKButton.Location = New System.Drawing.Point(216, 6)
            Me.OKButton.Name = "OKButton"
            Me.OKButton.Size = New System.Drawing.Size(66, 22)
            Me.OKButton.TabIndex = 2
            Me.OKButton.Text = "OK"
            Me.OKButton.Visible = False
            '
            'FinishButton
            '
            Me.FinishButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.FinishButton.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.FinishButton.Location = New System.Drawing.Point(216, 6)
            Me.FinishButton.Name = "FinishButton"
            Me.FinishButton.Size = New System.Drawing.Size(66, 22)
            Me.FinishButton.TabIndex = 3
            Me.FinishButton.Text = "Finish"
            '
            'HelpButton
            '
            Me.HelpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.HelpButton.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.HelpButton.Location = New System.Drawing.Point(2, 6)
            Me.HelpButton.Name = "HelpButton"
            Me.HelpButton.Size = New System.Drawing.Size(66, 22)
            Me.HelpButton.TabIndex = 5
            Me.HelpButton.Text = "Help"
            Me.HelpButton.Visible = False
            '
            'BBWizardButtons
            '
            Me.Controls.Add(Me.HelpButton)
            Me.Controls.Add(Me.FinishButton)
            Me.Controls.Add(Me.OKButton)
            Me.Controls.Add(Me.NextButton)
            Me.Controls.Add(Me.BackButton)
            Me.Controls.Add(Me.CancelButton)
            Me.DockPadding.All = 5
            Me.Name = "BBWizardButtons"
            Me.Size = New System.Drawing.Size(354, 30)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
