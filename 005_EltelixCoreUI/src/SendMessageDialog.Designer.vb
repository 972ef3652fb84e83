Partial Class SendMessageDialog
    Inherits Eltelix.CoreUI.Dialogs.BBDialog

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents txtNetSend As System.Windows.Forms.TextBox
    Friend WithEvents lblSendTo As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtMessage = New System.Windows.Forms.TextBox
        Me.txtNetSend = New System.Windows.Forms.TextBox
        Me.lblSendTo = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'OKBtn
        '
        Me.OKBtn.TabIndex = 3
        '
        'txtMessage
        '
        Me.txtMessage.Location = New System.Drawing.Point(2, 3)
        Me.txtMessage.Multiline = True
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.Size = New System.Drawing.Size(267, 118)
        Me.txtMessage.TabIndex = 0
        Me.txtMessage.Text = ""
        '
        'txtNetSend
        '
        Me.txtNetSend.Location = New System.Drawing.Point(51, 127)
        Me.txtNetSend.Name = "txtNetSend"
        Me.txtNetSend.Size = New System.Drawing.Size(217, 20)
        Me.txtNetSend.TabIndex = 2
        Me.txtNetSend.Text = ""
        '
        'lblSendTo
        '
        Me.lblSendTo.Location = New System.Drawing.Point(2, 127)
        Me.lblSendTo.Name = "lblSendTo"
        Me.lblSendTo.Size = New System.Drawing.Size(46, 20)
        Me.lblSendTo.TabIndex = 1
        Me.lblSendTo.Text = "Send to:"
        Me.lblSendTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SendMessageDialog
        '
        Me.AcceptButton = Me.OKBtn
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(272, 195)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSendTo, Me.txtNetSend, Me.txtMessage})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MinimumSize = New System.Drawing.Size(184, 184)
        Me.Name = "SendMessageDialog"
        Me.ShowTopPanel = False
        Me.Text = "Send Message"
        Me.ResumeLayout(False)

    End Sub

End Class
