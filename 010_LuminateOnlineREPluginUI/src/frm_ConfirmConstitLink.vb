''' <summary>
''' Asks what to do with the constituent chosen in the matching grid: Yes links the transaction to
''' it, No opens the record, Cancel does neither. The caller sets the question in Label1.
''' </summary>
Public Class frm_ConfirmConstitLink
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As System.Windows.Forms.Label
    ''' <summary>
    ''' As the accept button, Link answers Enter with Yes, while Escape maps to Cancel.
    ''' </summary>
    Friend WithEvents ButtonLink As System.Windows.Forms.Button
    Friend WithEvents ButtonOpen As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtonLink = New System.Windows.Forms.Button()
        Me.ButtonOpen = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(336, 50)
        Me.ButtonLink.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.ButtonLink.Location = New System.Drawing.Point(111, 70)
        Me.ButtonLink.Name = "ButtonLink"
        Me.ButtonLink.Size = New System.Drawing.Size(75, 23)
        Me.ButtonLink.TabIndex = 0
        Me.ButtonLink.Text = "&Link"
        Me.ButtonOpen.DialogResult = System.Windows.Forms.DialogResult.No
        Me.ButtonOpen.Location = New System.Drawing.Point(192, 70)
        Me.ButtonOpen.Name = "ButtonOpen"
        Me.ButtonOpen.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOpen.TabIndex = 1
        Me.ButtonOpen.Text = "&Open"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(273, 70)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "Cancel"
        Me.AcceptButton = Me.ButtonLink
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(360, 105)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonLink)
        Me.Controls.Add(Me.ButtonOpen)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_ConfirmConstitLink"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Link or open"
        Me.ResumeLayout(False)
    End Sub

End Class
