' Shows and exports the messages stored in the luminatelog table. On load it fills ListBox1 with
' the Message column of the 100 rows with the highest id, highest first. The export button writes
' every row's Message to a text file the user picks, one per line. Save, Closedown and IsInvalid
' satisfy the option-base members without doing anything, so this page never blocks saving.
Imports System.Data.SqlClient
Imports System.IO
Imports Eltelix.PIA.RE7.BBInterfaces

Partial Public Class ctl_TransactionLog
    Inherits LuminateOnlineREPluginUI.ctlPluginOptionBase


    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        'Set the label at the top of the page.
        Me.lblTop.Text = "RE/LO Incoming and Outgoing message log."

        'Retrieve the list...
        Dim query As String = "select top 100 Message from luminatelog (nolock)order by id desc"
        Dim rebase As New REDataBaseAccess(Plugin.SessionContext)

        ' The user connection is opened before the Using takes the SqlConnection, so it is
        ' disposed once the rows have been read.
        rebase.OpenConnection(REDataBaseAccess.EConnectionType.[User])
        Using connection As System.Data.SqlClient.SqlConnection = rebase.SQLConnection
            Using command As System.Data.SqlClient.SqlCommand = connection.CreateCommand()

                command.CommandType = System.Data.CommandType.Text
                command.CommandText = query
                Using reader As System.Data.SqlClient.SqlDataReader = command.ExecuteReader()

                    ' Each row is appended as one list item after any items already there;
                    ' GetString(0) needs a non-NULL Message and throws on a NULL one.
                    While reader.Read()
                        Me.ListBox1.Items.Add(reader.GetString(0))
                    End While
                End Using
            End Using

        End Using


    End Sub

    ''' <summary>
    ''' Validating the selected option
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ComboBox1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    End Sub

    ''' <summary>
    ''' This is where we will validate the item selected is valid
    ''' </summary>
    ''' <returns></returns>
    Private Function ValidateCode() As Boolean
        'Here we can validate the code entered...

        'if valid return true
        Return True
    End Function

    Public Overrides Sub Save()

    End Sub

    ''' <summary>
    ''' Close down
    ''' </summary>
    Public Overrides Sub Closedown()

    End Sub

    ''' <summary>
    ''' Return true if not valid
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function IsInvalid() As Boolean
        ' Returning False means this page never reports invalid input.
        Return False
    End Function


    Private Sub ButtonExport_Click(sender As Object, e As EventArgs) Handles ButtonExport.Click

        Dim dlg As New SaveFileDialog()
        dlg.Filter = "Text|*.txt|Write File|*.wri"
        dlg.Title = "Save a text file"
        ' The dialog result is ignored: cancelling leaves FileName empty, and the check below uses
        ' that to skip the export.
        dlg.ShowDialog()

        If dlg.FileName <> "" Then


            ' The file is created or overwritten before the query runs, so a failed query can
            ' leave it empty or partly written.
            Dim dest As New System.IO.StreamWriter(dlg.FileName)
            Try


            ' Unlike OnLoad there is no TOP limit, so the whole log is exported in descending id
            ' order.
            Dim query As String = "SELECT Message FROM luminatelog (nolock) ORDER BY id DESC"

            Dim rebase As New REDataBaseAccess(Plugin.SessionContext)
            rebase.OpenConnection(REDataBaseAccess.EConnectionType.User)

            Using connection = rebase.SQLConnection
                Using command = connection.CreateCommand()

                    command.CommandType = CommandType.Text
                    command.CommandText = query

                    Using reader = command.ExecuteReader()

                        While reader.Read
                            dest.WriteLine(reader.GetString(0))
                        End While
                    End Using
                End Using


            End Using

            Finally
            ' Close flushes the buffered lines to disk and runs even when the query throws; the
            ' Dispose after it has no further effect.
            dest.Close()
            dest.Dispose()
            End Try

        End If

    End Sub
End Class
