Imports System.Reflection

''' <summary>
''' Tests the key dialog and the Ask AI window through the main window on the UI thread.
''' DialogAnswers answers each dialog by its caption, in the order given. Its Dispose fails the test
''' if an expected dialog never opened.
''' </summary>
Public Class AiTests

    Private Const Script As String = "show version" & vbLf & "show ip interface brief"

    <Fact>
    Public Sub ApiKeyIsSavedOrKeptAndTheLinkGoesToTheOpener()
        Using app As New TestApp()
            Ui.Run(Sub()
                       Dim f = app.Form
                       ' The first answer types key-one into the dialog's first TextBox and clicks
                       ' Save. The second answer dismisses the confirmation that follows.
                       Using New DialogAnswers("Set Gemini API Key|Save|key-one", "API Key Saved|OK")
                           f.setApiKeyButton.PerformClick()
                       End Using
                       Assert.Equal("key-one", TestApp.Settings.UserGeminiApiKey)
                       ' The dialog gets key-two typed in, but Cancel is clicked, so the check
                       ' below expects the stored key to still be key-one.
                       Using New DialogAnswers("Set Gemini API Key|Cancel|key-two")
                           f.setApiKeyButton.PerformClick()
                       End Using
                       Assert.Equal("key-one", TestApp.Settings.UserGeminiApiKey)

                       Using answers As New DialogAnswers()
                           ' This dialog gets an action instead of a caption string, because a
                           ' link must be clicked before Cancel.
                           answers.Add("Set Gemini API Key", Sub(dialog)
                                                                  Dim link = CType(dialog, FormApiKeySetup).getApiKeyLinkLabel
                                                                  ' OnLinkClicked is not public, so it is invoked by
                                                                  ' reflection with the label's first link. This
                                                                  ' raises LinkClicked as a real click would.
                                                                  GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
                                                                  DialogAnswers.Click(dialog, "Cancel")
                                                              End Sub)
                           f.setApiKeyButton.PerformClick()
                       End Using
                       ' ExpectShellCall polls the shell log for up to 10 seconds until the opener
                       ' command line with the key page appears.
                       app.ExpectShellCall("xdg-open https://ai.google.dev/gemini-api/docs/api-key")
                   End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' Opens Ask AI from the main window, as a user does, with the script selected and a key set.
    ''' </summary>
    Private Shared Function OpenAskAi(app As TestApp, key As String) As FormAskAI
        ' A key is saved first. The test then asserts that Ask AI is enabled once a key is set.
        Using New DialogAnswers($"Set Gemini API Key|Save|{key}", "API Key Saved|OK")
            app.Form.setApiKeyButton.PerformClick()
        End Using
        Assert.True(app.Form.askAiButton.Enabled)
        app.Form.askAiButton.PerformClick()
        ' Single fails unless exactly one Ask AI window is open, so an earlier one left open would
        ' break the helper.
        Dim askAi As FormAskAI = Application.OpenForms.OfType(Of FormAskAI)().Single()
        ' Models load after the window opens. The helper waits up to 60 seconds until the loading
        ' placeholder is gone, whether the list is filled or an error entry is shown.
        Ui.WaitFor(Function() Not askAi.modelComboBox.Items.Contains("Loading models..."))
        Return askAi
    End Function

    <Fact>
    Public Sub AskAiListsTheModelsAndAnswersWithTheScriptAsContext()
        Using app As New TestApp(Sub(a) a.WriteFile("scripts/show.txt", Script))
            Ui.Run(Sub()
                       ' The saved model is set before opening, so the window's reselection of it
                       ' can be checked.
                       TestApp.Settings.UserSelectedGeminiModel = "stand-in-chat-lite"
                       Dim askAi = OpenAskAi(app, TestApp.AiKey)
                       ' Only the models that generate content are listed; the saved one is selected again.
                       Assert.Equal({"stand-in-chat", "stand-in-chat-lite"}, TestApp.Texts(askAi.modelComboBox.Items))
                       Assert.Equal("stand-in-chat-lite", askAi.modelComboBox.SelectedItem)

                       ' Submitting with an empty question must raise the Input Required warning.
                       Using New DialogAnswers("Input Required|OK")
                           askAi.submitQuestionButton.PerformClick()
                       End Using

                       askAi.modelComboBox.SelectedItem = "stand-in-chat"
                       askAi.userQuestionTextBox.Text = "add a ping"
                       askAi.submitQuestionButton.PerformClick()
                       ' The submit button is enabled again once the answer has arrived.
                       Ui.WaitFor(Function() askAi.submitQuestionButton.Enabled)
                       ' The answer, its block in the script font, paints; a failed paint would end the program.
                       askAi.aiResponseRichTextBox.Refresh()
                       Assert.True(askAi.Visible)
                       Assert.Contains("You asked: How can I make the script do the following: 'add a ping'", askAi.aiResponseRichTextBox.Text)
                       Assert.Equal("stand-in-chat", TestApp.Settings.UserSelectedGeminiModel)
                       Assert.True(askAi.copyScriptButton.Enabled)
                       Using New DialogAnswers("Copied|OK")
                           askAi.copyScriptButton.PerformClick()
                       End Using
                       ' Splitting on both CRLF and LF and dropping empty entries makes the line
                       ' endings irrelevant. For example, "show version" CRLF "show ip interface
                       ' brief" CRLF yields the same two entries as Script.Split(vbLf).
                       Assert.Equal(Script.Split(vbLf), Clipboard.GetText().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub AskAiShowsTheErrorOfARefusedKeyAndAsksNothingWithoutOne()
        Using app As New TestApp(Sub(a) a.WriteFile("scripts/show.txt", Script))
            Ui.Run(Sub()
                       ' The service refuses this key. The combo then holds only the error entry,
                       ' submit stays disabled, and the log shows BadRequest.
                       Dim askAi = OpenAskAi(app, "wrong-key")
                       Assert.Equal({"(Error loading models)"}, TestApp.Texts(askAi.modelComboBox.Items))
                       Assert.False(askAi.submitQuestionButton.Enabled)
                       Assert.Contains("Failed to load AI models", askAi.aiResponseRichTextBox.Text)
                       Assert.Contains("API key not valid", askAi.aiResponseRichTextBox.Text)
                       Assert.Contains("[AI FORM] Error loading AI Models: BadRequest", app.Log)
                       askAi.Close()

                       ' Without a key nothing is asked of the service.
                       TestApp.Settings.UserGeminiApiKey = ""
                       ' This window is built directly with the script rather than through the
                       ' main window's button. Using disposes it when the check ends.
                       Using noKey As New FormAskAI(Script)
                           noKey.Show(app.Form)
                           Assert.Equal({"(API Key not set)"}, TestApp.Texts(noKey.modelComboBox.Items))
                           Assert.False(noKey.submitQuestionButton.Enabled)
                       End Using
                   End Sub)
        End Using
    End Sub

End Class
