''' <summary>
''' Dialog for editing a notes string: the caller sets Notes, the form shows it on load, Finish
''' copies the edited text back and closes with OK, and Close returns Cancel, leaving Notes
''' unchanged.
''' </summary>
Public Class frm_NotepadEditor

    Private mNotes As String

    Public Property Notes() As String
        Get
            Return mNotes
        End Get
        Set(ByVal value As String)
            mNotes = value
        End Set
    End Property

    Private Sub frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RichTextBoxNotes.Text = mNotes
        LabelUpdate.Visible = False
    End Sub

    Private Sub ToolStripButtonFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonFinish.Click
        mNotes = RichTextBoxNotes.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub ToolStripButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
