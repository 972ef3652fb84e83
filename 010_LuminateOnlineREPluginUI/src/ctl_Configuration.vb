' Settings panel that shows three numeric limits from Options (funds, appeals, campaigns) in text
' boxes when loaded and writes them back on Save. Save checks all three values before writing any
' of them, so one rejected value leaves every option unchanged.
Imports System.Security

<CLSCompliant(False)>
Public Class ctl_Configuration
    Inherits ctlPluginOptionBase

    Protected Overrides Sub OnLoad(e As EventArgs)
        lblTop.Text = "Settings"
        textFund.Focus()
        textFund.Text = Options.NumberOfFunds
        txtAppealLimit.Text = Options.NumberOfAppeals
        txtCampaignLimit.Text = Options.NumberOfCampaigns
    End Sub

    Public Overrides Sub Save()
        Dim tempNumber As Integer

        ' Only 0 or 501 through 10000 pass. For example, 300 fails because it is above 0 and below
        ' 501, and non-numeric text fails TryParse.
        If Not (Int32.TryParse(textFund.Text, tempNumber)) OrElse tempNumber < 0 OrElse tempNumber > 10000 OrElse (tempNumber > 0 And tempNumber < 501) Then
            MessageBox.Show("To set fund limits, please enter a number from 501 to 10,000.")
            Exit Sub
        End If
        If Not (Int32.TryParse(txtAppealLimit.Text, tempNumber)) OrElse tempNumber < 0 OrElse tempNumber > 10000 OrElse (tempNumber > 0 And tempNumber < 501) Then
            MessageBox.Show("To set appeal limits, please enter a number from 501 to 10,000.")
            Exit Sub
        End If
        If Not (Int32.TryParse(txtCampaignLimit.Text, tempNumber)) OrElse tempNumber < 0 OrElse tempNumber > 10000 OrElse (tempNumber > 0 And tempNumber < 501) Then
            MessageBox.Show("To set campaign limits, please enter a number from 501 to 10,000.")
            Exit Sub
        End If

        ' This is reached only after all three checks pass. The values are stored as the text that
        ' was typed.
        Options.NumberOfFunds = Me.textFund.Text
        Options.NumberOfAppeals = Me.txtAppealLimit.Text
        Options.NumberOfCampaigns = Me.txtCampaignLimit.Text

    End Sub
    Public Overrides Sub Closedown()

    End Sub

    Public Overrides Function IsInvalid() As Boolean

        Return False


    End Function

    Private Function ValidateCode() As Boolean

        Return True

    End Function



End Class
