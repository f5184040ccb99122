Public Class FormApiKeySetup
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Load existing key if available
        LoadApiKey()
    End Sub

    Private Sub LoadApiKey()
        If My.Settings.UserGeminiApiKey IsNot Nothing Then
            apiKeyTextBox.Text = My.Settings.UserGeminiApiKey
        End If
    End Sub

    Private Sub saveApiKeyButton_Click(sender As Object, e As EventArgs) Handles saveApiKeyButton.Click
        ' Whatever the box holds, including an empty string, replaces the stored key.
        My.Settings.UserGeminiApiKey = apiKeyTextBox.Text
        ' Without Save the new key lasts only until the application exits.
        My.Settings.Save()
        MessageBox.Show("API Key saved successfully.", "API Key Saved", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Escape also lands here, since this button is the form's CancelButton.
    ''' </summary>
    Private Sub cancelApiKeyButton_Click(sender As Object, e As EventArgs) Handles cancelApiKeyButton.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    'When the Google Gemini API key link is clicked, specifically the Link clicked method of the getApiKeyLinkLabel_LinkClicked sub, 
    'this section traps LinkClicked events and catch block adds some error handling to help catch errors that might occur during the process.
    Private Sub getApiKeyLinkLabel_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles getApiKeyLinkLabel.LinkClicked

        'Makes it so that once the link is pressed the text turns into a visited link that has a different pre-designated linkVisited color. 
        Try
            'Assigns the blue text link to the WebSite 
            Dim webSite As New ProcessStartInfo("https://ai.google.dev/gemini-api/docs/api-key") With {.UseShellExecute = True}
            ' Set before the launch, so the link shows as visited even when opening fails.
            getApiKeyLinkLabel.LinkVisited = True
            ' UseShellExecute must be True on .NET 8 to open a URL in the default browser;
            ' otherwise the start fails.
            Form1.StartWithShell(webSite)
        Catch ex As Exception
            'In case of error during the process display this error message with some text based on the exception by appending it to an error message
            Dim linkError As String = "Unable to open link that was clicked." + vbCrLf + ex.Message
            MessageBox.Show(linkError, "Link Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            'End of Trying and catching the error 
        End Try

    End Sub

    '-- Form Load ---
    Private Sub FormApiKeySetup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

End Class
