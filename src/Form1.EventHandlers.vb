' Event handlers and helpers for the main form keep the user's working state on disk under the
' per-user application data folder. Form1_Load builds the root paths, makes sure the global
' scripts folder and the Default network profile exist, then selects a profile. Selecting a
' profile recomputes the router, logs and device response folders and the credentials file path,
' which the list, script and folder buttons read afterwards. Router lists are .csv files inside
' the current profile, while scripts are .txt files shared by every profile. Form state is copied
' into My.Settings and written out on closing, and a run's progress is shown through a progress
' bar and two timers that share the ETR fields.
Imports System.IO         ' For Path, Directory, File
Imports System.Text         ' For StringBuilder

Partial Public Class Form1

    ' --- Settings Management ---
    Private Sub SaveApplicationSettings()
        ' Only copies control values into My.Settings properties; nothing reaches disk until the
        ' caller runs My.Settings.Save, as Form1_FormClosing does right after. With no profile
        ' selected the Default profile name is stored, so the next load still lands on an existing
        ' profile.
        LogMessage("Saving application settings...")
        ' Save Last Selected Network Profile
        My.Settings.LastSelectedNetwork = If(networkComboBox.SelectedItem IsNot Nothing, networkComboBox.SelectedItem.ToString(), DEFAULT_NETWORK_PROFILE_NAME)
        LogMessage($"Saved LastSelectedNetwork: {My.Settings.LastSelectedNetwork}")

        ' Save Targeting Settings
        My.Settings.LastUseSubnetState = useSubnetCheckBox.Checked
        LogMessage($"Saved LastUseSubnetState: {My.Settings.LastUseSubnetState}")
        My.Settings.LastSaveOutputState = saveOutputCheckBox.Checked
        LogMessage($"Saved LastSaveOutputState: {My.Settings.LastSaveOutputState}")
        My.Settings.LastSubnetText = subnetTextBox.Text
        LogMessage($"Saved LastSubnetText: '{My.Settings.LastSubnetText}'")
        My.Settings.LastNameIdentifierText = nameIdentifierTextBox.Text
        LogMessage($"Saved LastNameIdentifierText: '{My.Settings.LastNameIdentifierText}'")
        ' Entries beginning with "(" are placeholders rather than file names, so an empty string
        ' is stored in their place; the same rule guards the script selection below and the list
        ' and script buttons in this file.
        If routerListComboBox.SelectedItem IsNot Nothing AndAlso Not routerListComboBox.SelectedItem.ToString().StartsWith("(") Then
            My.Settings.LastRouterListSelection = routerListComboBox.SelectedItem.ToString()
        Else
            My.Settings.LastRouterListSelection = String.Empty
        End If
        LogMessage($"Saved LastRouterListSelection: '{My.Settings.LastRouterListSelection}'")
        If scriptListComboBox.SelectedItem IsNot Nothing AndAlso Not scriptListComboBox.SelectedItem.ToString().StartsWith("(") Then
            My.Settings.LastScriptListSelection = scriptListComboBox.SelectedItem.ToString()
        Else
            My.Settings.LastScriptListSelection = String.Empty
        End If
        LogMessage($"Saved LastScriptListSelection: '{My.Settings.LastScriptListSelection}'")
        My.Settings.LastPortsText = portsTextBox.Text
        LogMessage($"Saved LastPortsText: '{My.Settings.LastPortsText}'")
        My.Settings.LastConcurrencyValue = concurrencyNumericUpDown.Value
        LogMessage($"Saved LastConcurrencyValue: {My.Settings.LastConcurrencyValue}")
        My.Settings.LastPingBeforeSshState = pingBeforeSshCheckBox.Checked
        LogMessage($"Saved LastPingBeforeSshState: {My.Settings.LastPingBeforeSshState}")

        ' The NumericUpDown holds a Decimal, so it is converted to Integer for this setting; the
        ' concurrency value above is stored without conversion.
        My.Settings.LastPingAttempts = Convert.ToInt32(pingAttemptsNumericUpDown.Value)
        LogMessage($"Saved LastPingAttempts: {My.Settings.LastPingAttempts}")

        My.Settings.LastBuildListState = buildListCheckBox.Checked
        LogMessage($"Saved LastBuildListState: {My.Settings.LastBuildListState}")
        My.Settings.LastNewListNameText = newListNameTextBox.Text
        LogMessage($"Saved LastNewListNameText: '{My.Settings.LastNewListNameText}'")


        ' Save Cleanup and Output Subfolder
        My.Settings.LastCleanOutputState = cleanOutputCheckBox.Checked
        LogMessage($"Saved LastCleanOutputState: {My.Settings.LastCleanOutputState}")
        ' The output subfolder box is refilled on every profile switch and may have no selection,
        ' in which case an empty string is stored.
        If outputSubfolderComboBox IsNot Nothing AndAlso outputSubfolderComboBox.SelectedItem IsNot Nothing Then
            My.Settings.LastOutputSubfolder = outputSubfolderComboBox.SelectedItem.ToString()
            LogMessage($"Saved LastOutputSubfolder: '{My.Settings.LastOutputSubfolder}'")
        Else
            My.Settings.LastOutputSubfolder = String.Empty
            LogMessage("Saved LastOutputSubfolder: (empty)")
        End If

        LogMessage("Application settings prepared for saving.")
    End Sub

    ' --- Form Load and Closing ---
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The paths are built before anything else because every later step, including the profile
        ' selection below, combines them into per-profile folders. ApplicationData resolves per
        ' user, so each user keeps separate profiles and scripts.
        appDataRootPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), APP_NAME)
        globalScriptSubfolderPath = Path.Combine(appDataRootPath, GLOBAL_SCRIPTS_FOLDER_NAME)
        networksRootPath = Path.Combine(appDataRootPath, NETWORKS_SUBFOLDER_NAME)
        EnsureDirectoryExists(globalScriptSubfolderPath, "Global scripts folder")
        ' The Default profile folder is created up front so that PopulateNetworkComboBox has its
        ' fallback entry to select whenever creation succeeds.
        EnsureDirectoryExists(Path.Combine(networksRootPath, DEFAULT_NETWORK_PROFILE_NAME), "Default network profile")
        ' Selecting the profile fills the output subfolder box, which LoadApplicationSettings reads.
        PopulateNetworkComboBox(My.Settings.LastSelectedNetwork)
        LoadApplicationSettings()
        ' Scripts are global, so they are listed once here rather than on each profile switch.
        PopulateScriptListDropdown()
        ' Controls start enabled, with the progress bar and ETR label hidden and both ETR timers
        ' stopped.
        SetUIEnabledState(True) : ResetProgress()
    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Cancellation of a running job is requested before the settings are saved; the close does
        ' not wait for the job to finish.
        If cts IsNot Nothing AndAlso Not cts.IsCancellationRequested Then cts.Cancel()
        SaveApplicationSettings()
        ' Writes the values just prepared to disk; without this call the session's changes would
        ' be lost.
        My.Settings.Save()
    End Sub

    ' Creates the folder when missing; a failure is logged, not thrown.
    Private Sub EnsureDirectoryExists(folderPath As String, description As String)
        ' The existence check keeps the "Created" log line limited to folders that were actually
        ' new.
        Try
            If Not Directory.Exists(folderPath) Then
                Directory.CreateDirectory(folderPath)
                LogMessage($"Created {description}: '{folderPath}'")
            End If
        Catch ex As Exception
            ' Errors go to the log flagged as errors and are not returned, so callers continue as
            ' though the folder exists.
            LogMessage($"Error creating {description} '{folderPath}': {ex.Message}", True)
        End Try
    End Sub

    ''' <summary>
    ''' Hands a file or address to the system's opener. Mono's shell call only runs the target
    ''' itself, and never reaches the desktop's opener (xdg-open) for a file or address it cannot
    ''' run, so there the opener is called directly.
    ''' </summary>
    Friend Shared Sub StartWithShell(startInfo As ProcessStartInfo)
        ' The exception filter only catches Win32Exception on Unix-like platforms; elsewhere the
        ' exception reaches the caller, whose own Catch shows it in a message box.
        Try
            Process.Start(startInfo)
        Catch ex As System.ComponentModel.Win32Exception When Environment.OSVersion.Platform = PlatformID.Unix
            ' The file name is wrapped in double quotes so that a path with spaces reaches
            ' xdg-open as one argument. If this fallback fails too, its exception goes to the
            ' caller.
            Process.Start("xdg-open", $"""{startInfo.FileName}""")
        End Try
    End Sub

    ' --- Network Profiles (each profile is a folder under networksRootPath) ---
    Private Sub PopulateNetworkComboBox(profileToSelect As String)
        ' Clearing drops the current selection; the selection handler returns early while nothing
        ' is selected.
        networkComboBox.Items.Clear()
        Try
            ' Only folder names are kept, in name order, and files in networksRootPath are
            ' ignored. If listing fails, the box stays empty and the error is logged.
            networkComboBox.Items.AddRange(Directory.GetDirectories(networksRootPath).Select(Function(d) Path.GetFileName(d)).OrderBy(Function(n) n).ToArray())
        Catch ex As Exception
            LogMessage($"Error populating network profiles: {ex.Message}", True)
        End Try
        ' A requested profile that no longer exists, such as one named in saved settings whose
        ' folder was removed, falls back to Default. Changing the selection runs
        ' networkComboBox_SelectedIndexChanged, which switches all per-profile paths.
        networkComboBox.SelectedItem = If(networkComboBox.Items.Contains(profileToSelect), profileToSelect, DEFAULT_NETWORK_PROFILE_NAME)
        ' Refreshes the create and delete button states, since the delete button depends on the
        ' profile just selected.
        UpdateNetworkControlsState()
    End Sub

    Private Sub networkComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles networkComboBox.SelectedIndexChanged
        ' Returns while the box has no selection, so the per-profile paths keep their last values.
        If networkComboBox.SelectedItem Is Nothing Then Return
        Dim profileName As String = networkComboBox.SelectedItem.ToString()
        Dim profilePath As String = Path.Combine(networksRootPath, profileName)
        ' These four fields link the chosen profile to the list, credentials and output handlers.
        ' Every later button reads them, so they must be set before the loaders below run.
        routerSubfolderPath = Path.Combine(profilePath, ROUTERS_SUBFOLDER_NAME)
        logsSubfolderPath = Path.Combine(profilePath, LOGS_SUBFOLDER_NAME)
        deviceResponsesSubfolderPath = Path.Combine(profilePath, DEVICE_RESPONSES_SUBFOLDER_NAME)
        credentialsFilePath = Path.Combine(profilePath, credentialsFileName)
        ' The folders are ensured before loading, so a profile missing a subfolder still works and
        ' the dropdowns read folders that exist.
        EnsureDirectoryExists(routerSubfolderPath, "Routers folder") : EnsureDirectoryExists(logsSubfolderPath, "Logs folder") : EnsureDirectoryExists(deviceResponsesSubfolderPath, "Device Responses folder")
        ' Scripts are global and stay as they are.
        LoadCredentials() : PopulateRouterListsDropdown() : PopulateOutputSubfolderComboBox()
        LogMessage($"Switched to network profile '{profileName}'.")
        ' Called again because this handler also runs from a user's selection, outside
        ' PopulateNetworkComboBox.
        UpdateNetworkControlsState()
    End Sub

    Private Sub UpdateNetworkControlsState() Handles newNetworkNameTextBox.TextChanged
        ' Create is enabled only while a non-blank name is typed. VB's relaxed delegates let this
        ' parameterless method handle the text box's TextChanged event.
        createNetworkButton.Enabled = Not String.IsNullOrWhiteSpace(newNetworkNameTextBox.Text)
        ' The Default profile is never deletable, so its button is disabled whenever Default or
        ' nothing is selected.
        deleteNetworkButton.Enabled = networkComboBox.SelectedItem IsNot Nothing AndAlso networkComboBox.SelectedItem.ToString() <> DEFAULT_NETWORK_PROFILE_NAME
    End Sub

    Private Sub createNetworkButton_Click(sender As Object, e As EventArgs) Handles createNetworkButton.Click
        ' The typed name is sanitized before use, and a name that sanitizes to blank is rejected
        ' below.
        Dim newProfileName As String = SanitizeFilename(newNetworkNameTextBox.Text, True, False)
        If String.IsNullOrWhiteSpace(newProfileName) Then MessageBox.Show("Invalid profile name.", "Invalid", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
        Dim newProfilePath As String = Path.Combine(networksRootPath, newProfileName)
        ' An existing folder is refused rather than reused, so an existing profile is not taken
        ' over as a new one.
        If Directory.Exists(newProfilePath) Then MessageBox.Show($"Profile '{newProfileName}' exists.", "Exists", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
        EnsureDirectoryExists(newProfilePath, $"Network profile '{newProfileName}'")
        ' Repopulating with the new name selects it, which switches all paths to the new profile
        ' and creates its subfolders. If folder creation failed, the name is absent and Default is
        ' selected instead.
        newNetworkNameTextBox.Clear() : PopulateNetworkComboBox(newProfileName)
    End Sub

    Private Sub deleteNetworkButton_Click(sender As Object, e As EventArgs) Handles deleteNetworkButton.Click
        ' The Default profile is never deleted.
        If networkComboBox.SelectedItem Is Nothing OrElse networkComboBox.SelectedItem.ToString() = DEFAULT_NETWORK_PROFILE_NAME Then Return
        Dim profileName As String = networkComboBox.SelectedItem.ToString()
        If MessageBox.Show($"Delete network profile '{profileName}' with all its router lists, credentials, logs and device responses?", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
            Try
                ' The recursive delete removes the whole profile folder, including its credentials
                ' file.
                Directory.Delete(Path.Combine(networksRootPath, profileName), True)
                LogMessage($"Deleted network profile: {profileName}")
            Catch ex As Exception
                LogMessage($"Error deleting profile '{profileName}': {ex.Message}", True) : MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            ' The list is rebuilt on success and failure alike, so it shows what is really left on
            ' disk. Default is then selected, which moves the paths away from the deleted profile.
            PopulateNetworkComboBox(DEFAULT_NETWORK_PROFILE_NAME)
        End If
    End Sub

    ' --- Create/Edit/Delete/Refresh Lists ---
    Private Sub createListButton_Click(sender As Object, e As EventArgs) Handles createListButton.Click
        ' Uses NEW name, stores in routerSubfolderPath
        Dim newListName As String = InputBox("New router list name (e.g., 'branch.csv'):", "Create Router List", "")
        If Not String.IsNullOrWhiteSpace(newListName) Then
            ' The name is sanitized, then ".csv" is appended unless it already ends with that
            ' extension in any case. For example, "branch" becomes "branch.csv" and "Branch.CSV"
            ' is kept as typed.
            newListName = If(SanitizeFilename(newListName, True, True).EndsWith(".csv", StringComparison.OrdinalIgnoreCase), SanitizeFilename(newListName, True, True), SanitizeFilename(newListName, True, True) & ".csv")
            Dim newFilePath As String = Path.Combine(routerSubfolderPath, newListName)
            ' Refusing an existing file keeps WriteAllText below from overwriting a list.
            If File.Exists(newFilePath) Then MessageBox.Show($"List '{newListName}' exists.", "Exists", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            Try
                ' New lists start with one comment line showing the IP,Name,Notes column order.
                File.WriteAllText(newFilePath, "# IP,Name,Notes" & vbCrLf)
                ' The dropdown is refreshed before selecting, since the new file name is not yet
                ' one of its items.
                LogMessage($"Created router list: '{newFilePath}'") : PopulateRouterListsDropdown() : routerListComboBox.SelectedItem = newListName
            Catch ex As Exception
                LogMessage($"Error creating list '{newListName}': {ex.Message}", True)
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub editListButton_Click(sender As Object, e As EventArgs) Handles editListButton.Click
        ' Uses CURRENT name, from routerSubfolderPath
        If routerListComboBox.SelectedItem Is Nothing OrElse routerListComboBox.SelectedItem.ToString().StartsWith("(") Then MessageBox.Show("Select list to edit.", "Invalid", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
        Dim filePath As String = Path.Combine(routerSubfolderPath, routerListComboBox.SelectedItem.ToString())
        ' A file deleted outside the app leaves a stale entry, so the dropdown is refreshed after
        ' the warning.
        If Not File.Exists(filePath) Then MessageBox.Show("File not found.", "Not Found", MessageBoxButtons.OK, MessageBoxIcon.Warning) : PopulateRouterListsDropdown() : Return
        Try
            ' UseShellExecute hands the file to the program the system associates with it, rather
            ' than running it.
            StartWithShell(New ProcessStartInfo(filePath) With {.UseShellExecute = True})
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub deleteListButton_Click(sender As Object, e As EventArgs) Handles deleteListButton.Click
        ' Uses CURRENT name, from routerSubfolderPath
        If routerListComboBox.SelectedItem Is Nothing OrElse routerListComboBox.SelectedItem.ToString().StartsWith("(") Then Return
        Dim fileName As String = routerListComboBox.SelectedItem.ToString()
        Dim filePath As String = Path.Combine(routerSubfolderPath, fileName)
        If MessageBox.Show($"Delete list '{fileName}'?", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
            Try
                ' A file that is already gone is treated as deleted, so the dropdown is still
                ' refreshed and the stale entry disappears.
                If File.Exists(filePath) Then File.Delete(filePath)
                LogMessage($"Deleted list: {fileName}") : PopulateRouterListsDropdown()
            Catch ex As Exception
                LogMessage($"Error deleting list '{fileName}': {ex.Message}", True) : MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Both refresh buttons share this handler, so either one reloads the router lists and scripts
    ''' together.
    ''' </summary>
    Private Sub refreshListsButton_Click(sender As Object, e As EventArgs) Handles refreshListsButton.Click, refreshScriptsButton.Click
        LogMessage("Refreshing lists...") : PopulateRouterListsDropdown() : PopulateScriptListDropdown() : LogMessage("Lists refreshed.")
    End Sub


    Private Sub createScriptButton_Click(sender As Object, e As EventArgs) Handles createScriptButton.Click
        ' Uses NEW name, stores in globalScriptSubfolderPath
        Dim newScriptName As String = InputBox("New global script name (e.g., 'backup.txt'):", "Create Global Script", "")
        If Not String.IsNullOrWhiteSpace(newScriptName) Then
            ' Same naming rule as router lists, with ".txt": "backup" becomes "backup.txt".
            newScriptName = If(SanitizeFilename(newScriptName, True, True).EndsWith(".txt", StringComparison.OrdinalIgnoreCase), SanitizeFilename(newScriptName, True, True), SanitizeFilename(newScriptName, True, True) & ".txt")
            ' Scripts go to the global folder, so a new script is visible under every network
            ' profile.
            Dim newFilePath As String = Path.Combine(globalScriptSubfolderPath, newScriptName)
            If File.Exists(newFilePath) Then MessageBox.Show($"Script '{newScriptName}' exists.", "Exists", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            Try
                ' New scripts start with a single line beginning with "!".
                File.WriteAllText(newFilePath, "! Global Script" & vbCrLf)
                LogMessage($"Created global script: '{newFilePath}'") : PopulateScriptListDropdown() : scriptListComboBox.SelectedItem = newScriptName
            Catch ex As Exception
                LogMessage($"Error creating script '{newScriptName}': {ex.Message}", True)
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub editScriptButton_Click(sender As Object, e As EventArgs) Handles editScriptButton.Click
        ' Uses CURRENT name, from globalScriptSubfolderPath
        If scriptListComboBox.SelectedItem Is Nothing OrElse scriptListComboBox.SelectedItem.ToString().StartsWith("(") Then Return
        Dim filePath As String = Path.Combine(globalScriptSubfolderPath, scriptListComboBox.SelectedItem.ToString())
        ' Same stale-entry handling as editing a list: the dropdown is refreshed after the
        ' warning.
        If Not File.Exists(filePath) Then MessageBox.Show("File not found.", "Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error) : PopulateScriptListDropdown() : Return
        Try
            StartWithShell(New ProcessStartInfo(filePath) With {.UseShellExecute = True})
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub deleteScriptButton_Click(sender As Object, e As EventArgs) Handles deleteScriptButton.Click
        ' Uses CURRENT name, from globalScriptSubfolderPath
        If scriptListComboBox.SelectedItem Is Nothing OrElse scriptListComboBox.SelectedItem.ToString().StartsWith("(") Then Return
        Dim fileName As String = scriptListComboBox.SelectedItem.ToString()
        Dim filePath As String = Path.Combine(globalScriptSubfolderPath, fileName)
        If MessageBox.Show($"Delete global script '{fileName}'?", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
            Try
                ' As with lists, a missing file still counts as deleted and the dropdown is
                ' refreshed.
                If File.Exists(filePath) Then File.Delete(filePath)
                LogMessage($"Deleted global script: {fileName}") : PopulateScriptListDropdown()
            Catch ex As Exception
                LogMessage($"Error deleting script '{fileName}': {ex.Message}", True) : MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub scriptHelpButton_Click(sender As Object, e As EventArgs) Handles scriptHelpButton.Click
        ' The help is fixed text, assembled here line by line and shown in a single information
        ' box.
        Dim helpMessage As New StringBuilder()
        helpMessage.AppendLine("Script File Formatting and Logic:")
        helpMessage.AppendLine("-----------------------------------------------------")
        helpMessage.AppendLine("- Each line in the script file is treated as a command to be sent to the SSH device, unless it's a comment or a special keyword.")
        helpMessage.AppendLine()
        helpMessage.AppendLine("- Comments: Lines starting with '#' are ignored and not sent to the device.")
        helpMessage.AppendLine("  Example: # This is a comment")
        helpMessage.AppendLine("  Example: ! This is also a comment (if you adapt ReadScriptCommands to handle '!' too)")
        helpMessage.AppendLine()
        helpMessage.AppendLine("- Variables:")
        helpMessage.AppendLine("  - Declaration: VARIABLE my_var=""some value here""")
        helpMessage.AppendLine("    (The keyword 'VARIABLE' is case-insensitive. Variable names should start with a letter or underscore, followed by letters, numbers, or underscores. The value must be enclosed in double quotes.)")
        helpMessage.AppendLine("  - Usage: echo ""The current setting is ${my_var}""")
        helpMessage.AppendLine("    (Placeholders like ${my_var} will be replaced by their defined value before the command is sent to the device.)")
        helpMessage.AppendLine("  - Scope: Variables are defined per-device for the duration of the script execution on that device. They are reset for the next device.")
        helpMessage.AppendLine("  - Processing: VARIABLE declaration lines are NOT sent to the device. Variable substitution happens in the application.")
        helpMessage.AppendLine("  - Undeclared Variables: If you use a variable like ${undefined_var} that was not declared, it will be replaced with an empty string, and a warning will be logged to the UI.")
        helpMessage.AppendLine()
        helpMessage.AppendLine("- Conditional Logic: You can control command execution based on the output of the PREVIOUS command.")
        helpMessage.AppendLine()
        helpMessage.AppendLine("  IF_LAST_OUTPUT_CONTAINS ""some text""")
        helpMessage.AppendLine("    (commands to run if the previous command's output contained ""some text"")")
        helpMessage.AppendLine("  END_IF")
        helpMessage.AppendLine("    * The ""some text"" must be enclosed in double quotes.")
        helpMessage.AppendLine("    * The 'CONTAINS' check is case-sensitive by default.")
        helpMessage.AppendLine("    * If the condition is false, commands between IF and END_IF are skipped.")
        helpMessage.AppendLine()
        helpMessage.AppendLine("  IF_LAST_OUTPUT_EQUALS ""exact output line""")
        helpMessage.AppendLine("    (commands to run if the previous command's output EXACTLY matched ""exact output line"")")
        helpMessage.AppendLine("  END_IF")
        helpMessage.AppendLine("    * The ""exact output line"" must be enclosed in double quotes.")
        helpMessage.AppendLine("    * The 'EQUALS' check is case-sensitive and compares the entire output.")
        helpMessage.AppendLine("    * Be careful with multi-line outputs for 'EQUALS'; 'CONTAINS' might be more suitable.")
        helpMessage.AppendLine()
        helpMessage.AppendLine("- END_IF: Marks the end of a conditional block. It's required for every IF statement.")
        helpMessage.AppendLine()
        helpMessage.AppendLine("- Processing Order: Variable declarations are processed first. Comments are stripped. Then, IF/END_IF logic is evaluated. Regular commands (with variables substituted) are sent to the device.")
        helpMessage.AppendLine("- No Nesting: Nested IF statements are NOT supported in this version.")
        helpMessage.AppendLine("- Last Output: The 'last output' refers to the complete string returned by the immediately preceding successfully executed SSH command. If a command fails to execute (e.g., SSH error), its output for IF conditions might be an error message string.")
        helpMessage.AppendLine()

        ' This section describes the Ping before SSH and attempt count controls whose values are
        ' saved in SaveApplicationSettings.
        helpMessage.AppendLine("- Ping Attempts: If 'Ping before SSH' is checked, the number of ping attempts can be set. If any attempt is successful, the device is considered online.")
        helpMessage.AppendLine()

        helpMessage.AppendLine("AI Scripting Assistance:")
        helpMessage.AppendLine("-----------------------------------------------------")
        helpMessage.AppendLine("- Use the 'Ask AI' button to get help with your scripts.")
        helpMessage.AppendLine("- You'll need to provide your own Gemini API key using the 'AI API Key' button.")
        helpMessage.AppendLine("- The AI will be given context about this tool's scripting features (including variables) and your currently selected script (if any).")

        MessageBox.Show(helpMessage.ToString(), "Scripting & AI Help", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub createOutputSubfolderButton_Click(sender As Object, e As EventArgs) Handles createOutputSubfolderButton.Click
        Dim newSubfolderName As String = InputBox("New output subfolder name:", "Create Subfolder", "")
        If Not String.IsNullOrWhiteSpace(newSubfolderName) Then
            ' Folder names are sanitized the same way as profile names, and a result that is blank
            ' is rejected.
            newSubfolderName = SanitizeFilename(newSubfolderName, True, False)
            If String.IsNullOrWhiteSpace(newSubfolderName) Then MessageBox.Show("Invalid name.", "Invalid", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            ' Subfolders live inside the current profile's device responses folder, so each
            ' profile has its own set.
            Dim newFolderPath As String = Path.Combine(deviceResponsesSubfolderPath, newSubfolderName)
            If Directory.Exists(newFolderPath) Then MessageBox.Show($"Subfolder '{newSubfolderName}' exists.", "Exists", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            Try
                ' EnsureDirectoryExists logs its own errors without throwing, so a failed creation
                ' ends with the name missing from the dropdown rather than in this Catch. The
                ' refresh must come before the new name is selected.
                EnsureDirectoryExists(newFolderPath, $"Output Subfolder '{newSubfolderName}'") : PopulateOutputSubfolderComboBox() : outputSubfolderComboBox.SelectedItem = newSubfolderName
            Catch ex As Exception
                LogMessage($"Error creating subfolder '{newSubfolderName}': {ex.Message}", True) : MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub routerListComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles routerListComboBox.SelectedIndexChanged
        ' Only refreshes the enabled state of the buttons tied to this dropdown; the script and
        ' output subfolder boxes below do the same for theirs.
        UpdateListControlsState()
    End Sub


    Private Sub scriptListComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles scriptListComboBox.SelectedIndexChanged
        UpdateScriptControlsState()
    End Sub

    Private Sub outputSubfolderComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles outputSubfolderComboBox.SelectedIndexChanged
        UpdateOutputSubfolderControlsState()
    End Sub

    ' --- Buttons for Opening Logs and Responses ---
    Private Sub showLogsButton_Click(sender As Object, e As EventArgs) Handles showLogsButton.Click
        Try
            ' The path stays empty until a profile has been selected, and then there is nothing to
            ' open.
            If String.IsNullOrWhiteSpace(logsSubfolderPath) Then
                MessageBox.Show("Logs path not set.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error) : Return
            End If
            ' Recreates the folder if it was removed, so the file browser is not pointed at a
            ' missing path.
            EnsureDirectoryExists(logsSubfolderPath, "Logs folder")
            ' Opens the folder in the Windows file browser directly; this call does not go through
            ' StartWithShell.
            Process.Start("explorer.exe", logsSubfolderPath)
        Catch ex As Exception
            LogMessage($"Error opening logs: {ex.Message}", True) : MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub showDeviceResponsesButton_Click(sender As Object, e As EventArgs) Handles showDeviceResponsesButton.Click
        Try
            ' Same checks as the logs button, applied to the current profile's device responses
            ' folder.
            If String.IsNullOrWhiteSpace(deviceResponsesSubfolderPath) Then
                MessageBox.Show("Responses path not set.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error) : Return
            End If
            EnsureDirectoryExists(deviceResponsesSubfolderPath, "Device Responses folder")
            Process.Start("explorer.exe", deviceResponsesSubfolderPath)
        Catch ex As Exception
            LogMessage($"Error opening responses: {ex.Message}", True) : MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub askAiButton_Click(sender As Object, e As EventArgs) Handles askAiButton.Click
        Dim selectedScriptContent As String = String.Empty
        ' Placeholder and empty selections give no script text, and the assistant window then
        ' opens with an empty string.
        If scriptListComboBox.SelectedItem IsNot Nothing AndAlso Not scriptListComboBox.SelectedItem.ToString().StartsWith("(") Then
            Dim selectedScriptFile As String = scriptListComboBox.SelectedItem.ToString()
            Dim fullPath As String = Path.Combine(globalScriptSubfolderPath, selectedScriptFile) ' Get path
            Try
                If File.Exists(fullPath) Then
                    selectedScriptContent = File.ReadAllText(fullPath) ' Read content
                End If
            Catch ex As Exception
                ' A read failure is logged without the error flag and does not stop the window
                ' from opening.
                LogMessage($"Error reading selected script for AI context: {ex.Message}")
                ' Proceed without script content
            End Try
        End If
        Dim askAiForm As New FormAskAI(selectedScriptContent)
        ' Show with an owner is modeless: the main form stays usable, while the assistant window
        ' stays above it and closes with it.
        askAiForm.Show(Me) ' Show as a separate window
    End Sub

    Private Sub setApiKeyButton_Click(sender As Object, e As EventArgs) Handles setApiKeyButton.Click
        ' ShowDialog blocks until the dialog closes. Using disposes the dialog afterwards, because
        ' forms shown modally are not disposed when they close.
        Using apiKeyForm As New FormApiKeySetup()
            apiKeyForm.ShowDialog(Me)
            ' After the dialog closes, update the Ask AI button state
            ' as a key might have been saved.
            UpdateScriptControlsState()
        End Using
    End Sub

    ''' <summary>
    ''' Recomputes the estimate on its own timer, while EtrDisplayTimer_Tick counts it down between
    ''' recomputes. The two share lastCalculatedEtrValue and timeOfLastEtrRecalculation, with
    ''' TimeSpan.MinValue meaning idle and TimeSpan.MaxValue meaning still calculating.
    ''' </summary>
    Private Sub EtrRecalculationTimer_Tick(sender As Object, e As EventArgs) Handles etrRecalculationTimer.Tick
        If devicesProcessedCount > 0 AndAlso totalDevicesToProcess > 0 AndAlso processStartTime <> DateTime.MinValue Then
            Dim elapsedTime As TimeSpan = DateTime.Now - processStartTime
            If elapsedTime.TotalSeconds > 1 Then ' Avoid wild swings in early seconds
                ' The estimate is the average time per finished device times the devices left.
                ' With 60 seconds elapsed and 4 of 10 done, each device takes 15 seconds, and the
                ' 6 remaining give 90 seconds.
                Dim timePerDevice As Double = elapsedTime.TotalSeconds / devicesProcessedCount
                Dim remainingDevices As Integer = totalDevicesToProcess - devicesProcessedCount
                ' When nothing remains, the estimate is zero instead of a negative span.
                lastCalculatedEtrValue = If(remainingDevices > 0, TimeSpan.FromSeconds(timePerDevice * remainingDevices), TimeSpan.Zero)
                timeOfLastEtrRecalculation = DateTime.Now
            Else
                lastCalculatedEtrValue = TimeSpan.MaxValue ' Calculating...
            End If
        ElseIf totalDevicesToProcess > 0 AndAlso devicesProcessedCount = 0 Then
            lastCalculatedEtrValue = TimeSpan.MaxValue ' Calculating...
        Else
            lastCalculatedEtrValue = TimeSpan.MinValue ' Idle
        End If
    End Sub

    Private Sub EtrDisplayTimer_Tick(sender As Object, e As EventArgs) Handles etrDisplayTimer.Tick
        ' The label is only updated while it exists and is visible, which StartProgressTracking
        ' arranges for runs with at least one device.
        If etrToolStripLabel IsNot Nothing AndAlso Not etrToolStripLabel.IsDisposed AndAlso etrToolStripLabel.Visible Then
            If totalDevicesToProcess <= 0 OrElse processStartTime = DateTime.MinValue Then
                etrToolStripLabel.Text = "ETR: --:--:--" : Return
            End If
            ' Reaching the total shows Done and zeroes the estimate, whatever the last recompute
            ' said.
            If devicesProcessedCount >= totalDevicesToProcess Then
                etrToolStripLabel.Text = "ETR: Done" : lastCalculatedEtrValue = TimeSpan.Zero : Return
            End If
            If lastCalculatedEtrValue = TimeSpan.MinValue Then
                etrToolStripLabel.Text = "ETR: --:--:--" : Return
            End If
            If lastCalculatedEtrValue = TimeSpan.MaxValue OrElse timeOfLastEtrRecalculation = DateTime.MinValue Then
                etrToolStripLabel.Text = "ETR: Calculating..." : Return
            End If
            Dim timeSinceLastRecalc As TimeSpan = DateTime.Now - timeOfLastEtrRecalculation
            ' Counts down from the last recompute. An estimate of 90 seconds computed 20 seconds
            ' ago shows 00:01:10, and one computed 100 seconds ago is clamped to zero on the next
            ' line.
            Dim estimatedRemainingTime As TimeSpan = lastCalculatedEtrValue - timeSinceLastRecalc
            If estimatedRemainingTime < TimeSpan.Zero Then estimatedRemainingTime = TimeSpan.Zero
            ' The hours are counted in full, so an estimate past a day is not cut to its last day.
            etrToolStripLabel.Text = $"ETR: {Math.Floor(estimatedRemainingTime.TotalHours):00}:{estimatedRemainingTime:mm\:ss}"
        End If
    End Sub

    Private Sub UpdateProgressBar()
        If overallToolStripProgressBar IsNot Nothing AndAlso Not overallToolStripProgressBar.IsDisposed AndAlso overallToolStripProgressBar.Visible Then
            ' With no total, the maximum falls back to 100 so the bar still has a valid range.
            overallToolStripProgressBar.Maximum = If(totalDevicesToProcess > 0, totalDevicesToProcess, 100)
            ' Value is clamped to Maximum because a ProgressBar throws when Value exceeds it, as
            ' would happen if the count passed the total.
            overallToolStripProgressBar.Value = Math.Min(devicesProcessedCount, overallToolStripProgressBar.Maximum)
        End If
    End Sub

    Private Sub ResetProgress()
        ' Sets the counters back to the sentinels that the timer handlers read as idle.
        ' totalDevicesToProcess is left as it is, and StartProgressTracking sets it right after
        ' calling this.
        devicesProcessedCount = 0 : processStartTime = DateTime.MinValue : lastCalculatedEtrValue = TimeSpan.MinValue : timeOfLastEtrRecalculation = DateTime.MinValue
        ' Value is zeroed before hiding, so a later run starts from an empty bar.
        If overallToolStripProgressBar IsNot Nothing AndAlso Not overallToolStripProgressBar.IsDisposed Then overallToolStripProgressBar.Value = 0 : overallToolStripProgressBar.Visible = False
        If etrToolStripLabel IsNot Nothing AndAlso Not etrToolStripLabel.IsDisposed Then etrToolStripLabel.Text = "ETR: --:--:--" : etrToolStripLabel.Visible = False
        ' Both timers are stopped here; StartProgressTracking starts them again for a run.
        If etrRecalculationTimer IsNot Nothing Then etrRecalculationTimer.Stop()
        If etrDisplayTimer IsNot Nothing Then etrDisplayTimer.Stop()
    End Sub

    Private Sub StartProgressTracking(totalDevs As Integer)
        ' Resetting first clears the previous run's count, start time and estimate before the new
        ' total is set.
        ResetProgress() : totalDevicesToProcess = totalDevs
        If totalDevicesToProcess > 0 Then
            processStartTime = DateTime.Now
            ' Maximum equals the device count, so each finished device advances the bar by one
            ' step.
            If overallToolStripProgressBar IsNot Nothing AndAlso Not overallToolStripProgressBar.IsDisposed Then overallToolStripProgressBar.Maximum = totalDevicesToProcess : overallToolStripProgressBar.Value = 0 : overallToolStripProgressBar.Visible = True
            If etrToolStripLabel IsNot Nothing AndAlso Not etrToolStripLabel.IsDisposed Then etrToolStripLabel.Text = "ETR: Calculating..." : etrToolStripLabel.Visible = True
            ' Seeding the recompute time together with MaxValue makes the display tick show
            ' Calculating until the first real estimate.
            timeOfLastEtrRecalculation = DateTime.Now : lastCalculatedEtrValue = TimeSpan.MaxValue
            ' The timers start only when there is work, so an empty run leaves them stopped as
            ' ResetProgress left them.
            etrRecalculationTimer.Start() : etrDisplayTimer.Start()
        Else
            If overallToolStripProgressBar IsNot Nothing AndAlso Not overallToolStripProgressBar.IsDisposed Then overallToolStripProgressBar.Visible = False
            If etrToolStripLabel IsNot Nothing AndAlso Not etrToolStripLabel.IsDisposed Then etrToolStripLabel.Visible = False
        End If
        ' Applies the new maximum and the zero count; with no devices the bar is hidden and left
        ' unchanged.
        UpdateProgressBar()
    End Sub

    Private Sub stopButton_Click(sender As Object, e As EventArgs) Handles stopButton.Click
        ' Only a live, not-yet-cancelled source is cancelled; a second click, or a click with no
        ' run, only logs.
        If cts IsNot Nothing AndAlso Not cts.IsCancellationRequested Then
            LogMessage(">>> Stop button clicked. Requesting cancellation... <<<") : cts.Cancel()
            ' Disabled so that the request cannot be sent twice from this button.
            If stopButton IsNot Nothing Then stopButton.Enabled = False
        Else
            LogMessage("Stop button clicked, but no process active or already cancelling.")
        End If
    End Sub

    Private Sub LogUpdateMessage(message As String, Optional isError As Boolean = False, Optional isWarning As Boolean = False)
        ' Updater messages go through the same log with an "[Updater]" prefix, passing the error
        ' and warning flags through unchanged.
        LogMessage($"[Updater] {message}", isError, isWarning)
    End Sub


End Class
