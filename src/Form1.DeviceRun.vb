Imports System.IO
Imports System.Text
Imports System.Threading
Imports Renci.SshNet ' Requires NuGet package
Imports Renci.SshNet.Common
Imports System.Collections.Concurrent


Partial Public Class Form1

    ''' <summary>
    ''' Handles the click event of the Run button.
    ''' Orchestrates the core SSH concurrent process.
    ''' </summary>
    Private Async Sub runButton_Click(sender As Object, e As EventArgs) Handles runButton.Click
        Dim useSubnet As Boolean = (useSubnetCheckBox IsNot Nothing AndAlso useSubnetCheckBox.Checked)
        Dim performPing As Boolean = (pingBeforeSshCheckBox IsNot Nothing AndAlso pingBeforeSshCheckBox.Checked)
        Dim numPingAttempts As Integer = 1 ' Default to 1 attempt
        If pingAttemptsNumericUpDown IsNot Nothing Then numPingAttempts = Convert.ToInt32(pingAttemptsNumericUpDown.Value)

        Dim performBuildNewList As Boolean = (buildListCheckBox IsNot Nothing AndAlso buildListCheckBox.Checked)
        Dim currentSaveCleanMode As Boolean = (cleanOutputCheckBox IsNot Nothing AndAlso cleanOutputCheckBox.Checked)
        Dim currentNameIdentifier As String = String.Empty
        Dim currentNewListName As String = String.Empty


        If performBuildNewList Then
            ' The MessageBox and the Return share the single-line If, so the method exits only
            ' when the check fails. Splitting these lines would make the Return unconditional.
            If nameIdentifierTextBox Is Nothing OrElse String.IsNullOrWhiteSpace(nameIdentifierTextBox.Text) Then MessageBox.Show(Me, "Build List is enabled, but Name Identifier is empty.", "Input Missing", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            currentNameIdentifier = nameIdentifierTextBox.Text
            If newListNameTextBox Is Nothing OrElse String.IsNullOrWhiteSpace(newListNameTextBox.Text) Then MessageBox.Show(Me, "Build List is enabled, but New List Filename is empty.", "Input Missing", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            currentNewListName = SanitizeFilename(newListNameTextBox.Text.Trim(), True, True)
            ' The comparison ignores case, so "list.CSV" does not get a second extension.
            If Not currentNewListName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then currentNewListName &= ".csv"
        End If

        If Not useSubnet Then
            ' A selected item starting with "(" counts as no selection.
            If routerListComboBox Is Nothing OrElse routerListComboBox.SelectedItem Is Nothing OrElse routerListComboBox.SelectedItem.ToString().StartsWith("(") Then MessageBox.Show(Me, "Select router list (CSV) or check 'Use Subnet(s) Instead'.", "Input Missing", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
        End If
        If useSubnet Then
            If subnetTextBox Is Nothing OrElse String.IsNullOrWhiteSpace(subnetTextBox.Text) Then
                MessageBox.Show(Me, "Subnet input is empty. Please provide CIDR(s) or uncheck 'Use Subnet(s) Instead'.", "Input Missing", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            ElseIf Not IsValidSubnet(subnetTextBox.Text) Then
                MessageBox.Show(Me, "One or more subnet inputs are invalid. Please check the format (e.g., 192.168.1.0/24).", "Invalid Subnet", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            End If
        End If

        If scriptListComboBox Is Nothing OrElse scriptListComboBox.SelectedItem Is Nothing OrElse scriptListComboBox.SelectedItem.ToString().StartsWith("(") Then MessageBox.Show(Me, "Select script file.", "Input Missing", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
        If savedCredentials Is Nothing OrElse savedCredentials.Count = 0 Then MessageBox.Show(Me, "Add SSH credentials.", "Input Missing", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return

        Dim concurrencyLimit As Integer = 1
        ' In a single-line If, everything after Then joined by colons belongs to the If, so the
        ' clamp runs only when the control exists. The clamp is required because SemaphoreSlim
        ' throws for a maximum count below 1. Convert.ToInt32 on a Decimal rounds half to even, so
        ' 2.5 becomes 2 and 3.5 becomes 4.
        If concurrencyNumericUpDown IsNot Nothing Then concurrencyLimit = Convert.ToInt32(concurrencyNumericUpDown.Value) : If concurrencyLimit < 1 Then concurrencyLimit = 1
        Dim targetPortsList As List(Of Integer)
        ' Port 22 is used here only when the TextBox itself is missing.
        Dim portsInputString As String = If(portsTextBox IsNot Nothing, portsTextBox.Text, "22") ' Default to 22 if TextBox is somehow null

        targetPortsList = ParsePortString(portsInputString)

        ' Blank input silently falls back to port 22. Non-blank input with no valid port warns the
        ' user and also falls back to 22, and the run goes on.
        If targetPortsList.Count = 0 Then
            If String.IsNullOrWhiteSpace(portsInputString) Then
                ' If TextBox was empty or whitespace, default to 22
                targetPortsList = New List(Of Integer)({22})
                LogMessage("Ports TextBox was empty. Defaulting to port 22.", False, False)
            Else
                MessageBox.Show(Me, $"No valid ports found in input: '{portsInputString}'. Please use comma-separated numbers (1-65535). Defaulting to port 22.", "Invalid Ports", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                targetPortsList = New List(Of Integer)({22})
            End If
        End If

        ' Control states are copied into locals before any task starts, so the background tasks
        ' work from these values and never read the controls.
        Dim currentSaveOutputState As Boolean = If(saveOutputCheckBox IsNot Nothing, saveOutputCheckBox.Checked, False)

        SetUIEnabledState(False, False) : logTextBox.Clear()
        LogMessage($"Starting SSH process with concurrency: {concurrencyLimit}... (Click Stop to Cancel)", False, False)
        If performPing Then LogMessage($"Ping before SSH: ENABLED ({numPingAttempts} attempt(s))", False, False) Else LogMessage("Ping before SSH: DISABLED", False, False)
        If performBuildNewList Then LogMessage($"Build New List: ENABLED (Identifier: '{currentNameIdentifier}', Filename: '{currentNewListName}')", False, False) Else LogMessage("Build New List: DISABLED", False, False)
        LogMessage($"Ports to try: {String.Join(", ", targetPortsList)}", False, False) ' Log the ports being used
        If currentSaveOutputState Then
            If currentSaveCleanMode Then
                LogMessage("Command output saving ENABLED (Clean Mode - raw output only, files will be overwritten).", False, False)
            Else
                LogMessage("Command output saving ENABLED (Detailed Mode - files will be overwritten).", False, False)
            End If
        End If

        Dim scriptFileNameOnly As String
        If scriptListComboBox.SelectedItem IsNot Nothing Then
            scriptFileNameOnly = scriptListComboBox.SelectedItem.ToString()
        Else
            LogMessage("CRITICAL ERROR: No script selected (SelectedItem is Nothing). Aborting.", False, False)
            MessageBox.Show(Me, "Critical error: No script file selected. Please select a script.", "Script Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            SetUIEnabledState(True, False) ' Re-enable UI
            Return
        End If

        Dim fullPathToScriptFile As String = Path.Combine(globalScriptSubfolderPath, scriptFileNameOnly)

        ' The tasks get their own copy of the credentials, so edits to savedCredentials during a
        ' run do not reach them.
        Dim credentialsList As List(Of CredentialInfo) = savedCredentials.ToList()
        ' A new source is made for each run and kept in the cts field so the run can be cancelled
        ' from outside this method. It is disposed and cleared in Finally and at the early abort.
        cts = New CancellationTokenSource() : Dim cancellationToken = cts.Token
        EnsureDirectoryExists(logsSubfolderPath, LOGS_SUBFOLDER_NAME)
        ' The name is stamped to the second, so two runs started in the same second write to the
        ' same runtime log.
        Dim runtimeErrorLogFileNameFull As String = Path.Combine(logsSubfolderPath, $"runtime-{DateTime.Now:yyyy-MM-dd_HH-mm-ss}.log")
        LogMessage($"Runtime command errors will be logged to: {Path.GetFileName(runtimeErrorLogFileNameFull)} (in profile's logs folder)", False, False)

        Dim devicesToProcess As List(Of Tuple(Of String, String)) = Nothing : Dim sourceListForNewList As String = "N/A (Subnet Mode)"
        If useSubnet Then
            LogMessage($"Attempting to generate IPs from subnet input: {subnetTextBox.Text}", False, False)
            devicesToProcess = ParseAndGenerateIPsFromSubnetInput(subnetTextBox.Text)
            If devicesToProcess IsNot Nothing AndAlso devicesToProcess.Count > 0 Then
                LogMessage($"Successfully generated {devicesToProcess.Count} IP(s) from subnet input.", False, False)
            Else
                ' The method does not return here. A Nothing list is caught by the combined check
                ' after the script commands are read.
                LogMessage("CRITICAL ERROR: Failed to generate any IPs from subnet input, input was invalid, or user cancelled due to large CIDR. Aborting.", False, False)
                devicesToProcess = Nothing
            End If
        End If
        Dim routerListSelectedFileName As String = Nothing
        Dim fullRouterListPath As String = Nothing
        If Not useSubnet Then
            If routerListComboBox.SelectedItem Is Nothing Then
                LogMessage("CRITICAL ERROR: No router list selected. Aborting.", False, False)
                MessageBox.Show(Me, "Critical error: No router list selected. Please select a list.", "Router List Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                SetUIEnabledState(True, False)
                Return
            Else
                routerListSelectedFileName = routerListComboBox.SelectedItem.ToString()
                fullRouterListPath = Path.Combine(routerSubfolderPath, routerListSelectedFileName)
                sourceListForNewList = Path.GetFileName(fullRouterListPath)
                LogMessage($"Attempting to read IPs from CSV: {sourceListForNewList} (from profile's router folder)", False, False)
                devicesToProcess = ReadRouterInfoList(fullRouterListPath)
                If devicesToProcess IsNot Nothing AndAlso devicesToProcess.Count > 0 Then
                    LogMessage($"Successfully read {devicesToProcess.Count} IP(s) from CSV.", False, False)
                Else
                    LogMessage($"CRITICAL ERROR: Failed to read any IPs from CSV '{sourceListForNewList}' or file was empty/invalid. Aborting.", False, False)
                    devicesToProcess = Nothing
                End If
            End If
        End If

        ' Load Commands and Validate
        Dim scriptCommands As List(Of String) = ReadScriptCommands(fullPathToScriptFile)

        ' This is the single abort point for both device sources, because the earlier failures
        ' only clear the list. It runs after cts is created, so it also disposes and clears cts
        ' and re-enables the UI.
        If devicesToProcess Is Nothing OrElse devicesToProcess.Count = 0 OrElse scriptCommands Is Nothing OrElse scriptCommands.Count = 0 Then LogMessage($"CRITICAL ERROR: Failed to obtain a valid router/IP list or script commands. Aborting operation.", False, False) : cts?.Dispose() : cts = Nothing : SetUIEnabledState(True, False) : Return

        ' The script line count includes comment and logic lines, not just commands sent to
        ' devices.
        LogMessage($"Loaded {devicesToProcess.Count} target devices, {scriptCommands.Count} script lines (incl. comments/logic), {credentialsList.Count} credentials.", False, False)
        StartProgressTracking(devicesToProcess.Count) : LogMessage("---", False, False)

        Dim failedSshDevices As New ConcurrentBag(Of Tuple(Of String, String)) : Dim failedPingDevices As New ConcurrentBag(Of Tuple(Of String, String)) : Dim newlyIdentifiedDevices As New ConcurrentBag(Of Tuple(Of String, String))
        ' The initial and maximum counts are equal, so every slot starts free.
        Dim concurrencySemaphore As New SemaphoreSlim(concurrencyLimit, concurrencyLimit) : Dim tasks As New List(Of Task)()

        Try
            ' Create Tasks
            For Each device As Tuple(Of String, String) In devicesToProcess
                If cancellationToken.IsCancellationRequested Then Exit For
                ' Each device takes a semaphore slot before its task starts, so at most
                ' concurrencyLimit devices run at once. The semaphore is handed to
                ' ProcessDevice, which must release the slot; otherwise this loop blocks for
                ' good after concurrencyLimit devices. If cancelled while waiting, this throws
                ' OperationCanceledException, and tasks already started are not awaited.
                Await concurrencySemaphore.WaitAsync(cancellationToken)
                ' Passing the token to Task.Run means a task cancelled before it starts never
                ' runs. Task.WhenAll then throws TaskCanceledException, which the
                ' OperationCanceledException handler below catches.
                tasks.Add(Task.Run(Sub() ProcessDevice(device, scriptCommands, credentialsList, targetPortsList,
                                                       failedSshDevices, failedPingDevices, newlyIdentifiedDevices,
                                                       performPing, numPingAttempts, performBuildNewList,
                                                       currentNameIdentifier, runtimeErrorLogFileNameFull,
                                                       currentSaveOutputState, currentSaveCleanMode,
                                                       concurrencySemaphore, cancellationToken), cancellationToken))
            Next

            ' The bags are read only after every started task has finished. An exception thrown
            ' inside a task is rethrown here and reaches the general Exception handler.
            Await Task.WhenAll(tasks) ' Wait for All Operations to Complete

            ' The new router list, from the names found
            If performBuildNewList AndAlso Not cancellationToken.IsCancellationRequested AndAlso newlyIdentifiedDevices.Any() Then
                Dim finalNewListDevicesSorted As List(Of Tuple(Of String, String)) = newlyIdentifiedDevices.OrderBy(Function(t) t.Item1).ToList() : Dim sbNewListCsv As New StringBuilder() : sbNewListCsv.AppendLine("IP,Name") : For Each deviceTuple In finalNewListDevicesSorted : sbNewListCsv.AppendLine($"{deviceTuple.Item1},{QuoteCsvField(deviceTuple.Item2)}") : Next
                Try
                    Dim fullNewListPath As String = Path.Combine(routerSubfolderPath, currentNewListName)
                    EnsureDirectoryExists(routerSubfolderPath, "Routers (for new list)")
                    ' An existing list with the same name is overwritten. Encoding.UTF8 writes a
                    ' byte order mark at the start of the file.
                    File.WriteAllText(fullNewListPath, sbNewListCsv.ToString(), Encoding.UTF8)
                    LogMessage($"SUCCESS: New device list '{currentNewListName}' built with {finalNewListDevicesSorted.Count} entries in '{routerSubfolderPath}' folder (AppData).", False, False)
                    ' The dropdown is refreshed so the new list can be selected for the next run.
                    PopulateRouterListsDropdown()
                Catch ex As Exception
                    ' Only the first line of the exception message is logged.
                    LogMessage($"ERROR: Could not save built device list '{currentNewListName}': {ex.Message.Split(vbCrLf)(0)}", False, False)
                End Try
            ElseIf performBuildNewList AndAlso Not cancellationToken.IsCancellationRequested AndAlso Not newlyIdentifiedDevices.Any() Then
                LogMessage("INFO: Build List was enabled, but no device names were identified from command outputs.", False, False)
            ElseIf performBuildNewList AndAlso cancellationToken.IsCancellationRequested Then
                LogMessage("INFO: Build List was enabled, but process was cancelled before list could be saved.", False, False)
            End If

            ' The failure log, with ping and SSH failures in their own sections
            If Not cancellationToken.IsCancellationRequested Then
                If failedSshDevices.Any() OrElse failedPingDevices.Any() Then
                    Dim currentFailureLogFileNameFull As String = String.Empty
                    Try
                        EnsureDirectoryExists(logsSubfolderPath, logsSubfolderPath)
                        Dim timestampFail = DateTime.Now
                        ' In list mode the list name without its extension is used, so "core.csv"
                        ' gives "<timestamp>_core_failed_devices.log". In subnet mode the fixed
                        ' text "subnet_input" is used.
                        Dim sourceIdentifier As String = If(useSubnet, "subnet_input", Path.GetFileNameWithoutExtension(sourceListForNewList))
                        ' The timestamp comes first so the failure logs sort by time when ordered
                        ' by name.
                        Dim failureLogFileName As String = $"{timestampFail:yyyy-MM-dd_HH-mm-ss}_{sourceIdentifier}_failed_devices.log"
                        currentFailureLogFileNameFull = Path.Combine(logsSubfolderPath, failureLogFileName)

                        Dim sbFailLog As New StringBuilder()
                        sbFailLog.AppendLine($"# Failure Log - Run Ended {timestampFail:G}")
                        If useSubnet Then sbFailLog.AppendLine($"# Subnet Input: {subnetTextBox.Text}") Else sbFailLog.AppendLine($"# Router List: {sourceListForNewList}")
                        sbFailLog.AppendLine($"# Script File: {scriptListComboBox.SelectedItem}")
                        sbFailLog.AppendLine($"# Concurrency: {concurrencyLimit}")
                        sbFailLog.AppendLine($"# Ping before SSH: {performPing} ({If(performPing, numPingAttempts.ToString(), "N/A")} attempt(s))")
                        sbFailLog.AppendLine($"# Total devices with issues: {failedSshDevices.Count + failedPingDevices.Count}")
                        sbFailLog.AppendLine()

                        ' SSH Failed Devices Section
                        If failedSshDevices.Any() Then
                            sbFailLog.AppendLine($"# {failedSshDevices.Count} Device(s) failed all SSH connection attempts (after successful ping or ping skipped):")
                            ' Entries are ordered by the second tuple field, so this listing is
                            ' not in IP order.
                            For Each item In failedSshDevices.OrderBy(Function(r) r.Item2) : sbFailLog.AppendLine($"{item.Item1} - {item.Item2}") : Next
                            sbFailLog.AppendLine()
                        End If

                        ' Ping Failed Devices Section
                        If failedPingDevices.Any() Then
                            sbFailLog.AppendLine($"# {failedPingDevices.Count} Device(s) failed ping attempts:")
                            For Each item In failedPingDevices.OrderBy(Function(r) r.Item2) : sbFailLog.AppendLine($"{item.Item1} - {item.Item2}") : Next
                        End If

                        File.WriteAllText(currentFailureLogFileNameFull, sbFailLog.ToString(), Encoding.UTF8)
                        LogMessage($"--- Failure log created: {failureLogFileName} ({failedSshDevices.Count + failedPingDevices.Count} total issues) in AppData ---", False, False)
                    Catch ex As Exception
                        LogMessage($"ERR: Cannot write failure log '{Path.GetFileName(currentFailureLogFileNameFull)}': {ex.Message.Split(vbCrLf)(0)}", False, False)
                    End Try
                ElseIf Not failedSshDevices.Any() AndAlso Not failedPingDevices.Any() AndAlso totalDevicesToProcess > 0 Then
                    LogMessage("--- All devices attempted. No devices reported with ping or SSH connection failures. ---", False, False)
                ElseIf totalDevicesToProcess = 0 Then
                    LogMessage("--- No devices were processed. ---", False, False)
                End If
            Else
                LogMessage("--- Failure log not written due to cancellation. ---", False, False)
            End If

        Catch ex As OperationCanceledException
            LogMessage($"Operation was cancelled: {ex.Message.Split(vbCrLf)(0)}", False, False)
        Catch ex As Exception
            LogMessage($"FATAL ERROR during concurrent task management: {ex}", False, False)
            MessageBox.Show(Me, $"Unexpected error during SSH process: {ex.Message}", "Critical Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If cancellationToken.IsCancellationRequested Then
                LogMessage("--- Process was also Cancelled By User ---", False, False)
            End If
        Finally
            ' The cancellation state is read before the source is disposed and the field is
            ' cleared.
            Dim wasCancelledOverall As Boolean = If(cts IsNot Nothing, cts.IsCancellationRequested, False) : cts?.Dispose() : cts = Nothing
            ' Invoke throws when the control has no handle, so the update is skipped in that case.
            If statusStrip IsNot Nothing AndAlso statusStrip.IsHandleCreated Then statusStrip.Invoke(New Action(Sub() toolStripStatusLabel.Text = "Global Progress: Idle"))

            If cancellationToken.IsCancellationRequested Then
                LogMessage("--- SSH Process Cancelled by User ---", False, False)
            ElseIf devicesProcessedCount = totalDevicesToProcess AndAlso totalDevicesToProcess > 0 Then
                LogMessage("--- SSH Process Completed ---", False, False)
            ElseIf totalDevicesToProcess = 0 Then
                LogMessage("--- No devices to process ---", False, False)
            Else
                LogMessage("--- SSH Process Finished (some devices may not have been processed if counts mismatch or due to early exit) ---", False, False)
            End If
            ' The progress is reset only after the counts above have been compared.
            ResetProgress() : SetUIEnabledState(True, wasCancelledOverall)
        End Try
    End Sub

    ''' <summary>
    ''' Does one device's whole work before it returns, so the Task.Run that calls it ends with the
    ''' device. Whatever happens, the device's semaphore slot is released once and the device counted.
    ''' </summary>
    Private Sub ProcessDevice(device As Tuple(Of String, String), scriptCommands As List(Of String), credentialsList As List(Of CredentialInfo), targetPortsList As List(Of Integer),
                              failedSshDevices As ConcurrentBag(Of Tuple(Of String, String)), failedPingDevices As ConcurrentBag(Of Tuple(Of String, String)), newlyIdentifiedDevices As ConcurrentBag(Of Tuple(Of String, String)),
                              performPing As Boolean, numPingAttempts As Integer, performBuildNewList As Boolean,
                              currentNameIdentifier As String, runtimeErrorLogFileNameFull As String,
                              currentSaveOutputState As Boolean, currentSaveCleanMode As Boolean,
                              concurrencySemaphore As SemaphoreSlim, cancellationToken As CancellationToken)
        Dim ip As String = device.Item1, deviceName As String = device.Item2
        Try
            If cancellationToken.IsCancellationRequested Then LogMessage($"[{ip}] Skipped: the run was cancelled.", False, True) : Return
            If performPing AndAlso Not IsDeviceAlive(ip, PING_TIMEOUT, numPingAttempts) Then failedPingDevices.Add(device) : Return

            ' Each port in turn, and on each port each credential in turn, until one logs in. A port
            ' that cannot be reached at all is left for the next one.
            Dim client As SshClient = Nothing, connectedPort As Integer, connectedUser As String = Nothing
            For Each port As Integer In targetPortsList
                For Each credential As CredentialInfo In credentialsList
                    If cancellationToken.IsCancellationRequested Then Return
                    LogMessage($"[{ip}] Trying SSH on port {port} as '{credential.Username}'...")
                    Dim attempt As New SshClient(ip, port, credential.Username, credential.Password)
                    attempt.ConnectionInfo.Timeout = TimeSpan.FromSeconds(10)
                    Try
                        attempt.Connect() : client = attempt : connectedPort = port : connectedUser = credential.Username : Exit For
                    Catch ex As SshAuthenticationException
                        attempt.Dispose() : LogMessage($"[{ip}] Login failed on port {port} as '{credential.Username}': {ex.Message}", False, True)
                    Catch ex As Exception
                        attempt.Dispose() : LogMessage($"[{ip}] Connection failed on port {port}: {ex.Message}", False, True) : Exit For
                    End Try
                Next
                If client IsNot Nothing Then Exit For
            Next
            If client Is Nothing Then failedSshDevices.Add(device) : LogMessage($"[{ip}] SSH failed on every port and credential.", True) : Return
            LogMessage($"[{ip}] Connected on port {connectedPort} as '{connectedUser}'.")

            ' Variables belong to this device alone; an IF block runs or is skipped by the output of
            ' the command just before it, up to END_IF.
            Dim variables As New Dictionary(Of String, String)()
            Dim lastOutput As String = String.Empty, skipBlock As Boolean = False
            Dim rawOutput As New StringBuilder(), savedOutput As New StringBuilder()
            If Not currentSaveCleanMode Then savedOutput.AppendLine($"# Device: {deviceName} ({ip}) - Port: {connectedPort} - User: {connectedUser} - {DateTime.Now:yyyy-MM-dd HH:mm:ss}")
            Using client
                For Each scriptLine As String In scriptCommands
                    If cancellationToken.IsCancellationRequested Then LogMessage($"[{ip}] Script stopped: the run was cancelled.", False, True) : Exit For
                    Dim line As String = scriptLine.Trim()
                    If line = "" OrElse line.StartsWith("#") Then Continue For
                    If line.StartsWith("IF_LAST_OUTPUT_", StringComparison.OrdinalIgnoreCase) OrElse line.Equals("END_IF", StringComparison.OrdinalIgnoreCase) Then
                        Dim keyword As String = Nothing, expectedValue As String = Nothing
                        If ParseIfCommand(line, keyword, expectedValue) Then
                            If keyword = "END_IF" Then
                                skipBlock = False
                            Else
                                skipBlock = Not If(keyword = "IF_LAST_OUTPUT_CONTAINS", lastOutput.Contains(expectedValue), String.Equals(lastOutput.Trim(), expectedValue, StringComparison.Ordinal))
                                LogMessage($"[{ip}] {keyword} ""{expectedValue}"": {If(skipBlock, "block skipped", "block runs")}")
                            End If
                        End If
                        Continue For
                    End If
                    If skipBlock Then Continue For
                    Dim varMatch = varDeclarationRegex.Match(line)
                    If varMatch.Success Then variables(varMatch.Groups(1).Value) = varMatch.Groups(2).Value : Continue For
                    Dim commandText As String = varSubstitutionRegex.Replace(line, Function(m)
                                                                                         Dim value As String = Nothing
                                                                                         If variables.TryGetValue(m.Groups(1).Value, value) Then Return value
                                                                                         LogMessage($"[{ip}] Variable '{m.Groups(1).Value}' is not declared; replaced with an empty string.", False, True)
                                                                                         Return String.Empty
                                                                                     End Function)
                    LogMessage($"[{ip}] > {commandText}")
                    Dim commandTime As DateTime = DateTime.Now
                    Try
                        Using command As SshCommand = client.RunCommand(commandText)
                            lastOutput = command.Result
                            If command.ExitStatus <> 0 Then AppendToRuntimeLog(runtimeErrorLogFileNameFull, $"{ip} ({deviceName}) '{commandText}' exited with status {command.ExitStatus}: {command.Error.Trim()}")
                        End Using
                    Catch ex As Exception
                        lastOutput = ex.Message
                        AppendToRuntimeLog(runtimeErrorLogFileNameFull, $"{ip} ({deviceName}) '{commandText}' failed: {ex.Message}")
                    End Try
                    LogMessage($"[{ip}] < {Strings.Left(lastOutput.Trim(), 200)}")
                    rawOutput.Append(lastOutput)
                    If Not currentSaveCleanMode Then savedOutput.AppendLine($"--- [{commandTime:yyyy-MM-dd HH:mm:ss}] {commandText} ---")
                    savedOutput.Append(lastOutput)
                Next
                client.Disconnect()
            End Using

            If currentSaveOutputState Then
                ' The root entry of the output box stands for the profile's device-responses folder.
                Dim outputFolder As String = deviceResponsesSubfolderPath
                Dim selectedSubfolder As Object = Me.Invoke(New Func(Of Object)(Function() outputSubfolderComboBox.SelectedItem))
                If selectedSubfolder IsNot Nothing AndAlso selectedSubfolder.ToString() <> ROOT_OUTPUT_FOLDER_DISPLAY_TEXT Then outputFolder = Path.Combine(outputFolder, selectedSubfolder.ToString())
                EnsureDirectoryExists(outputFolder, "Output folder")
                Dim outputFile As String = Path.Combine(outputFolder, SanitizeFilename($"{deviceName}_{ip}", False, False) & ".txt")
                File.WriteAllText(outputFile, savedOutput.ToString())
                LogMessage($"[{ip}] Output saved to '{outputFile}'.")
            End If

            If performBuildNewList Then
                ' The name is the text after the identifier on the first output line that holds it.
                Dim nameLine As String = rawOutput.ToString().Split({vbCrLf, vbLf}, StringSplitOptions.None).FirstOrDefault(Function(l) l.Contains(currentNameIdentifier))
                If nameLine IsNot Nothing Then
                    Dim foundName As String = nameLine.Substring(nameLine.IndexOf(currentNameIdentifier, StringComparison.Ordinal) + currentNameIdentifier.Length).Trim()
                    newlyIdentifiedDevices.Add(Tuple.Create(ip, foundName)) : LogMessage($"[{ip}] Name identified: '{foundName}'.")
                Else
                    LogMessage($"[{ip}] Name identifier '{currentNameIdentifier}' not found in the output.", False, True)
                End If
            End If
        Catch ex As Exception
            LogMessage($"[{ip}] Error: {ex.Message}", True)
        Finally
            concurrencySemaphore.Release()
            Interlocked.Increment(devicesProcessedCount)
            Try
                Me.Invoke(New Action(AddressOf UpdateOverallProgressSafe))
            Catch ex As Exception
            End Try
        End Try
    End Sub

    Private Async Sub testScriptSingleDeviceButton_Click(sender As Object, e As EventArgs) Handles testScriptSingleDeviceButton.Click
        Dim deviceIp As String = InputBox("IP address of the device to test the selected script on:", "Test Script on One Device", "").Trim()
        If deviceIp = "" Then Return
        If Not System.Net.IPAddress.TryParse(deviceIp, Nothing) Then MessageBox.Show(Me, $"'{deviceIp}' is not a valid IP address.", "Invalid IP", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
        Dim commands As List(Of String) = ReadScriptCommands(Path.Combine(globalScriptSubfolderPath, scriptListComboBox.SelectedItem.ToString()))
        Dim credentialsList As List(Of CredentialInfo) = savedCredentials.ToList(), ports As List(Of Integer) = ParsePortString(portsTextBox.Text)
        Dim performPing As Boolean = pingBeforeSshCheckBox.Checked, numPingAttempts As Integer = Convert.ToInt32(pingAttemptsNumericUpDown.Value)
        Dim runtimeLog As String = Path.Combine(logsSubfolderPath, $"runtime-{DateTime.Now:yyyy-MM-dd_HH-mm-ss}.log")
        Dim failedSsh As New ConcurrentBag(Of Tuple(Of String, String)), failedPing As New ConcurrentBag(Of Tuple(Of String, String))
        LogMessage($"--- Testing script '{scriptListComboBox.SelectedItem}' on {deviceIp} ---")
        testScriptSingleDeviceButton.Enabled = False
        Await Task.Run(Sub() ProcessDevice(Tuple.Create(deviceIp, deviceIp), commands, credentialsList, ports, failedSsh, failedPing, New ConcurrentBag(Of Tuple(Of String, String)),
                                           performPing, numPingAttempts, False, String.Empty, runtimeLog, False, False, New SemaphoreSlim(0, 1), CancellationToken.None))
        LogMessage($"--- Test on {deviceIp} finished: {If(failedPing.Any(), "no answer to ping", If(failedSsh.Any(), "SSH failed on every port and credential", "script run, results above"))} ---")
        UpdateScriptControlsState()
    End Sub

End Class
