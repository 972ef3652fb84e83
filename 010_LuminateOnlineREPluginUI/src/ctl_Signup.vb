Imports Eltelix.PIA.RE7.BBInterfaces
<CLSCompliant(False)> _
Public Class ctl_Signup
    Inherits ctlPluginOptionBase


    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        'fill the dropdown with constituent codes and set the default selection using what's
        'currently defined in Options
        Try
            CodeTable.LoadCodeTableDD(Plugin, ComboBox1, ECodeTableNumbers.tableConstituentCode, Options.SignupConstitCodeTableEntryID)

            'fill the defaults dropdowns and set the default selection
            modDefaults.LoadDefaults(Me.cboIndDefaults, Me.cboOrgDefaults, Plugin, -1, -1)


            lblTop.Text = Plugin.StringLocalizer.BBString("Select a constituent code to be applied to all new constituents added from Luminate Online and specify the Default Sets to use.")
            lblOrgDefaults.Text = Plugin.StringLocalizer.BBString("Default Set applied to all new organizations: ")
            ' The organization set controls stay hidden, so staff pick only the individual set
            ' here, but they are still passed to LoadDefaults, ValidateDefaults and
            ' GetDefaultSettings.
            lblOrgDefaults.Visible = False
            cboOrgDefaults.Visible = False
            btnAddOrgDefaults.Visible = False

        Catch ex As Exception
            ' A load failure is only shown to the user, and the page still opens.
            MsgBox(ex.Message, MsgBoxStyle.Information, SessionContext.MsgBoxCaption)
        End Try
    End Sub

    Private Function ValidateConstitCode() As Boolean
        Return CodeTable.Validate(Plugin, ComboBox1, ECodeTableNumbers.tableConstituentCode, "constituent")
    End Function

    Private Sub ComboBox1_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ComboBox1.Validating
        ' Cancelling keeps focus in the box until the typed code passes validation.
        e.Cancel = Not ValidateConstitCode()
    End Sub

    Public Overrides Sub Closedown()

    End Sub

    ''' <summary>
    ''' True blocks the save. The constituent code is checked first and takes focus, then the
    ''' default sets.
    ''' </summary>
    Public Overrides Function IsInvalid() As Boolean
        If Not ValidateConstitCode() Then
            ComboBox1.Focus()
            Return True
        ElseIf Not modDefaults.ValidateDefaults(Me.cboIndDefaults, Me.cboOrgDefaults, Plugin) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Sub Save()
        ' The stored option is the code table entry ID found from the trimmed text, not the text
        ' itself.
        Options.SignupConstitCodeTableEntryID = Plugin.CodeTableServer.GetTableEntryID(Trim(ComboBox1.Text), ECodeTableNumbers.tableConstituentCode, False)
        modDefaults.GetDefaultSettings(Me.cboIndDefaults, Me.cboOrgDefaults, Plugin)
    End Sub

    Private Sub btnAddNewIndDefaults_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles btnAddNewIndDefaults.LinkClicked
        'call the base method to allow user to configure a new current set of individual defaults:
        Dim id As Integer = modDefaults.AddNewIndDefaults(Plugin)

        'now reload the defaults dropdowns to select these settings automatically
        modDefaults.LoadDefaults(Me.cboIndDefaults, Me.cboOrgDefaults, Plugin, id, -1)
    End Sub

    Private Sub btnAddOrgDefaults_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles btnAddOrgDefaults.LinkClicked
        'call the base method to allow user to configure a new current set of organization defaults:
        Dim id As Integer = modDefaults.AddNewOrgDefaults(Plugin)

        'now reload the defaults dropdowns to select these settings automatically
        modDefaults.LoadDefaults(Me.cboIndDefaults, Me.cboOrgDefaults, Plugin, -1, id)
    End Sub

End Class
