' Collects recipients and a message and delivers the message to each recipient by running the
' Windows NET SEND command. SendTo and Message read and write the two text boxes directly, and OK
' is enabled only while both hold text. On OK the recipient text is split on semicolons, and each
' part gets its own hidden command run, with an argument or missing-file failure for one recipient
' shown before the next is tried. Both buttons end by disposing the form.
Imports Eltelix.CoreUI.Dialogs

Public Class SendMessageDialog

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

#Region "Public Property Procedures"
    Public Property SendTo() As String
        Get
            Return txtNetSend.Text
        End Get
        Set(ByVal Value As String)
            txtNetSend.Text = Value
        End Set
    End Property
    Public Property Message() As String
        Get
            Return txtMessage.Text
        End Get
        Set(ByVal Value As String)
            txtMessage.Text = Value
        End Set
    End Property
#End Region
#Region "Control Event Handlers"
    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        Dim iIndex As Integer
        ' "a;b" yields two recipients, while "a;" yields "a" and an empty entry, which still gets
        ' its own command.
        Dim arrUsr() As String = Split(txtNetSend.Text, ";")
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        For iIndex = 0 To arrUsr.Length - 1
            Try
                sendMessage(txtMessage.Text, arrUsr(iIndex))
            Catch ex As ArgumentException
                MsgBox("Unable to send message to '" & arrUsr(iIndex) & "'" & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, Me.Text)
            Catch ex As IO.FileNotFoundException
                MsgBox("Unable to send message to '" & arrUsr(iIndex) & "'" & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, Me.Text)
            End Try
        Next iIndex
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ' The form is disposed instead of given a DialogResult, so callers cannot tell OK from
        ' Cancel by the result.
        Me.Dispose()
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.Dispose()
    End Sub

    Private Sub handleEnable(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNetSend.TextChanged, txtMessage.TextChanged, MyBase.EnabledChanged
        ' Recomputed whenever either box changes or the form's Enabled changes; And evaluates both
        ' lengths.
        OKBtn.Enabled = Len(txtMessage.Text) > 0 And Len(txtNetSend.Text) > 0
    End Sub
#End Region
#Region "Private Procedures"
    Private Sub sendMessage(ByVal sMsg As String, ByVal sUsr As String)
        Dim RetVal As Integer
        Dim sCmd As String
        Try
            ' Double quotes become single quotes so each value stays inside its own quoted
            ' argument: user bob with message Say "hi" gives NET SEND "bob" "Say 'hi'".
            sCmd = "NET SEND """ & Replace(sUsr, """", "'") & """" & " " & """" & Replace(sMsg, """", "'") & """"
            ' Runs hidden and blocks until the command ends or 60000 ms pass.
            RetVal = Shell(sCmd, AppWinStyle.Hide, True, 60000)
        Catch ex1 As System.ArgumentException
            ' Rethrown to the OK loop, which reports it for this recipient and continues with the
            ' next.
            Throw ex1
        Catch ex2 As System.IO.FileNotFoundException
            Throw ex2
        End Try
    End Sub
#End Region
#Region "Load Procedures"
    Private Sub SendMessageDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OKBtn.Enabled = Len(txtMessage.Text) > 0 And Len(txtNetSend.Text) > 0
    End Sub
#End Region
End Class
