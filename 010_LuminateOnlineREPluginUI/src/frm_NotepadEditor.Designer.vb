<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<CLSCompliant(False)> _
Partial Class frm_NotepadEditor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_NotepadEditor))
        Me.ToolStrip_Main = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonFinish = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonClose = New System.Windows.Forms.ToolStripButton()
        Me.RichTextBoxNotes = New System.Windows.Forms.RichTextBox()
        Me.LabelUpdate = New System.Windows.Forms.Label()
        Me.ToolStrip_Main.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip_Main
        '
        Me.ToolStrip_Main.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonFinish, Me.ToolStripButtonClose})
        Me.ToolStrip_Main.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip_Main.Name = "ToolStrip_Main"
        Me.ToolStrip_Main.Size = New System.Drawing.Size(460, 25)
        Me.ToolStrip_Main.TabIndex = 13
        Me.ToolStrip_Main.Text = "ToolStrip1"
        '
        'ToolStripButtonFinish
        '
        Me.ToolStripButtonFinish.Image = CType(resources.GetObject("ToolStripButtonFinish.Image"), System.Drawing.Image)
        Me.ToolStripButtonFinish.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonFinish.Name = "ToolStripButtonFinish"
        Me.ToolStripButtonFinish.Size = New System.Drawing.Size(106, 22)
        Me.ToolStripButtonFinish.Text = "&Save and Close"
        Me.ToolStripButtonFinish.Visible = False
        '
        'ToolStripButtonClose
        '
        Me.ToolStripButtonClose.Image = CType(resources.GetObject("ToolStripButtonClose.Image"), System.Drawing.Image)
        Me.ToolStripButtonClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonClose.Name = "ToolStripButtonClose"
        Me.ToolStripButtonClose.Size = New System.Drawing.Size(63, 22)
        Me.ToolStripButtonClose.Text = "&Cancel"
        '
        'RichTextBoxNotes
        '
        Me.RichTextBoxNotes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBoxNotes.Location = New System.Drawing.Point(12, 40)
        Me.RichTextBoxNotes.Name = "RichTextBoxNotes"
        Me.RichTextBoxNotes.Size = New System.Drawing.Size(436, 260)
        Me.RichTextBoxNotes.TabIndex = 14
        Me.RichTextBoxNotes.Text = ""
        '
        'LabelUpdate
        '
        Me.LabelUpdate.AutoSize = True
        Me.LabelUpdate.Location = New System.Drawing.Point(371, 23)
        Me.LabelUpdate.Name = "LabelUpdate"
        Me.LabelUpdate.Size = New System.Drawing.Size(45, 13)
        Me.LabelUpdate.TabIndex = 15
        Me.LabelUpdate.Text = "Update:"
        Me.LabelUpdate.Visible = False
        '
        'frm_NotepadEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(460, 312)
        Me.Controls.Add(Me.LabelUpdate)
        Me.Controls.Add(Me.RichTextBoxNotes)
        Me.Controls.Add(Me.ToolStrip_Main)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "frm_NotepadEditor"
        Me.Text = "Notepad Details"
        Me.ToolStrip_Main.ResumeLayout(False)
        Me.ToolStrip_Main.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip_Main As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonFinish As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents RichTextBoxNotes As System.Windows.Forms.RichTextBox
    Friend WithEvents LabelUpdate As System.Windows.Forms.Label
End Class
