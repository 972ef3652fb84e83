''' <summary>
''' Tells the outcome of a batch run and asks whether to open the new batch: Yes opens it, No does
''' not.
''' </summary>
Public Class frm_ConfirmOpenBatch
    Inherits System.Windows.Forms.Form

    Friend WithEvents LabelMessage As System.Windows.Forms.Label
    ''' <summary>
    ''' As the accept and cancel buttons, Yes answers Enter and No answers Escape.
    ''' </summary>
    Friend WithEvents ButtonYes As System.Windows.Forms.Button
    Friend WithEvents ButtonNo As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Backed by the label itself, so text set before the form is shown is what appears.
    ''' </summary>
    Public Property Message As String
        Get
            Return LabelMessage.Text
        End Get
        Set(value As String)
            LabelMessage.Text = value
        End Set
    End Property

    Private Sub InitializeComponent()
        Me.LabelMessage = New System.Windows.Forms.Label()
        Me.ButtonYes = New System.Windows.Forms.Button()
        Me.ButtonNo = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.LabelMessage.Location = New System.Drawing.Point(12, 12)
        Me.LabelMessage.Name = "LabelMessage"
        Me.LabelMessage.Size = New System.Drawing.Size(396, 110)
        Me.LabelMessage.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.ButtonYes.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.ButtonYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.ButtonYes.Location = New System.Drawing.Point(252, 130)
        Me.ButtonYes.Name = "ButtonYes"
        Me.ButtonYes.Size = New System.Drawing.Size(75, 23)
        Me.ButtonYes.TabIndex = 0
        Me.ButtonYes.Text = "&Yes"
        Me.ButtonNo.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.ButtonNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.ButtonNo.Location = New System.Drawing.Point(333, 130)
        Me.ButtonNo.Name = "ButtonNo"
        Me.ButtonNo.Size = New System.Drawing.Size(75, 23)
        Me.ButtonNo.TabIndex = 1
        Me.ButtonNo.Text = "&No"
        Me.AcceptButton = Me.ButtonYes
        Me.CancelButton = Me.ButtonNo
        Me.ClientSize = New System.Drawing.Size(420, 165)
        Me.Controls.Add(Me.LabelMessage)
        Me.Controls.Add(Me.ButtonYes)
        Me.Controls.Add(Me.ButtonNo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_ConfirmOpenBatch"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Batch created"
        Me.ResumeLayout(False)
    End Sub

End Class
