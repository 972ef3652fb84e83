' Lets the user configure the Luminate Online connection and how many transactions to show, all
' kept in the shared Options object. OnLoad lays out the fields and fills them from Options, and
' Save writes the trimmed values back. IsInvalid checks the URL scheme, the API key and the max
' count, showing a message box and returning True at the first problem. The test link first
' requires all four connection fields, then runs IsInvalid, and only then sends a sample
' email-validity request inside a progress dialog.
Imports Eltelix.WebServices.Adapter.RE.LO
Imports Eltelix.OpenAPI.Proxy.V1_0.Constituent
Imports Eltelix.OpenAPI.Proxy.V1_0.DTO

Partial Public Class ctl_Url
    Inherits ctlPluginOptionBase

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        lblTop.Text = "Establish a connection to enable The Raiser’s Edge to send constituent merge information to Luminate Online."
    End Sub

    ''' <summary>
    ''' Only the first missing field is reported, and the handler stops there.
    ''' </summary>
    Private Sub lnkTestConnection_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkTestConnection.LinkClicked

        If String.IsNullOrWhiteSpace(txtUrl.Text) Then
            MsgBox("URL is required.", MsgBoxStyle.Information, ParentForm.Text)
            Return
        End If

        If String.IsNullOrWhiteSpace(txtApiKey.Text) Then
            MsgBox("API Key is required.", MsgBoxStyle.Information, ParentForm.Text)
            Return
        End If

        If String.IsNullOrWhiteSpace(txtUsername.Text) Then
            MsgBox("Username is required.", MsgBoxStyle.Information, ParentForm.Text)
            Return
        End If

        If String.IsNullOrWhiteSpace(txtPassword.Text) Then
            MsgBox("Password is required.", MsgBoxStyle.Information, ParentForm.Text)
            Return
        End If

        ' IsInvalid shows its own message, so nothing more is shown here on failure. It also
        ' checks the max box, so a bad max value blocks the test too.
        If Not IsInvalid() Then

            Dim t As OpenApiProgress = New OpenApiProgress(Sub(onStatusChange, onStatusComplete)

                                                               onStatusChange("Testing connection...")

                                                               ' Success means a non-null response with valid set.
                                                               ' A site that replies but flags the sample address
                                                               ' as invalid is shown as a failure.
                                                               Dim resp As isEmailValidResult = IsEmailValid.GetResponse(txtUrl.Text.Trim(), txtApiKey.Text().Trim(), txtUsername.Text().Trim(), txtPassword.Text().Trim(), "test@example.com")

                                                               If resp IsNot Nothing AndAlso resp.valid Then
                                                                   onStatusComplete("Luminate Online responded successfully.", True)
                                                               Else
                                                                   onStatusComplete("A connection with Luminate Online cannot be reached. Verify that your site is up and running as expected.", False)
                                                               End If

                                                           End Sub)

            ' The Using block disposes the dialog once the modal ShowDialog call returns.
            Using p As ProgressForm = New ProgressForm(t)
                p.Title = ParentForm.Text
                p.ShowDialog()
            End Using

        End If

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        'Determine the longest label width (Password)
        Dim lblWidth As Integer = lblPassword.Location.X + lblPassword.Width + 6

        'If required, adjust the other controls to accommodate
        If (lblWidth > txtPassword.Location.X) Then
            ' Each text box moves right by this offset and shrinks by the same amount, so its
            ' right edge stays put. Example: the label ends at 110, so lblWidth is 116; a box at X
            ' 100 gets offset 16, moves to 116 and loses 16 pixels of width.
            Dim offset As Integer = lblWidth - txtPassword.Location.X
            txtUrl.Width -= offset
            txtApiKey.Width -= offset
            txtUsername.Width -= offset
            txtPassword.Width -= offset

            txtUrl.Location = New Point(lblWidth, txtUrl.Location.Y)
            txtApiKey.Location = New Point(lblWidth, txtApiKey.Location.Y)
            txtUsername.Location = New Point(lblWidth, txtUsername.Location.Y)
            txtPassword.Location = New Point(lblWidth, txtPassword.Location.Y)
        End If

        ' The max box always sits 6 pixels after its label, whatever happened above.
        txtMax.Location = New Point(lblMax.Location.X + lblMax.Width + 6, txtMax.Location.Y)
        txtUrl.Text = Options.ConvioAPIURL
        txtApiKey.Text = Options.ConvioAPIKey
        txtUsername.Text = Options.ConvioAPIUsername
        txtPassword.Text = Options.ConvioAPIPassword
        txtMax.Text = Options.NumberOfTxnsToShow.ToString()

    End Sub

    Public Overrides Sub Save()
        Options.ConvioAPIURL = txtUrl.Text.Trim()
        Options.ConvioAPIKey = txtApiKey.Text.Trim()
        Options.ConvioAPIUsername = txtUsername.Text.Trim()
        Options.ConvioAPIPassword = txtPassword.Text.Trim()

        ' TryParse writes straight into the option; on failure it is set to 0 and no cap is
        ' applied.
        If Not Int32.TryParse(txtMax.Text, Options.NumberOfTxnsToShow) Then
            Options.NumberOfTxnsToShow = 0
            Return
        End If

        ' The parse above succeeded, so this conversion cannot throw. Example: "25000" is stored
        ' and shown as 10000, with a message.
        If Convert.ToInt32(txtMax.Text) > 10000 Then
            Options.NumberOfTxnsToShow = 10000
            txtMax.Text = "10000"
            MsgBox("Max value can't be larger than 10,000", MsgBoxStyle.Information, ParentForm.Text)
        End If
    End Sub

    ''' <summary>
    ''' True means invalid, and a message has already been shown. A blank URL skips the URL and API
    ''' key checks entirely.
    ''' </summary>
    Public Overrides Function IsInvalid() As Boolean
        Try

            If Not (String.IsNullOrWhiteSpace(txtUrl.Text.Trim())) Then
                ' A malformed or relative URL throws UriFormatException here, which is caught
                ' below.
                Dim parsedUri As Uri = New Uri(txtUrl.Text.Trim())
                If ((parsedUri.Scheme <> Uri.UriSchemeHttp) AndAlso (parsedUri.Scheme <> Uri.UriSchemeHttps)) Then Throw New ApplicationException("URL must start with http:// or https://")
                If String.IsNullOrWhiteSpace(txtApiKey.Text.Trim()) Then Throw New ApplicationException("API Key is required.")
            End If

            Dim max As Int32 = -1
            ' A failed parse sets max to 0, so text like "abc" is rejected just like "0".
            Int32.TryParse(txtMax.Text, max)
            If max < 1 Then Throw New ApplicationException("The maximum number of updates must be a number greater than 0.")

        Catch ex As System.UriFormatException
            MsgBox(ex.Message, MsgBoxStyle.Information, ParentForm.Text)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, ParentForm.Text)
            Return True
        End Try

        Return False

    End Function

End Class
