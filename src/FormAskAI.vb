' Lets the user ask a Gemini model about a script for the SSH tool and shows the answer with code
' blocks highlighted. On load, LoadAvailableModelsAsync fills the model list from the API and
' preselects a model. submitQuestionButton_Click builds a prompt from the fixed syntax notes, the
' script passed to the constructor and the user's question, posts it, and hands the returned text
' to FormatAndDisplayAiResponse. That method styles fenced blocks and records the first one in
' firstDetectedScriptBlock, which copyScriptButton_Click puts on the clipboard. Entries in the
' model list that start with "(" are status placeholders; the code checks for that prefix to tell
' them apart from real model names.
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json ' Use modern JSON handling
Imports System.Text.Json.Nodes

Public Class FormAskAI

    ''' <summary>
    ''' Script text embedded in every prompt; set once in the constructor and never changed
    ''' afterwards.
    ''' </summary>
    Private selectedScriptContent As String
    ''' <summary>
    ''' The first fenced block of the latest answer, or empty when there is none; the copy button is
    ''' enabled only while this holds text.
    ''' </summary>
    Private firstDetectedScriptBlock As String = String.Empty ' To store the first script block

    Public Sub New(currentScriptText As String)
        ' This call is required by the designer.
        InitializeComponent() ' This calls the designer code

        ' Store script content, handle potential empty placeholder
        If String.IsNullOrWhiteSpace(currentScriptText) Then
            ' A blank or whitespace-only script is replaced by this sentence, so the prompt's
            ' SCRIPT START/END section is never empty.
            Me.selectedScriptContent = "No script is currently selected."
        Else
            Me.selectedScriptContent = currentScriptText
        End If

        ' Set instruction text
        Me.instructionLabel.Text = "Ask a question about how to modify or create a script for the Mass Updater SSH tool. The AI knows about the tool's scripting features (comments, IF_LAST_OUTPUT_CONTAINS/EQUALS, END_IF, and VARIABLES)." & vbCrLf &
                                   "If you had a script selected, its content will be included in the context." & vbCrLf &
                                   "Ensure your Gemini API key is set via the 'Set API Key' button on the main form."
    End Sub

    ''' <summary>
    ''' Rebuilds the response box line by line, so it first clears the box, the stored block and the
    ''' copy button so nothing from an earlier answer survives.
    ''' </summary>
    Private Sub FormatAndDisplayAiResponse(rawResponse As String)
        aiResponseRichTextBox.Clear()
        firstDetectedScriptBlock = String.Empty
        copyScriptButton.Enabled = False

        ' Normalize line endings to VbCrLf for consistent processing and display
        Dim lines As String() = rawResponse _
            .Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf) _
            .Split(New String() {vbCrLf}, StringSplitOptions.None)

        ' Toggled at each fence line, so fences are paired in order: the first opens a block, the
        ' second closes it, and so on.
        Dim inScriptBlock As Boolean = False
        ' Collects the current block's lines for capture; it is cleared after each closing fence,
        ' so only one block is held at a time.
        Dim currentScriptBlock As New StringBuilder()

        ' Use the control's font and backcolor for normal text
        Dim scriptFont As Font = New Font("Consolas", aiResponseRichTextBox.Font.Size, FontStyle.Regular)
        Dim normalFont As Font = aiResponseRichTextBox.Font
        Dim scriptBlockBackColor As Color = Color.FromArgb(240, 240, 240)

        For Each line As String In lines
            ' A line that starts with three backticks, ignoring surrounding spaces, opens or closes
            ' a block, so an opening fence may carry a language tag such as ```bash.
            If line.Trim().StartsWith("```") Then
                inScriptBlock = Not inScriptBlock
                ' Only a closing fence with collected text counts. An empty block between two
                ' fences is ignored, and so is every block after the first, because
                ' firstDetectedScriptBlock is already set.
                If Not inScriptBlock AndAlso currentScriptBlock.Length > 0 Then
                    If String.IsNullOrEmpty(firstDetectedScriptBlock) Then
                        Dim blockContent As String = currentScriptBlock.ToString()
                        ' Drops the line break AppendLine left after the last line when it is
                        ' CrLf, so the copied script does not end in a blank line.
                        If blockContent.EndsWith(vbCrLf) Then blockContent = blockContent.Substring(0, blockContent.Length - vbCrLf.Length)
                        firstDetectedScriptBlock = blockContent ' Store content without trailing CrLf if any
                        copyScriptButton.Enabled = True
                    End If
                    currentScriptBlock.Clear()
                End If
                ' Selection formatting is set before AppendText so the appended text takes it; the
                ' fence line itself is shown plain.
                aiResponseRichTextBox.SelectionFont = normalFont ' Use the normal font for the backtick line itself
                aiResponseRichTextBox.SelectionBackColor = aiResponseRichTextBox.BackColor
                aiResponseRichTextBox.AppendText(line & vbCrLf)
            Else
                If inScriptBlock Then
                    aiResponseRichTextBox.SelectionFont = scriptFont
                    aiResponseRichTextBox.SelectionBackColor = scriptBlockBackColor
                    ' Fence lines are never collected, so the stored block holds only the lines
                    ' between the fences.
                    currentScriptBlock.AppendLine(line)
                Else
                    aiResponseRichTextBox.SelectionFont = normalFont ' Use the normal font for normal text
                    aiResponseRichTextBox.SelectionBackColor = aiResponseRichTextBox.BackColor
                End If
                aiResponseRichTextBox.AppendText(line & vbCrLf)
            End If
        Next

        ' An answer that opens a fence but never closes it still yields its collected lines as the
        ' script block, provided no earlier block was captured.
        If inScriptBlock AndAlso currentScriptBlock.Length > 0 AndAlso String.IsNullOrEmpty(firstDetectedScriptBlock) Then
            Dim blockContent As String = currentScriptBlock.ToString()
            If blockContent.EndsWith(vbCrLf) Then blockContent = blockContent.Substring(0, blockContent.Length - vbCrLf.Length)
            firstDetectedScriptBlock = blockContent ' Store content without trailing CrLf if any
            copyScriptButton.Enabled = True
        End If

        ' Neither font is disposed here: normalFont belongs to the control, and the box keeps
        ' scriptFont for the block's lines and draws with it whenever it paints.
    End Sub

    ''' <summary>
    ''' Copies only the captured first block, never the whole answer; the empty check covers a click
    ''' made before any answer has been formatted.
    ''' </summary>
    Private Sub copyScriptButton_Click(sender As Object, e As EventArgs) Handles copyScriptButton.Click
        If Not String.IsNullOrEmpty(firstDetectedScriptBlock) Then
            Clipboard.SetText(firstDetectedScriptBlock)
            MessageBox.Show("Script block copied to clipboard!", "Copied", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("No script block found in the AI response to copy.", "No Script", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ' Helper method to log messages to the main form's log
    Private Sub LogMessageToMainForm(message As String)
        ' Always writes to the console; forwarding to the main form depends on the owner.
        System.Console.WriteLine($"[FormAskAI] {message}")
        ' The TypeOf test makes the cast below succeed, and a form shown without an owner logs
        ' only to the console.
        If Me.Owner IsNot Nothing AndAlso TypeOf Me.Owner Is Form1 Then
            Try
                ' Any failure in the main form's logger is caught and written to the console, so
                ' logging never breaks this form.
                CType(Me.Owner, Form1).LogMessage($"[AI FORM] {message}", False, False)
            Catch ex As Exception
                System.Console.WriteLine($"[FormAskAI] Error logging to main form: {ex.Message}")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Exceptions from an Async Sub cannot reach the caller, so every exception from loading the
    ''' models is handled here: it is shown, logged, and the form is closed.
    ''' </summary>
    Private Async Sub FormAskAI_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Await LoadAvailableModelsAsync()
        Catch ex As Exception ' Catch any exception from LoadAvailableModelsAsync
            Dim errorMessage As String = $"Critical error during AI Form Load: {ex.Message}{vbCrLf}{vbCrLf}Stack Trace:{vbCrLf}{ex.StackTrace}"
            MessageBox.Show(errorMessage, "Ask AI - Form Load Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogMessageToMainForm(errorMessage) ' Log the detailed error
            ' Attempt to close the form gracefully if it's causing significant issues
            If Not Me.IsDisposed AndAlso Me.Visible Then
                Try
                    Me.Close()
                Catch
                    ' If closing also fails, form might be in a very bad state.
                End Try
            End If
        End Try
    End Sub

    Private Async Function LoadAvailableModelsAsync() As Task
        ' Without a key no request is made; the list shows a placeholder, and both controls stay
        ' disabled because of the early Return.
        Dim apiKey As String = My.Settings.UserGeminiApiKey
        If String.IsNullOrWhiteSpace(apiKey) Then
            Me.modelComboBox.Items.Add("(API Key not set)")
            Me.modelComboBox.Enabled = False
            Me.submitQuestionButton.Enabled = False
            Return
        End If

        Me.modelComboBox.Items.Clear()
        Me.modelComboBox.Items.Add("Loading models...")
        ' Both controls stay disabled while the request runs, so a question cannot be sent before
        ' a model is chosen.
        Me.modelComboBox.Enabled = False
        Me.submitQuestionButton.Enabled = False

        Try
            Using client As New HttpClient()
                ' The base URL from settings is joined directly to "models", so it must already
                ' end with a path separator.
                Dim requestUrl As String = $"{My.Settings.GeminiApiBaseUrl}models?key={apiKey}"
                Dim response As HttpResponseMessage = Await client.GetAsync(requestUrl)
                ' Removes the "Loading models..." entry once any response arrives, before the
                ' result or an error placeholder is added.
                Me.modelComboBox.Items.Clear()

                If response.IsSuccessStatusCode Then
                    Dim responseBody As String = Await response.Content.ReadAsStringAsync()
                    Dim jsonRoot As JsonNode = JsonNode.Parse(responseBody)
                    Dim modelsNode As JsonNode = jsonRoot?("models")
                    Dim foundCompatibleModel As Boolean = False

                    ' A body without a "models" array is reported as a parse failure rather than
                    ' as an empty list.
                    If modelsNode IsNot Nothing AndAlso TypeOf modelsNode Is JsonArray Then
                        For Each modelEntry As JsonNode In modelsNode.AsArray()
                            Dim modelNameNode As JsonNode = modelEntry?("name")
                            Dim modelName As String = modelNameNode?.GetValue(Of String)()
                            Dim supportedGenerationMethodsNode As JsonNode = modelEntry?("supportedGenerationMethods")

                            If Not String.IsNullOrEmpty(modelName) AndAlso supportedGenerationMethodsNode IsNot Nothing AndAlso TypeOf supportedGenerationMethodsNode Is JsonArray Then
                                For Each methodNode As JsonNode In supportedGenerationMethodsNode.AsArray()
                                    ' Only models that list generateContent among their methods
                                    ' are offered; the first match ends the scan of that model's
                                    ' methods.
                                    If methodNode IsNot Nothing AndAlso methodNode.GetValue(Of String)().Equals("generateContent", StringComparison.OrdinalIgnoreCase) Then
                                        ' Names without the "models/" prefix are skipped; the
                                        ' request later adds that prefix back to whatever is
                                        ' chosen.
                                        If Not modelName.StartsWith("models/") Then
                                            Exit For
                                        End If
                                        Dim userFriendlyModelName As String = modelName.Replace("models/", "")
                                        ' AndAlso binds tighter than OrElse, so a name is skipped
                                        ' when it contains one of the listed family words and is
                                        ' not one of the three preferred names, or when it is
                                        ' already in the list. For example, a name containing
                                        ' "embedding" is dropped, while a name equal to one of the
                                        ' three preferred names is kept.
                                        If Not userFriendlyModelName.Equals("gemini-1.5-flash-latest", StringComparison.OrdinalIgnoreCase) AndAlso
                                           Not userFriendlyModelName.Equals("gemini-1.0-pro", StringComparison.OrdinalIgnoreCase) AndAlso
                                           Not userFriendlyModelName.Equals("gemini-pro", StringComparison.OrdinalIgnoreCase) AndAlso
                                           (userFriendlyModelName.Contains("embedding") OrElse userFriendlyModelName.Contains("aqa") OrElse userFriendlyModelName.Contains("vision") OrElse userFriendlyModelName.Contains("text-bison") OrElse userFriendlyModelName.Contains("chat-bison") OrElse userFriendlyModelName.Contains("textembedding-gecko")) OrElse
                                           Me.modelComboBox.Items.Contains(userFriendlyModelName) Then
                                            Exit For
                                        End If
                                        Me.modelComboBox.Items.Add(userFriendlyModelName)
                                        foundCompatibleModel = True
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        ' If no model survives the filters, a placeholder is shown, which leaves
                        ' the list disabled below.
                        If Not foundCompatibleModel Then Me.modelComboBox.Items.Add("(No compatible models found)")
                    Else
                        Me.modelComboBox.Items.Add("(Failed to parse models list)")
                    End If
                Else
                    ' The error body is read both for the log and for the message shown in the
                    ' response box.
                    Dim errorContent As String = Await response.Content.ReadAsStringAsync()
                    Me.modelComboBox.Items.Add("(Error loading models)")
                    LogMessageToMainForm($"Error loading AI Models: {response.StatusCode} - {errorContent}")
                    If Me.aiResponseRichTextBox IsNot Nothing Then
                        Me.aiResponseRichTextBox.Text = $"Failed to load AI models. Please check your API key and network connection.{vbCrLf}Details: {response.StatusCode}{vbCrLf}{errorContent}"
                    End If
                End If
            End Using
        Catch ex As Exception ' Try-catch for the HTTP call
            If Me.modelComboBox IsNot Nothing Then
                Me.modelComboBox.Items.Clear()
                Me.modelComboBox.Items.Add("(Exception loading models)")
            End If
            LogMessageToMainForm($"Exception loading AI Models: {ex.Message}{vbCrLf}{ex.StackTrace}")
            If Me.aiResponseRichTextBox IsNot Nothing Then
                Me.aiResponseRichTextBox.Text = $"An exception occurred while loading AI models: {ex.Message}" & vbCrLf & "Please ensure your API key is correct and you have an internet connection."
            Else
                MessageBox.Show($"Critical error in AI Form (aiResponseRichTextBox is null).{vbCrLf}Load Exception: {ex.Message}", "AI Form Error", MessageBoxButtons.OK, MessageBoxIcon.Error) ' Display this if UI is broken
            End If
            ' After showing and logging the failure, the exception is raised again so
            ' FormAskAI_Load shows its error box and closes the form.
            Throw ' Re-throw to be caught by FormAskAI_Load's handler
        End Try

        ' Placeholders start with "(", so the list and the submit button are enabled only when the
        ' first entry is a real model name.
        Me.modelComboBox.Enabled = (Me.modelComboBox.Items.Count > 0 AndAlso Not Me.modelComboBox.Items(0).ToString().StartsWith("("))
        Me.submitQuestionButton.Enabled = Me.modelComboBox.Enabled
        Dim previouslySelectedModel As String = My.Settings.UserSelectedGeminiModel
        ' Selection order: the model saved from the last question, then the three preferred names
        ' in turn, then the first real entry. A placeholder is never selected.
        If Not String.IsNullOrEmpty(previouslySelectedModel) AndAlso Me.modelComboBox.Items.Contains(previouslySelectedModel) Then
            Me.modelComboBox.SelectedItem = previouslySelectedModel
        ElseIf Me.modelComboBox.Items.Contains("gemini-1.5-flash-latest") Then
            Me.modelComboBox.SelectedItem = "gemini-1.5-flash-latest"
        ElseIf Me.modelComboBox.Items.Contains("gemini-1.0-pro") Then
            Me.modelComboBox.SelectedItem = "gemini-1.0-pro"
        ElseIf Me.modelComboBox.Items.Contains("gemini-pro") Then
            Me.modelComboBox.SelectedItem = "gemini-pro"
        ElseIf Me.modelComboBox.Items.Count > 0 AndAlso Not Me.modelComboBox.Items(0).ToString().StartsWith("(") Then
            Me.modelComboBox.SelectedIndex = 0
        End If
    End Function

    Private Async Sub submitQuestionButton_Click(sender As Object, e As EventArgs) Handles submitQuestionButton.Click
        If String.IsNullOrWhiteSpace(userQuestionTextBox.Text) Then
            MessageBox.Show("Please enter your question.", "Input Required", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim apiKey As String = My.Settings.UserGeminiApiKey
        If String.IsNullOrWhiteSpace(apiKey) Then
            MessageBox.Show("Gemini API Key is not set. Please use the 'Set API Key' button on the main window to configure it.", "API Key Missing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' The "(" test also rejects a selected placeholder entry, so only real model names reach
        ' the request URL.
        If Me.modelComboBox.SelectedItem Is Nothing OrElse Me.modelComboBox.SelectedItem.ToString().StartsWith("(") Then
            MessageBox.Show("Please select a valid AI model from the dropdown. If no models are listed, check your API key and network.", "Model Not Selected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim selectedModel As String = Me.modelComboBox.SelectedItem.ToString()
        Dim apiModelName As String = "models/" & selectedModel
        ' Saving the choice before sending means the next load preselects it even if this request
        ' fails.
        My.Settings.UserSelectedGeminiModel = selectedModel
        My.Settings.Save()

        ' The submit button is disabled during the call to stop overlapping requests; it is
        ' enabled again at the end of the method on every path.
        Me.submitQuestionButton.Enabled = False
        Me.copyScriptButton.Enabled = False
        ' Clearing the stored block here keeps the copy button from copying a block from the
        ' previous answer while the new one is pending.
        Me.firstDetectedScriptBlock = String.Empty
        Me.aiResponseRichTextBox.Text = "Thinking..."
        Me.Cursor = Cursors.WaitCursor

        Dim userQuestion As String = userQuestionTextBox.Text
        Dim promptBuilder As New StringBuilder()
        promptBuilder.AppendLine("You are a helpful assistant for a user of a 'Mass Updater SSH Tool'.")
        promptBuilder.AppendLine("This tool executes scripts line by line on SSH devices.")
        promptBuilder.AppendLine("The script syntax includes:")
        promptBuilder.AppendLine("- Lines starting with '#' are comments and are ignored.")
        promptBuilder.AppendLine("- Variable Declaration: VARIABLE my_var=""some value"" (case-insensitive 'VARIABLE', value in quotes). These lines are NOT sent to the device.")
        promptBuilder.AppendLine("- Variable Usage: ${my_var} in commands will be replaced by its value before sending to the device.")
        promptBuilder.AppendLine("- Conditional logic based on the output of the *immediately preceding* SSH command:")
        promptBuilder.AppendLine("  - IF_LAST_OUTPUT_CONTAINS ""some text"" ... END_IF")
        promptBuilder.AppendLine("  - IF_LAST_OUTPUT_EQUALS ""exact text"" ... END_IF")
        promptBuilder.AppendLine("  (The text within quotes is case-sensitive by default for 'CONTAINS' and 'EQUALS').")
        promptBuilder.AppendLine("- END_IF closes a conditional block.")
        promptBuilder.AppendLine("- No nested IF statements are supported.")
        promptBuilder.AppendLine()
        ' The formatter takes the ``` fences asked for here as a script block, also when the
        ' answer adds a language tag to the opening one.
        promptBuilder.AppendLine("When providing script examples, please enclose them in triple backticks (```) like this:")
        promptBuilder.AppendLine("```")
        promptBuilder.AppendLine("# example command 1")
        promptBuilder.AppendLine("VARIABLE my_server=""server1.example.com""")
        promptBuilder.AppendLine("ping ${my_server}")
        promptBuilder.AppendLine("```")
        promptBuilder.AppendLine()
        promptBuilder.AppendLine("The user has the following script currently selected (or no script):")
        promptBuilder.AppendLine("--- SCRIPT START ---")
        promptBuilder.AppendLine(Me.selectedScriptContent)
        promptBuilder.AppendLine("--- SCRIPT END ---")
        promptBuilder.AppendLine()
        ' The question is embedded as typed, inside single quotes, after a fixed lead-in phrase.
        promptBuilder.AppendLine($"The user's question is: How can I make the script do the following: '{userQuestion}'")
        promptBuilder.AppendLine("Please provide a concise answer, focusing on how to achieve the user's goal using the described scripting capabilities. If relevant, provide example script lines formatted with triple backticks.")

        Try
            Using client As New HttpClient()
                Dim requestUrl As String = $"{My.Settings.GeminiApiBaseUrl}{apiModelName}:generateContent?key={apiKey}"
                ' Serialized with its property names unchanged, so the body is
                ' {"contents":[{"parts":[{"text":"..."}]}]} with the whole prompt as one text
                ' part.
                Dim requestPayload = New With {
                    .contents = New Object() {
                        New With {
                            .parts = New Object() {
                                New With {.text = promptBuilder.ToString()}
                            }
                        }
                    }
                }
                Dim jsonPayload As String = JsonSerializer.Serialize(requestPayload)
                Dim requestContent As New StringContent(jsonPayload, Encoding.UTF8, "application/json")
                Dim response As HttpResponseMessage = Await client.PostAsync(requestUrl, requestContent)

                If response.IsSuccessStatusCode Then
                    Dim responseBody As String = Await response.Content.ReadAsStringAsync()
                    Dim jsonRoot As JsonNode = JsonNode.Parse(responseBody)
                    ' Only the first part of the first candidate is read. A missing named node
                    ' yields Nothing through the null-conditional chain, which leads to the
                    ' fallback message with the raw body.
                    Dim generatedText As String = jsonRoot?("candidates")?(0)?("content")?("parts")?(0)?("text")?.GetValue(Of String)()

                    If Not String.IsNullOrEmpty(generatedText) Then
                        FormatAndDisplayAiResponse(generatedText)
                    Else
                        Me.aiResponseRichTextBox.Text = "Received an empty or unparseable response from the AI." & vbCrLf & responseBody
                    End If
                Else
                    Dim errorContent As String = Await response.Content.ReadAsStringAsync()
                    ' Status 429 gets a message about quota, waiting or switching model; every
                    ' other status shows its code, reason phrase and body.
                    If CInt(response.StatusCode) = 429 Then
                        Me.aiResponseRichTextBox.Text = $"Error: {response.StatusCode} - Too Many Requests." & vbCrLf &
                                                        "You may have exceeded your API usage quota for the selected model or your project." & vbCrLf &
                                                        "Please check your Google AI/Cloud console for quota details and billing." & vbCrLf &
                                                        "You might need to wait or try a different model." & vbCrLf & vbCrLf &
                                                        $"Details: {errorContent}"
                    Else
                        Me.aiResponseRichTextBox.Text = $"Error: {response.StatusCode}{vbCrLf}{response.ReasonPhrase}{vbCrLf}{errorContent}"
                    End If
                End If
            End Using
        Catch ex As Exception
            ' Network, serialization and parse errors all end here, so the lines after the Try
            ' always run and restore the button and cursor.
            Me.aiResponseRichTextBox.Text = $"An error occurred: {ex.Message}"
        End Try
        Me.submitQuestionButton.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

End Class
