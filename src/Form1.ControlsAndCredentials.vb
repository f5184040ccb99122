Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Text.Json

Partial Public Class Form1

    ' --- Subnet Handling Logic ---

    ' Event handler for the useSubnetCheckBox
    Private Sub UpdateUIForSubnetMode(sender As Object, e As EventArgs) Handles useSubnetCheckBox.CheckedChanged
        Dim checkBox = TryCast(sender, CheckBox)
        If checkBox IsNot Nothing Then
            Dim useSubnet = checkBox.Checked

            ' Enable/disable subnet input fields and disable/enable router list fields
            subnetTextBox.Enabled = useSubnet
            routerListComboBox.Enabled = Not useSubnet
            createListButton.Enabled = Not useSubnet
            ' Enable Edit/Delete only if not in subnet mode AND a valid list is selected
            Dim isListSelected = (routerListComboBox.SelectedItem IsNot Nothing AndAlso Not routerListComboBox.SelectedItem.ToString().StartsWith("("))
            ' In subnet mode, Edit and Delete stay disabled whatever list is selected.
            editListButton.Enabled = If(useSubnet, False, isListSelected)
            deleteListButton.Enabled = If(useSubnet, False, isListSelected)
            refreshListsButton.Enabled = Not useSubnet ' Refresh only relevant for router lists

            ' Log the change
            LogMessage(If(useSubnet, "Switched to Subnet input mode.", "Switched to Router List (CSV) input mode."))

            ' Update the overall run button state to reflect the change
            UpdateRunButtonState()
        End If
    End Sub


    ' --- Build List Logic ---

    ' Event handler for the buildListCheckBox
    Private Sub UpdateUIForBuildListMode(sender As Object, e As EventArgs) Handles buildListCheckBox.CheckedChanged
        Dim checkBox = TryCast(sender, CheckBox)
        If checkBox IsNot Nothing Then
            Dim isBuildListMode = checkBox.Checked

            ' Enable/disable name fields based on the checkbox state
            nameIdentifierTextBox.Enabled = isBuildListMode
            newListNameTextBox.Enabled = isBuildListMode

            ' Log the change
            LogMessage(If(isBuildListMode, "Build List mode enabled.", "Build List mode disabled."))

            ' Update related button states
            UpdateRunButtonState()
        End If
    End Sub

    ' --- Ping Logic ---

    ' Event handler for the pingBeforeSshCheckBox
    Private Sub UpdatePingControlsState(sender As Object, e As EventArgs) Handles pingBeforeSshCheckBox.CheckedChanged
        Dim checkBox = TryCast(sender, CheckBox)
        If checkBox IsNot Nothing Then
            ' Enable/disable the ping attempts NumericUpDown and its label
            pingAttemptsNumericUpDown.Enabled = checkBox.Checked
            LabelPingAttempts.Enabled = checkBox.Checked
            ' Log the change
            If checkBox.Checked Then
                ' The logged count is the value at the moment the box is checked, not any later
                ' change.
                LogMessage($"Ping before SSH enabled. Attempts: {pingAttemptsNumericUpDown.Value}")
            Else
                LogMessage("Ping before SSH disabled.")
            End If
        End If
    End Sub


    ' --- List Management Logic ---

    ' Update the enable state of the Edit and Delete buttons for the router list based on selection
    Private Sub UpdateListControlsState()
        Dim isListSelected = (routerListComboBox.SelectedItem IsNot Nothing AndAlso Not routerListComboBox.SelectedItem.ToString().StartsWith("("))
        editListButton.Enabled = If(useSubnetCheckBox.Checked, False, isListSelected)
        deleteListButton.Enabled = If(useSubnetCheckBox.Checked, False, isListSelected)
        UpdateRunButtonState() 'Check run button state
    End Sub


    ' --- Script Management Logic ---

    ' Update the enable state of the Edit and Delete buttons for global scripts based on selection
    Private Sub UpdateScriptControlsState()
        Dim isScriptSelected = (scriptListComboBox.SelectedItem IsNot Nothing AndAlso Not scriptListComboBox.SelectedItem.ToString().StartsWith("("))
        editScriptButton.Enabled = isScriptSelected
        deleteScriptButton.Enabled = isScriptSelected
        ' Testing needs at least one saved credential as well as a real script selection.
        testScriptSingleDeviceButton.Enabled = isScriptSelected AndAlso savedCredentials.Any() ' Test button requires script and credentials
        ' The API key is checked only for being non-blank here.
        askAiButton.Enabled = isScriptSelected AndAlso Not String.IsNullOrWhiteSpace(My.Settings.UserGeminiApiKey) ' Enable AI button if script is selected and API key is available
        UpdateRunButtonState()
    End Sub

    ' --- Output Subfolder Logic ---

    ' Update the enable state of the new subfolder name field and button
    Private Sub UpdateOutputSubfolderControlsState() Handles saveOutputCheckBox.CheckedChanged, newSubfolderNameTextBox.TextChanged
        Dim saveOutputEnabled = saveOutputCheckBox.Checked
        Label9.Enabled = saveOutputEnabled
        outputSubfolderComboBox.Enabled = saveOutputEnabled ' Enable combo box only if saving output
        newSubfolderNameTextBox.Enabled = saveOutputEnabled
        ' Create stays disabled until a non-blank subfolder name is typed.
        createOutputSubfolderButton.Enabled = saveOutputEnabled AndAlso Not String.IsNullOrWhiteSpace(newSubfolderNameTextBox.Text)
        UpdateRunButtonState() ' Check run button state
    End Sub

    ' --- Run Button State ---

    ' Update the run button state based on script/credential/target selection
    Private Sub UpdateRunButtonState() Handles subnetTextBox.TextChanged
        ' Placeholder entries such as "(No scripts found)" start with "(". Any item starting with
        ' "(" therefore counts as no selection, including a real file whose name starts with that
        ' character.
        Dim scriptReady = (scriptListComboBox.SelectedItem IsNot Nothing AndAlso Not scriptListComboBox.SelectedItem.ToString().StartsWith("("))
        Dim credsReady = savedCredentials.Any()

        ' Determine target readiness based on the current mode
        Dim targetReady As Boolean
        Dim currentSubnetText As String = "N/A" ' For logging
        Dim isValidSubnetResult As Boolean = False ' For logging

        ' In subnet mode the typed text is revalidated on every call, and IsValidSubnet writes a
        ' log line each time it runs.
        If useSubnetCheckBox.Checked Then
            ' Check subnetTextBox directly
            If subnetTextBox IsNot Nothing Then
                currentSubnetText = subnetTextBox.Text.Trim() ' Trim the input
                isValidSubnetResult = IsValidSubnet(currentSubnetText) ' Validate it
                targetReady = isValidSubnetResult
            Else
                ' Handle case where designer object is unexpectedly missing
                LogMessage("UpdateRunButtonState: subnetTextBox is Nothing!", True)
                targetReady = False
            End If
        Else
            ' Check if a valid list is selected
            targetReady = (routerListComboBox.SelectedItem IsNot Nothing AndAlso Not routerListComboBox.SelectedItem.ToString().StartsWith("("))
        End If

        ' Check if an operation is currently running (cts is not null and not cancelled)
        Dim isOperationRunning = False
        ' Once cancellation is requested the run counts as finished here, so the run button can
        ' enable again while the cancelled work may still be winding down.
        If cts IsNot Nothing AndAlso Not cts.IsCancellationRequested Then
            isOperationRunning = True
        End If

        ' Log calculated states before enabling button
        Dim wasEnabled As Boolean = False
        If runButton IsNot Nothing Then
            wasEnabled = runButton.Enabled
            runButton.Enabled = (scriptReady AndAlso credsReady AndAlso targetReady AndAlso Not isOperationRunning)
        Else
            LogMessage("UpdateRunButtonState: runButton is Nothing!", True)
            Return ' Cannot proceed further if button doesn't exist
        End If

        ' Only log state changes or when subnet mode is active to avoid spamming the log
        If wasEnabled <> runButton.Enabled OrElse useSubnetCheckBox.Checked Then
            LogMessage($"UpdateRunButtonState: scriptReady={scriptReady}, credsReady={credsReady}, targetReady={targetReady} (SubnetMode={useSubnetCheckBox.Checked}, SubnetText='{currentSubnetText}', IsValidSubnet={isValidSubnetResult}), opRunning={isOperationRunning} -> runButton.Enabled={runButton.Enabled}")
        End If
    End Sub

    ' --- Populate UI Elements ---

    ' Populate the Router List dropdown based on CSV files in the routerSubfolderPath
    Private Sub PopulateRouterListsDropdown()
        If routerListComboBox Is Nothing Then Return
        ' The live selection wins over the saved setting. It must be read before Items.Clear(),
        ' which discards the selection.
        Dim currentSelection = My.Settings.LastRouterListSelection ' Use specific setting
        If routerListComboBox.SelectedItem IsNot Nothing Then currentSelection = routerListComboBox.SelectedItem.ToString()
        routerListComboBox.Items.Clear()
        Try
            If Not String.IsNullOrWhiteSpace(routerSubfolderPath) AndAlso IO.Directory.Exists(routerSubfolderPath) Then
                ' Filter for CSV files, as required for router lists
                Dim routerFiles = IO.Directory.GetFiles(routerSubfolderPath, "*.csv")
                Dim fileNames = routerFiles.Select(Function(f) Path.GetFileName(f)).ToArray()
                If fileNames.Any() Then routerListComboBox.Items.AddRange(fileNames)
            Else
                LogMessage($"Router list path '{routerSubfolderPath}' invalid or not yet initialized for current profile. This is normal during initial profile switch.", isWarning:=True)
            End If
        Catch ex As Exception
            LogMessage($"Error populating router lists: {ex.Message}", isError:=True)
        End Try
        ' A placeholder keeps the box from being empty. The "(" checks stop it from counting as a
        ' chosen list.
        If routerListComboBox.Items.Count = 0 Then routerListComboBox.Items.Add("(No router lists found)")
        If Not String.IsNullOrEmpty(currentSelection) AndAlso routerListComboBox.Items.Contains(currentSelection) Then
            routerListComboBox.SelectedItem = currentSelection
        ElseIf routerListComboBox.Items.Count > 0 Then
            routerListComboBox.SelectedIndex = 0
        End If
        UpdateListControlsState()
    End Sub

    ' Populate the Script List dropdown (uses globalScriptSubfolderPath) - No profile change
    Private Sub PopulateScriptListDropdown()
        If scriptListComboBox Is Nothing Then Return
        Dim currentSelection = My.Settings.LastScriptListSelection
        If scriptListComboBox.SelectedItem IsNot Nothing Then currentSelection = scriptListComboBox.SelectedItem.ToString()
        scriptListComboBox.Items.Clear()
        Try
            ' Filter for .txt files for scripts
            If IO.Directory.Exists(globalScriptSubfolderPath) Then ' Uses globalScriptSubfolderPath
                Dim scriptFiles = IO.Directory.GetFiles(globalScriptSubfolderPath, "*.txt")
                Dim fileNames = scriptFiles.Select(Function(f) Path.GetFileName(f)).ToArray()
                If fileNames.Any() Then scriptListComboBox.Items.AddRange(fileNames)
            Else
                LogMessage($"Global script path '{globalScriptSubfolderPath}' missing. This should have been created on load.", isWarning:=True)
            End If
        Catch ex As Exception
            LogMessage($"Error populating global scripts: {ex.Message}", isError:=True)
        End Try
        If scriptListComboBox.Items.Count = 0 Then
            scriptListComboBox.Items.Add("(No scripts found)")
        End If
        If Not String.IsNullOrEmpty(currentSelection) AndAlso scriptListComboBox.Items.Contains(currentSelection) Then
            scriptListComboBox.SelectedItem = currentSelection
        ElseIf scriptListComboBox.Items.Count > 0 Then
            scriptListComboBox.SelectedIndex = 0
        End If
        UpdateScriptControlsState()
    End Sub

    ' Populate the Credentials ListBox from the memory list (savedCredentials has already been loaded for the current profile)
    Private Sub PopulateCredentialsListBox()
        If credentialsListBox Is Nothing Then Return
        Dim selectedItem = credentialsListBox.SelectedItem
        credentialsListBox.Items.Clear()
        For Each credential In savedCredentials
            credentialsListBox.Items.Add(credential)
        Next
        ' The same instances from savedCredentials are re-added, so a previous selection that
        ' still exists is found again. A removed one is not, which leaves nothing selected.
        If selectedItem IsNot Nothing AndAlso credentialsListBox.Items.Contains(selectedItem) Then
            credentialsListBox.SelectedItem = selectedItem
        End If
        addCredentialButton.Text = If(credentialsListBox.SelectedItem IsNot Nothing, "Add as New", "Add Credential")
        removeCredentialButton.Enabled = savedCredentials.Any() AndAlso credentialsListBox.SelectedItem IsNot Nothing
        UpdateScriptControlsState() ' The Test button needs a credential too; this also checks the run button
    End Sub

    ''' <summary>
    ''' Fills the output box with the root entry followed by the immediate subfolders of
    ''' deviceResponsesSubfolderPath. The root entry is added before the scan, so it is there even
    ''' when that path is missing or unreadable.
    ''' </summary>
    Private Sub PopulateOutputSubfolderComboBox()
        If outputSubfolderComboBox Is Nothing Then Return
        Dim currentSelectionText As String
        If outputSubfolderComboBox.SelectedItem IsNot Nothing Then
            currentSelectionText = outputSubfolderComboBox.SelectedItem.ToString()
        Else
            currentSelectionText = My.Settings.LastOutputSubfolder ' Get from settings
        End If
        outputSubfolderComboBox.Items.Clear()
        ' Add the ROOT_OUTPUT_FOLDER_DISPLAY_TEXT directly as the first item
        outputSubfolderComboBox.Items.Add(ROOT_OUTPUT_FOLDER_DISPLAY_TEXT)
        Try
            ' Use deviceResponsesSubfolderPath for scanning subfolders
            If Not String.IsNullOrWhiteSpace(deviceResponsesSubfolderPath) AndAlso IO.Directory.Exists(deviceResponsesSubfolderPath) Then
                Dim directories = IO.Directory.GetDirectories(deviceResponsesSubfolderPath)
                Dim dirNames = directories.Select(Function(d) Path.GetFileName(d)).ToArray()
                If dirNames.Any() Then
                    outputSubfolderComboBox.Items.AddRange(dirNames)
                End If
            Else
                ' If path is not valid, just ensure root is available and log a warning.
                LogMessage($"Device responses path '{deviceResponsesSubfolderPath}' invalid or not yet initialized for current profile. This is normal during initial profile switch.", isWarning:=True)
            End If
        Catch ex As Exception
            LogMessage($"Error populating output subfolders: {ex.Message}", isError:=True)
        End Try

        ' Attempt to reselect the current selection from settings, or default to root.
        If Not String.IsNullOrEmpty(currentSelectionText) AndAlso outputSubfolderComboBox.Items.Contains(currentSelectionText) Then
            outputSubfolderComboBox.SelectedItem = currentSelectionText
        ElseIf outputSubfolderComboBox.Items.Contains(ROOT_OUTPUT_FOLDER_DISPLAY_TEXT) Then
            outputSubfolderComboBox.SelectedItem = ROOT_OUTPUT_FOLDER_DISPLAY_TEXT ' Default to root folder if available
        ElseIf outputSubfolderComboBox.Items.Count > 0 Then
            outputSubfolderComboBox.SelectedIndex = 0 ' Fallback to first item if root not somehow present
        End If
        UpdateOutputSubfolderControlsState()
    End Sub

    ' --- Credential Management Logic ---
    ' Uses credentialsFilePath global variable (set on profile change)

    ' Load credentials from the JSON file into the in-memory list using System.Text.Json
    Private Sub LoadCredentials()
        ' Cleared first so that a missing, empty or unreadable file leaves no credentials from the
        ' previous profile in memory.
        savedCredentials.Clear()

        ' Use the 'credentialsFilePath' global variable set on profile change
        If String.IsNullOrWhiteSpace(credentialsFilePath) Then ' Check the variable
            LogMessage("Credential file path not set for the current profile. Cannot load credentials.", isError:=True)
            PopulateCredentialsListBox()
            Return
        End If

        ' Check if file exists. If not, just return empty list (already cleared).
        If Not System.IO.File.Exists(credentialsFilePath) Then ' Check the variable
            ' A missing file is not an error. The profile simply starts with no credentials.
            LogMessage($"Credential file '{credentialsFilePath}' not found for the current profile. No credentials loaded.")
            PopulateCredentialsListBox()
            Return
        End If

        Try
            ' Read the JSON content (encrypted passwords)
            Dim jsonString As String = System.IO.File.ReadAllText(credentialsFilePath) ' Use the variable

            ' Handle empty file or empty JSON array
            If String.IsNullOrWhiteSpace(jsonString) OrElse jsonString = "[]" Then
                ' An exact "[]" is caught here. Other empty arrays such as "[ ]" deserialize to an
                ' empty list and load zero entries.
                LogMessage($"Credential file '{credentialsFilePath}' is empty for the current profile.")
                PopulateCredentialsListBox()
                Return
            End If

            ' Step 1: Deserialize into data transfer objects
            Dim loadedCredentialDTOs As List(Of CredentialInfoDTO) = System.Text.Json.JsonSerializer.Deserialize(Of List(Of CredentialInfoDTO))(jsonString)

            ' Step 2: Iterate and Decrypt Passwords
            For Each dto As CredentialInfoDTO In loadedCredentialDTOs
                ' Only a CryptographicException skips a single entry. Any other failure here, such
                ' as a malformed Base64 string, leaves this loop for the outer handlers, which
                ' keeps the credentials added so far and drops the rest.
                Try
                    ' Convert Base64 string back to encrypted bytes
                    Dim encryptedBytes As Byte() = Convert.FromBase64String(dto.EncryptedPassword)

                    ' Decrypt the bytes using DPAPI
                    Dim decryptedBytes As Byte() = System.Security.Cryptography.ProtectedData.Unprotect(encryptedBytes, dpapiEntropy, dpapiScope)

                    ' Convert decrypted bytes to plain text string
                    Dim decryptedPassword As String = Encoding.UTF8.GetString(decryptedBytes)

                    ' Create the full runtime credential object and add it to the active list
                    savedCredentials.Add(New CredentialInfo With {
                        .Username = dto.Username,
                        .Password = decryptedPassword
                    })

                Catch ex As System.Security.Cryptography.CryptographicException
                    LogMessage($"Error decrypting password for user '{dto.Username}': {ex.Message}. This credential will be skipped.", isError:=True)
                    ' Continue loop to load other credentials, but this one is skipped
                End Try
            Next

            LogMessage($"Loaded {savedCredentials.Count} credential(s) from '{credentialsFilePath}'.") ' Use the variable

        Catch ex As System.Text.Json.JsonException
            LogMessage($"Error deserializing credential file '{credentialsFilePath}': {ex.Message}. The file might be corrupt.", isError:=True) ' Use the variable
            ' Deserialization failed before the loop, so savedCredentials stays empty. The next
            ' SaveCredentials call overwrites this file with that empty in-memory list.
            MessageBox.Show(Me, $"The credential file '{credentialsFilePath}' appears to be corrupt and could not be read: {ex.Message}", "Credential File Error", MessageBoxButtons.OK, MessageBoxIcon.Error) ' Use the variable
        Catch ex As Exception
            LogMessage($"An unexpected error occurred while loading credentials from '{credentialsFilePath}': {ex.Message}", isError:=True) ' Use the variable
        End Try

        ' Always populate the UI list
        PopulateCredentialsListBox()
    End Sub

    ' Save credentials from the in-memory list to the JSON file using System.Text.Json
    Private Sub SaveCredentials()
        ' Use the 'credentialsFilePath' global variable set on profile change
        If String.IsNullOrWhiteSpace(credentialsFilePath) Then ' Check the variable
            ' Without a path nothing is written, and the in-memory list stays as it is.
            LogMessage("Credential file path not set for the current profile. Cannot save credentials.", isError:=True)
            MessageBox.Show(Me, "Cannot save credentials: The path for the credentials file is not set for the current profile.", "Save Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' Step 1: Convert active list to list of secure DTOs (Encrypting passwords)
        Dim savedCredentialDTOs As New List(Of CredentialInfoDTO)

        For Each credential In savedCredentials ' savedCredentials contains the runtime objects with plain text passwords
            ' An entry that fails to encrypt is left out of savedCredentialDTOs. The file
            ' rewritten below then no longer holds it, even though it stays in memory for this
            ' session.
            Try
                ' Convert plain text password to bytes
                Dim passwordBytes As Byte() = Encoding.UTF8.GetBytes(credential.Password)

                ' Encrypt the bytes using DPAPI
                Dim encryptedBytes As Byte() = System.Security.Cryptography.ProtectedData.Protect(passwordBytes, dpapiEntropy, dpapiScope)

                ' Store the encrypted bytes as a Base64 string in the DTO
                savedCredentialDTOs.Add(New CredentialInfoDTO With {
                    .Username = credential.Username,
                    .EncryptedPassword = Convert.ToBase64String(encryptedBytes)
                })

            Catch ex As System.Security.Cryptography.CryptographicException
                LogMessage($"Error encrypting password for user '{credential.Username}': {ex.Message}. This credential may not be saved correctly.", isError:=True)
            End Try
        Next

        ' Step 2: Serialize the list of DTOs to JSON
        Try
            ' Serialize the list to the JSON format
            Dim jsonString As String = System.Text.Json.JsonSerializer.Serialize(savedCredentialDTOs, New JsonSerializerOptions With {.WriteIndented = True})

            ' Write the JSON string directly to the file using the variable
            System.IO.File.WriteAllText(credentialsFilePath, jsonString, Encoding.UTF8) ' Use the variable
            ' This count is of entries written. It can be lower than savedCredentials.Count when
            ' encryption failed.
            LogMessage($"Saved {savedCredentialDTOs.Count} credential(s) to '{credentialsFilePath}'.") ' Use the variable
        Catch ex As Exception
            LogMessage($"Error saving credentials to '{credentialsFilePath}': {ex.Message}", isError:=True) ' Use the variable
            MessageBox.Show(Me, $"Failed to save credentials: {ex.Message}", "Save Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Add button click handler - Uses in-memory list
    Private Sub addCredentialButton_Click(sender As Object, e As EventArgs) Handles addCredentialButton.Click
        Dim newCredential As New CredentialInfo()
        Dim username As String = usernameTextBox.Text.Trim()
        Dim password As String = passwordTextBox.Text ' Keep leading/trailing spaces for password

        ' Only the username is required. An empty password is accepted.
        If String.IsNullOrWhiteSpace(username) Then
            MessageBox.Show(Me, "Username cannot be empty.", "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            usernameTextBox.Focus()
            Return
        End If

        newCredential.Username = username
        newCredential.Password = password

        ' Stored in memory before saving, so the credential stays usable this session even if
        ' SaveCredentials fails.
        savedCredentials.Add(newCredential) ' Update the in-memory list
        LogMessage($"Added credential for user: '{username}'.")
        SaveCredentials() ' Save the updated in-memory list to file
        usernameTextBox.Clear()
        passwordTextBox.Clear()
        PopulateCredentialsListBox() ' Refresh UI from in-memory list

        ' Select the newly added item, the last one with its username
        Dim addedCredential = credentialsListBox.Items.Cast(Of CredentialInfo)().LastOrDefault(Function(c) c.Username = newCredential.Username) ' Find by username
        If addedCredential IsNot Nothing Then
            credentialsListBox.SelectedItem = addedCredential
        End If
        usernameTextBox.Focus()
    End Sub

    ' Remove button click handler - Uses in-memory list
    Private Sub removeCredentialButton_Click(sender As Object, e As EventArgs) Handles removeCredentialButton.Click
        If credentialsListBox.SelectedItem Is Nothing Then
            MessageBox.Show(Me, "Please select a credential entry to delete.", "No Selection", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim selectedCredential = TryCast(credentialsListBox.SelectedItem, CredentialInfo)
        If selectedCredential Is Nothing Then
            LogMessage("Selected item in credentials list box is not a valid CredentialInfo object.", isError:=True)
            Return
        End If

        Dim confirmation = MessageBox.Show(Me, $"Are you sure you want to delete the credential entry for username '{selectedCredential.Username}'?", "Confirm Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)

        If confirmation = DialogResult.Yes Then
            Dim selectedIndex = credentialsListBox.SelectedIndex
            ' Removed from memory before saving, so the deletion holds for the session even if the
            ' file write fails.
            savedCredentials.Remove(selectedCredential) ' Remove from the in-memory list
            SaveCredentials() ' Save the updated in-memory list to file
            LogMessage($"Credential for '{selectedCredential.Username}' deleted.")
            PopulateCredentialsListBox() ' Refresh UI

            ' Re-select the item above (if possible)
            If credentialsListBox.Items.Count > 0 Then
                ' selectedIndex was read before the refresh, so this selects the entry that moved
                ' into the deleted slot, or the last entry when the deleted one was last. Example:
                ' with three entries, deleting index 2 selects index 1, and deleting index 0
                ' selects the former second entry, now at index 0.
                credentialsListBox.SelectedIndex = If(selectedIndex >= credentialsListBox.Items.Count, credentialsListBox.Items.Count - 1, If(selectedIndex >= 0, selectedIndex, -1))
            End If

            ' Clear inputs if no item is selected after deletion or if list becomes empty
            If credentialsListBox.SelectedItem Is Nothing Then
                usernameTextBox.Clear()
                passwordTextBox.Clear()
            End If
        End If
    End Sub

    ' Handle selection change in the credentials listbox
    Private Sub credentialsListBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles credentialsListBox.SelectedIndexChanged
        ' Selecting an entry loads its plain password into passwordTextBox.
        If credentialsListBox.SelectedItem IsNot Nothing Then
            Dim selectedCredential = TryCast(credentialsListBox.SelectedItem, CredentialInfo)
            If selectedCredential IsNot Nothing Then
                usernameTextBox.Text = selectedCredential.Username
                passwordTextBox.Text = selectedCredential.Password
                removeCredentialButton.Enabled = True
                addCredentialButton.Text = "Add as New"
            End If
        Else
            usernameTextBox.Clear()
            passwordTextBox.Clear()
            removeCredentialButton.Enabled = False
            addCredentialButton.Text = "Add Credential"
        End If
    End Sub

    ' --- Logging ---

    ' Add a message to the live log
    Friend Sub LogMessage(message As String, Optional isError As Boolean = False, Optional isWarning As Boolean = False)
        ' Returns silently when the log box is gone, so late background logging during shutdown
        ' does nothing.
        If logTextBox Is Nothing OrElse logTextBox.IsDisposed Then Return
        Dim formattedMessage As String
        Dim prefix As String = ""
        ' isError takes precedence when both flags are set.
        If isError Then prefix = "ERROR: " Else If isWarning Then prefix = "WARNING: "
        ' Produces lines like "[yyyy-MM-dd HH:mm:ss] WARNING: text" in local time, ending with
        ' CRLF.
        formattedMessage = $"[{DateTime.Now:yyyy-MM-dd HH:mm:ss}] {prefix}{message}" & vbCrLf
        Dim updateAction = Sub()
                               Try
                                   logTextBox.AppendText(formattedMessage)
                               Catch ex As ObjectDisposedException
                               Catch ex As InvalidOperationException
                               Catch ex As Exception
                               End Try
                           End Sub
        ' All exceptions are swallowed here and in updateAction, so a logging failure never
        ' reaches the caller.
        Try
            ' Check if the textbox requires invoking from a different thread
            If logTextBox.InvokeRequired Then
                ' Invoke waits until the UI thread has appended the line, so a calling background
                ' thread pauses until then.
                logTextBox.Invoke(updateAction)
            Else
                updateAction()
            End If
        Catch ex As ObjectDisposedException
        Catch ex As InvalidOperationException
        Catch ex As Exception
        End Try
    End Sub

    ' --- Filename Sanitization ---
    ' Checks for and replaces characters that are illegal in Windows filenames.
    Private Function SanitizeFilename(filename As String, Optional allowSpaces As Boolean = True, Optional allowLeadingTrailingSpaces As Boolean = True) As String
        ' Blank or whitespace-only names come back as an empty string, which callers must treat as
        ' unusable.
        If String.IsNullOrWhiteSpace(filename) Then Return String.Empty

        ' Trims only when allowLeadingTrailingSpaces is False. Otherwise edge spaces survive,
        ' unless allowSpaces is False, which turns them into underscores.
        Dim filenameToSanitize As String = If(allowLeadingTrailingSpaces, filename, filename.Trim())
        Dim sanitized As New StringBuilder()
        For Each c As Char In filenameToSanitize
            If System.IO.Path.GetInvalidFileNameChars().Contains(c) OrElse (Not allowSpaces AndAlso c = " "c) Then
                sanitized.Append("_"c)
            Else
                sanitized.Append(c)
            End If
        Next
        ' Collapses every run of underscores, including ones already in the input. Example: "a/b:c
        ' d" with allowSpaces False gives "a_b_c_d", and "x__y" becomes "x_y".
        Return Regex.Replace(sanitized.ToString(), "_+", "_")
    End Function

    ' --- Subnet Validation Logic ---

    ' Check that the input is one or more CIDR blocks (address/prefix), separated by commas.
    Private Function IsValidSubnet(subnetInput As String) As Boolean
        ' Null or whitespace input is invalid
        If String.IsNullOrWhiteSpace(subnetInput) Then
            LogMessage($"IsValidSubnet: Input '{subnetInput}' is null or whitespace. Returning False.")
            Return False
        End If

        ' Split by comma and check each part (after trimming whitespace)
        Dim parts As String() = subnetInput.Split(","c)

        If Not parts.Any() Then
            LogMessage($"IsValidSubnet: No subnets found after splitting by comma: '{subnetInput}'. Returning False.")
            Return False
        End If

        ' Every comma-separated part must pass, so one bad entry or a trailing comma such as "10,"
        ' rejects the whole input.
        For Each part As String In parts
            Dim trimmedPart As String = part.Trim()

            ' Handle cases like "1,,3" - each part must be non-empty
            If String.IsNullOrWhiteSpace(trimmedPart) Then
                LogMessage($"IsValidSubnet: Empty subnet string found in list: '{subnetInput}'. Returning False.")
                Return False
            End If

            If Not IsValidSubnetSingle(trimmedPart) Then
                Return False
            End If
        Next

        LogMessage($"IsValidSubnet: All subnet parts in '{subnetInput}' appear valid. Returning True.")
        Return True
    End Function

    ' Check if a device (IP address) responds to pings.
    Private Function IsDeviceAlive(ByVal ipAddress As String, ByVal timeoutMs As Integer, ByVal attempts As Integer) As Boolean
        If String.IsNullOrWhiteSpace(ipAddress) Then Return False
        ' Zero or negative attempts still send one ping.
        If attempts < 1 Then attempts = 1
        Using pingSender As New System.Net.NetworkInformation.Ping()
            For i As Integer = 1 To attempts
                Try
                    Dim reply As System.Net.NetworkInformation.PingReply = pingSender.Send(ipAddress, timeoutMs)
                    If reply IsNot Nothing AndAlso reply.Status = System.Net.NetworkInformation.IPStatus.Success Then
                        LogMessage($"[{ipAddress}] Ping ok (attempt {i}/{attempts}, RTT: {reply.RoundtripTime}ms).")
                        ' Returns on the first successful reply, so no further attempts are sent.
                        Return True
                    Else
                        LogMessage($"[{ipAddress}] Ping fail (attempt {i}/{attempts}, Status: {If(reply IsNot Nothing, reply.Status.ToString(), "Unknown")}).")
                    End If
                Catch ex As System.Net.NetworkInformation.PingException
                    ' Only the first line of the exception message is logged.
                    LogMessage($"[{ipAddress}] Ping ex (attempt {i}/{attempts}): {ex.Message.Split(vbCrLf)(0)}", isWarning:=True)
                Catch ex As Exception
                    LogMessage($"[{ipAddress}] Ping general ex (attempt {i}/{attempts}): {ex.Message.Split(vbCrLf)(0)}", isError:=True)
                End Try
                ' The 500 ms pause comes only between attempts. The worst-case wait is attempts ×
                ' timeoutMs plus (attempts − 1) × 500 ms. For example, 3 attempts at 1000 ms can
                ' take up to 4000 ms, blocking the calling thread throughout.
                If i < attempts Then System.Threading.Thread.Sleep(500)
            Next
        End Using
        LogMessage($"[{ipAddress}] Ping failed after {attempts} attempt(s).", isWarning:=True)
        Return False
    End Function

End Class
