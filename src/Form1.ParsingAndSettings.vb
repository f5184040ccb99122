' Partial Form1 code that locks and unlocks the UI around a run, turns port and subnet text into
' target lists, reads router-list and script files, and parses the script's IF/END_IF lines. It
' also appends timestamped runtime log lines, quotes CSV fields and restores saved control values
' from My.Settings. ParseAndGenerateIPsFromSubnetInput calls GetIPsFromCIDRString once per
' comma-separated block. Its result has the same (address, name) tuple shape that
' ReadRouterInfoList returns, so either can feed a run. Errors are mostly logged through
' LogMessage instead of thrown, and failure is signalled by Nothing or by an empty or placeholder
' result.
Imports System.Text ' Required for Encoding
Imports System.IO          ' For File and Directory operations

Partial Public Class Form1

    Private Sub SetUIEnabledState(enabled As Boolean, Optional operationCancelled As Boolean = False)
        ' Callers on worker threads are marshalled to the UI thread with a synchronous Invoke, so
        ' the method can be called from any thread and only touches controls on the thread that
        ' owns them.
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Sub() SetUIEnabledState(enabled, operationCancelled)))
            Return
        End If

        ' Determine the state for the Stop/Cancel button.
        ' It should only be enabled if the UI is disabled (an operation is running) and it hasn't been cancelled yet.
        If runButton IsNot Nothing Then runButton.Enabled = enabled
        ' Example: SetUIEnabledState(False) leaves Run off and Stop on; SetUIEnabledState(False,
        ' True) turns both off, so a cancel cannot be requested twice.
        If stopButton IsNot Nothing Then stopButton.Enabled = (Not enabled) AndAlso (Not operationCancelled)

        ' A generic list of all other UI controls that need to be enabled/disabled during an operation.
        Dim commonControls As New List(Of Control())

        ' Group interactive controls by their logical panel
        Dim networkGroup = New Control() {networkComboBox, createNetworkButton, deleteNetworkButton, newNetworkNameTextBox}
        ' Null entries are tolerated in every group because the loop below checks each control
        ' before setting Enabled.
        Dim routerListGroup = New Control() {routerListComboBox, createListButton, editListButton, deleteListButton, refreshListsButton}
        Dim scriptGroup = New Control() {scriptListComboBox, createScriptButton, editScriptButton, deleteScriptButton, testScriptSingleDeviceButton, askAiButton, setApiKeyButton, scriptHelpButton}
        Dim networkTargetGroup = New Control() {useSubnetCheckBox, subnetTextBox}
        Dim executionGroup = New Control() {portsTextBox, concurrencyNumericUpDown, pingBeforeSshCheckBox, pingAttemptsNumericUpDown, LabelPingAttempts}
        Dim outputGroup = New Control() {saveOutputCheckBox, cleanOutputCheckBox, outputSubfolderComboBox, newSubfolderNameTextBox, createOutputSubfolderButton, Label9, showDeviceResponsesButton}
        Dim listGenGroup = New Control() {buildListCheckBox, nameIdentifierTextBox, newListNameTextBox, Label7, Label8}
        Dim credentialsGroup = New Control() {addCredentialButton, removeCredentialButton, credentialsListBox, usernameTextBox, passwordTextBox, Label3, Label4}
        Dim logsGroup = New Control() {showLogsButton}

        ' Add all groups to the common list
        commonControls.Add(networkGroup)
        commonControls.Add(routerListGroup)
        commonControls.Add(scriptGroup)
        commonControls.Add(networkTargetGroup)
        commonControls.Add(executionGroup)
        commonControls.Add(outputGroup)
        commonControls.Add(listGenGroup)
        commonControls.Add(credentialsGroup)
        commonControls.Add(logsGroup)

        ' Apply the enabled/disabled state to all grouped controls
        For Each group In commonControls
            For Each ctrl In group
                If ctrl IsNot Nothing Then ctrl.Enabled = enabled
            Next
        Next

        ' When re-enabling, apply the correct logic for panels where all controls should NOT be
        ' shown as enabled. This ensures consistency if a run is cancelled.
        If enabled Then
            ' Ensure panels with specific sub-control logic are correctly updated
            UpdateUIForSubnetMode(useSubnetCheckBox, EventArgs.Empty)
            UpdatePingControlsState(pingBeforeSshCheckBox, EventArgs.Empty)
            UpdateOutputSubfolderControlsState() ' This handles the logic for its sub-controls
            UpdateUIForBuildListMode(buildListCheckBox, EventArgs.Empty)
            UpdateNetworkControlsState()
            UpdateListControlsState()
            UpdateScriptControlsState()
        End If

        ' Manually handle controls that need to be hidden/shown rather than enabled/disabled.
        If overallToolStripProgressBar IsNot Nothing AndAlso Not overallToolStripProgressBar.IsDisposed Then
            ' The progress bar and estimated-time label are shown only while the UI is disabled,
            ' that is, while an operation is running. The IsDisposed checks let this run during
            ' form teardown.
            overallToolStripProgressBar.Visible = Not enabled
        End If
        If etrToolStripLabel IsNot Nothing AndAlso Not etrToolStripLabel.IsDisposed Then
            etrToolStripLabel.Visible = Not enabled
        End If

        ' Finally, update the run button's state based on current selections.
        ' We only do this if we are enabling the UI (i.e., not in the middle of disabling it).
        If enabled Then
            ' Run last so it can override the plain runButton.Enabled = enabled set above with a
            ' decision based on the current selections.
            UpdateRunButtonState()
        End If
    End Sub

    ' Parses a comma-separated port list; defaults to 22
    Private Function ParsePortString(ByVal portString As String) As List(Of Integer)
        ' Example: "22, 2222,abc,22,0,70000" gives [22, 2222]. Input order is kept, repeats are
        ' dropped, and text that is not a number or falls outside 1 to 65535 is ignored.
        LogMessage($"ParsePortString called with: {portString}", False, False)
        Dim ports As New List(Of Integer)()
        If String.IsNullOrWhiteSpace(portString) Then
            ports.Add(22)
            Return ports
        End If
        Dim parts As String() = portString.Split(","c)
        For Each part As String In parts
            Dim port As Integer
            If Integer.TryParse(part.Trim(), port) Then
                If port > 0 AndAlso port <= 65535 AndAlso Not ports.Contains(port) Then
                    ports.Add(port)
                End If
            End If
        Next
        ' If no entry survives, such as "abc" or "0", the result falls back to port 22, so callers
        ' always get at least one port.
        If ports.Count = 0 Then ports.Add(22)
        Return ports
    End Function

    ' Parses the subnet input string (comma-separated CIDR blocks)
    Private Function ParseAndGenerateIPsFromSubnetInput(ByVal subnetInputString As String) As List(Of Tuple(Of String, String))
        LogMessage($"ParseAndGenerateIPsFromSubnetInput: Processing input '{subnetInputString}'.", False, False)
        Dim allGeneratedIPs As New List(Of Tuple(Of String, String))
        Dim individualSubnetInputs As String() = subnetInputString.Split(","c)

        For Each singleSubnetInput As String In individualSubnetInputs
            Dim trimmedSingleSubnet As String = singleSubnetInput.Trim()
            If String.IsNullOrWhiteSpace(trimmedSingleSubnet) Then Continue For
            Dim currentSubnetIPs As List(Of String)
            Try
                Dim subnetParts As String() = trimmedSingleSubnet.Split("/"c)
                Dim prefixLength As Integer
                If subnetParts.Length = 2 AndAlso Integer.TryParse(subnetParts(1), prefixLength) Then
                    ' Prefixes 0 through 8 trigger a confirmation. GetIPsFromCIDRString separately
                    ' stops generating once prefixes under 16 pass 65536 addresses.
                    If prefixLength <= 8 AndAlso prefixLength >= 0 Then
                        If MessageBox.Show($"The CIDR block '{trimmedSingleSubnet}' (/{prefixLength}) represents a very large IP range. Processing may take a very long time. Are you sure you want to continue?",
                                           "Large IP Range Warning",
                                           MessageBoxButtons.YesNo,
                                           MessageBoxIcon.Warning) = DialogResult.No Then
                            LogMessage($"User cancelled operation due to large CIDR warning for: {trimmedSingleSubnet}", False, False)
                            ' Answering No abandons the whole input, including blocks already
                            ' expanded, and returns Nothing. Callers must treat Nothing as "do not
                            ' run".
                            Return Nothing
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Only the first line of the exception message is logged. Parsing still continues
                ' below, because GetIPsFromCIDRString does its own validation.
                LogMessage($"Error during CIDR prefix check for '{trimmedSingleSubnet}': {ex.Message.Split(vbCrLf)(0)}", False, False)
            End Try

            LogMessage($"Parsing CIDR: {trimmedSingleSubnet}", False, False)
            currentSubnetIPs = GetIPsFromCIDRString(trimmedSingleSubnet)
            If currentSubnetIPs IsNot Nothing AndAlso currentSubnetIPs.Any() Then
                For Each ipStr As String In currentSubnetIPs
                    ' Each address is used as both the target and the device name. This matches
                    ' the (IP, name) pairs produced by ReadRouterInfoList.
                    allGeneratedIPs.Add(Tuple.Create(ipStr, ipStr))
                Next
                LogMessage($"Generated {currentSubnetIPs.Count} IPs from {trimmedSingleSubnet}.", False, False)
            Else
                LogMessage($"WARN: No IPs generated or error parsing CIDR: {trimmedSingleSubnet}. It will be skipped.", False, False)
            End If
        Next
        If allGeneratedIPs.Count = 0 Then
            LogMessage("ERROR: No valid IPs generated from any subnet input.", False, False)
            ' Returns Nothing rather than an empty list, the same signal as a user cancel.
            Return Nothing
        End If
        Return allGeneratedIPs
    End Function

    ' Helper function to get IPs from a SINGLE CIDR string
    Private Function GetIPsFromCIDRString(ByVal cidr As String) As List(Of String)
        Dim ips As New List(Of String)()
        Try
            Dim parts As String() = cidr.Split("/"c)
            ' Each validation failure logs a specific reason and returns Nothing, which the caller
            ' reports as a skipped block.
            If parts.Length <> 2 Then LogMessage($"ERROR: Invalid CIDR format '{cidr}'. Expected IP/Prefix (e.g., 192.168.1.0/24).", False, False) : Return Nothing
            Dim strIp As String = parts(0), prefixLength As Integer
            If Not Integer.TryParse(parts(1), prefixLength) OrElse prefixLength < 0 OrElse prefixLength > 32 Then LogMessage($"ERROR: Invalid prefix length in CIDR '{cidr}'. Must be 0-32.", False, False) : Return Nothing
            Dim startIp As System.Net.IPAddress = Nothing
            If Not System.Net.IPAddress.TryParse(strIp, startIp) Then LogMessage($"ERROR: Invalid IP address in CIDR '{cidr}'.", False, False) : Return Nothing
            ' IPv6 addresses pass TryParse but are rejected here, because the arithmetic below
            ' packs exactly four bytes into a UInteger.
            If startIp.AddressFamily <> System.Net.Sockets.AddressFamily.InterNetwork Then LogMessage($"ERROR: Only IPv4 subnets are supported. CIDR: '{cidr}'.", False, False) : Return Nothing
            Dim addrBytes As Byte() = startIp.GetAddressBytes()
            ' The four address bytes are combined big-endian into one 32-bit number so that the
            ' network range can be walked with simple increments.
            Dim ipAsInt As UInteger = (CUInt(addrBytes(0)) << 24) Or (CUInt(addrBytes(1)) << 16) Or (CUInt(addrBytes(2)) << 8) Or CUInt(addrBytes(3))
            ' Prefix 0 is special-cased because shift counts on a 32-bit value are taken modulo
            ' 32. Shifting by 32 would leave the mask all ones instead of all zeros.
            Dim mask As UInteger = If(prefixLength = 0, 0UI, &HFFFFFFFFUI << (32 - prefixLength))
            Dim networkAddressInt As UInteger = ipAsInt And mask : Dim broadcastAddressInt As UInteger = networkAddressInt Or (Not mask)
            If prefixLength = 0 Then broadcastAddressInt = UInteger.MaxValue
            For ipNumeric As UInteger = networkAddressInt To broadcastAddressInt
                ' The number is split back into bytes in the same big-endian order it was built
                ' in, so IPAddress formats it as dotted-quad text.
                Dim newAddrBytes = New Byte(3) {} : newAddrBytes(0) = CByte((ipNumeric >> 24) And &HFFUI) : newAddrBytes(1) = CByte((ipNumeric >> 16) And &HFFUI) : newAddrBytes(2) = CByte((ipNumeric >> 8) And &HFFUI) : newAddrBytes(3) = CByte(ipNumeric And &HFFUI)
                ips.Add(New System.Net.IPAddress(newAddrBytes).ToString())
                ' The cap applies only to prefixes shorter than 16. A /16 yields its full 65536
                ' addresses, while larger ranges are cut off after passing that count.
                If ips.Count > 65536 AndAlso prefixLength < 16 Then LogMessage($"WARN: CIDR {cidr} is very large. Stopping IP generation at 65536 IPs to prevent excessive memory/time.", False, False) : Exit For
                If ipNumeric = UInteger.MaxValue Then Exit For
            Next
            Return ips
        Catch ex As Exception
            LogMessage($"ERROR: Exception while parsing CIDR '{cidr}': {ex.Message}", False, False) : Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only the shape is checked: address/prefix with a parsable address and a prefix of 0 to 32.
    ''' The IPv4-only rule is enforced later by GetIPsFromCIDRString.
    ''' </summary>
    Private Function IsValidSubnetSingle(ByVal subnet As String) As Boolean
        If String.IsNullOrWhiteSpace(subnet) Then Return False
        Try
            Dim parts As String() = subnet.Split("/"c)
            If parts.Length <> 2 Then Return False
            Dim ipPart As String = parts(0), prefixPart As String = parts(1)
            Dim parsedAddress As System.Net.IPAddress = Nothing
            If Not System.Net.IPAddress.TryParse(ipPart, parsedAddress) Then Return False
            Dim prefix As Integer
            If Not Integer.TryParse(prefixPart, prefix) Then Return False
            Return prefix >= 0 AndAlso prefix <= 32
        Catch
            Return False
        End Try
    End Function

    Private Function ReadRouterInfoList(ByVal filePath As String) As List(Of Tuple(Of String, String))
        LogMessage($"ReadRouterInfoList called for: {filePath}", False, False)
        Dim routerInfo As New List(Of Tuple(Of String, String))()
        Try
            If File.Exists(filePath) Then
                For Each line As String In File.ReadAllLines(filePath)
                    ' Blank lines and lines whose trimmed text starts with # are treated as
                    ' comments. Each remaining line is read as ip[,name], and any further columns
                    ' are ignored.
                    If Not String.IsNullOrWhiteSpace(line) AndAlso Not line.Trim().StartsWith("#") Then
                        Dim parts() As String = line.Split(","c)
                        If parts.Length > 0 AndAlso Not String.IsNullOrWhiteSpace(parts(0)) Then
                            Dim ipString As String = parts(0).Trim()
                            Dim name As String = If(parts.Length > 1, parts(1).Trim(), $"Device_{ipString.Replace(".", "_")}")
                            Dim parsedIp As System.Net.IPAddress = Nothing
                            If System.Net.IPAddress.TryParse(ipString, parsedIp) Then
                                routerInfo.Add(Tuple.Create(ipString, name))
                            Else
                                ' Lines whose first column is not a valid IPv4 or IPv6 address are
                                ' logged and skipped, so one bad line does not reject the file.
                                LogMessage($"ReadRouterInfoList: Invalid IP '{ipString}' in file '{filePath}'. Skipping line.", False, True)
                            End If
                        End If
                    End If
                Next
                LogMessage($"ReadRouterInfoList: Read {routerInfo.Count} valid IP(s) from {Path.GetFileName(filePath)}", False, False)
            Else
                LogMessage($"ReadRouterInfoList: File not found '{filePath}', returning empty list.", False, True)
            End If
        Catch ex As Exception
            LogMessage($"ReadRouterInfoList: Error reading CSV '{filePath}': {ex.Message}", True, False)
        End Try
        ' The list is created up front and returned on every path. A missing or unreadable file
        ' gives an empty list, never Nothing.
        Return routerInfo
    End Function

    Private Function ReadScriptCommands(ByVal filePath As String) As List(Of String)
        LogMessage($"ReadScriptCommands called for: {filePath}", False, False) : Dim commands As New List(Of String)()
        If File.Exists(filePath) Then
            ' Lines are kept verbatim, including blank lines and surrounding spaces.
            ' Interpretation, such as IF lines through ParseIfCommand, is left to the caller.
            commands.AddRange(File.ReadAllLines(filePath)) : LogMessage($"ReadScriptCommands: Read {commands.Count} lines from script {Path.GetFileName(filePath)}", False, False)
        Else
            ' A missing file yields a single placeholder line instead of an empty list, so a run
            ' shows the marker text rather than silently sending nothing.
            LogMessage($"ReadScriptCommands: Script file not found '{filePath}', returning empty command list.", False, True) : commands.Add("! SCRIPT FILE NOT FOUND")
        End If
        Return commands
    End Function

    Private Sub AppendToRuntimeLog(ByVal filePath As String, ByVal message As String)
        Try
            ' Each entry gets a local-time prefix such as "[2000-01-31 13:05:09] " and a CRLF
            ' ending, and is written as UTF-8. Write failures are logged and not rethrown.
            File.AppendAllText(filePath, $"[{DateTime.Now:yyyy-MM-dd HH:mm:ss}] {message}{vbCrLf}", Encoding.UTF8)
        Catch ex As Exception
            LogMessage($"ERROR appending to runtime log '{filePath}': {ex.Message}", True, False)
        End Try
    End Sub

    Private Function ParseIfCommand(ByVal commandLine As String, ByRef outKeyword As String, ByRef outExpectedValue As String) As Boolean
        ' Both out values are cleared first, so a False result always leaves them empty.
        outKeyword = String.Empty : outExpectedValue = String.Empty : Dim lineTrimmed As String = commandLine.Trim()
        ' END_IF must be the whole trimmed line, matched case-insensitively. "END_IF now" falls
        ' through and is rejected below because its first word is not an IF keyword.
        If lineTrimmed.Equals("END_IF", StringComparison.OrdinalIgnoreCase) Then
            outKeyword = "END_IF"
            LogMessage($"ParseIfCommand: Parsed: Keyword='{outKeyword}' from '{commandLine}'", False, False)
            Return True
        End If
        Dim firstSpaceIndex As Integer = lineTrimmed.IndexOf(" "c)
        If firstSpaceIndex = -1 Then
            LogMessage($"ParseIfCommand: Invalid IF command format (no space after keyword or not END_IF): {commandLine}", False, True)
            Return False
        End If
        ' Keywords are upper-cased, so "if_last_output_contains" is accepted as well.
        Dim command As String = lineTrimmed.Substring(0, firstSpaceIndex).ToUpperInvariant()
        Dim argumentsString As String = lineTrimmed.Substring(firstSpaceIndex + 1).Trim()
        If command = "IF_LAST_OUTPUT_CONTAINS" OrElse command = "IF_LAST_OUTPUT_EQUALS" Then
            ' Example: IF_LAST_OUTPUT_CONTAINS "up up" gives the keyword and the value up up. The
            ' outer quotes are stripped, but inner quotes are not unescaped. A lone quote mark has
            ' length 1 and is rejected, and "" gives an empty value.
            If argumentsString.StartsWith("""") AndAlso argumentsString.EndsWith("""") AndAlso argumentsString.Length >= 2 Then
                outKeyword = command
                outExpectedValue = argumentsString.Substring(1, argumentsString.Length - 2)
                LogMessage($"ParseIfCommand: Parsed: Keyword='{outKeyword}', Value='{outExpectedValue}' from '{commandLine}'", False, False)
                Return True
            Else
                LogMessage($"ParseIfCommand: IF command '{commandLine}' is missing correctly quoted value part.", False, True)
                Return False
            End If
        Else
            LogMessage($"ParseIfCommand: Did not recognize as valid IF/END_IF: {commandLine}", False, True)
            Return False
        End If
    End Function

    Private Function QuoteCsvField(ByVal [field] As String) As String
        If [field] Is Nothing Then Return String.Empty
        ' Fields with a comma, a quote or any line break are wrapped in quotes with embedded
        ' quotes doubled. For example, a"b,c becomes "a""b,c". Other fields pass through
        ' unchanged, and Nothing becomes an empty field.
        If [field].Contains(",") OrElse [field].Contains("""") OrElse [field].Contains(vbCrLf) OrElse [field].Contains(vbLf) OrElse [field].Contains(vbCr) Then
            Return """" & [field].Replace("""", """""") & """"
        End If
        Return [field]
    End Function

    Private Sub LoadApplicationSettings()
        LogMessage("Loading application settings...", False, False)
        ' Each setting is loaded in its own Try, so a missing or mistyped setting only leaves that
        ' one control at its current value, and loading continues.
        Try
            useSubnetCheckBox.Checked = My.Settings.LastUseSubnetState
            LogMessage($"Loaded LastUseSubnetState: {useSubnetCheckBox.Checked}", False, False)
        Catch ex As Exception
            LogMessage($"Error loading LastUseSubnetState: {ex.Message}. Using default.", False, True)
        End Try
        Try
            saveOutputCheckBox.Checked = My.Settings.LastSaveOutputState
            LogMessage($"Loaded LastSaveOutputState: {saveOutputCheckBox.Checked}", False, False)
        Catch ex As Exception
            LogMessage($"Error loading LastSaveOutputState: {ex.Message}. Using default.", False, True)
        End Try
        Try
            subnetTextBox.Text = My.Settings.LastSubnetText
            LogMessage($"Loaded LastSubnetText: '{subnetTextBox.Text}'", False, False)
        Catch ex As Exception
            LogMessage($"Error loading LastSubnetText: {ex.Message}. Using default.", False, True)
        End Try
        Try
            nameIdentifierTextBox.Text = My.Settings.LastNameIdentifierText
            LogMessage($"Loaded LastNameIdentifierText: '{nameIdentifierTextBox.Text}'", False, False)
        Catch ex As Exception
            LogMessage($"Error loading LastNameIdentifierText: {ex.Message}. Using default.", False, True)
        End Try

        ' The router and script list selections are only logged here. Nothing in this method
        ' applies them to a control.
        LogMessage($"Attempting to load LastRouterListSelection: '{My.Settings.LastRouterListSelection}' (will be used by PopulateRouterListsDropdown)", False, False)
        LogMessage($"Attempting to load LastScriptListSelection: '{My.Settings.LastScriptListSelection}' (will be used by PopulateScriptListDropdown)", False, False)

        Try
            portsTextBox.Text = My.Settings.LastPortsText
            LogMessage($"Loaded LastPortsText: '{portsTextBox.Text}'", False, False)
        Catch ex As Exception
            LogMessage($"Error loading LastPortsText: {ex.Message}. Using default.", False, True)
        End Try
        Try
            Dim concurrencyValue As Decimal = My.Settings.LastConcurrencyValue
            ' The range check comes first because assigning a NumericUpDown value outside Minimum
            ' to Maximum throws. Out-of-range saved values fall back to 10.
            If concurrencyValue >= concurrencyNumericUpDown.Minimum AndAlso concurrencyValue <= concurrencyNumericUpDown.Maximum Then
                concurrencyNumericUpDown.Value = concurrencyValue
                LogMessage($"Loaded LastConcurrencyValue: {concurrencyNumericUpDown.Value}", False, False)
            Else
                concurrencyNumericUpDown.Value = 10
                LogMessage($"LastConcurrencyValue '{My.Settings.LastConcurrencyValue}' out of range. Defaulted to {concurrencyNumericUpDown.Value}", False, False)
            End If
        Catch ex As Exception
            LogMessage($"Error loading LastConcurrencyValue: {ex.Message}. Using default 10.", False, True)
            concurrencyNumericUpDown.Value = 10
        End Try
        Try
            Dim pingAttemptsValue As Integer = My.Settings.LastPingAttempts
            ' Same guard as for concurrency, with 1 as the fallback ping attempt count.
            If pingAttemptsValue >= pingAttemptsNumericUpDown.Minimum AndAlso pingAttemptsValue <= pingAttemptsNumericUpDown.Maximum Then
                pingAttemptsNumericUpDown.Value = pingAttemptsValue
                LogMessage($"Loaded LastPingAttempts: {pingAttemptsNumericUpDown.Value}", False, False)
            Else
                pingAttemptsNumericUpDown.Value = 1
                LogMessage($"LastPingAttempts '{My.Settings.LastPingAttempts}' out of range. Defaulted to {pingAttemptsNumericUpDown.Value}", False, False)
            End If
        Catch ex As Exception
            LogMessage($"Error loading LastPingAttempts: {ex.Message}. Using default 1.", False, True)
            pingAttemptsNumericUpDown.Value = 1
        End Try
        Try
            pingBeforeSshCheckBox.Checked = My.Settings.LastPingBeforeSshState
            LogMessage($"Loaded LastPingBeforeSshState: {pingBeforeSshCheckBox.Checked}", False, False)
        Catch ex As Exception
            LogMessage($"Error loading LastPingBeforeSshState: {ex.Message}. Using default.", False, True)
        End Try
        Try
            buildListCheckBox.Checked = My.Settings.LastBuildListState
            LogMessage($"Loaded LastBuildListState: {buildListCheckBox.Checked}", False, False)
        Catch ex As Exception
            LogMessage($"Error loading LastBuildListState: {ex.Message}. Using default.", False, True)
        End Try
        Try
            newListNameTextBox.Text = My.Settings.LastNewListNameText
            LogMessage($"Loaded LastNewListNameText: '{newListNameTextBox.Text}'", False, False)
        Catch ex As Exception
            LogMessage($"Error loading LastNewListNameText: {ex.Message}. Using default.", False, True)
        End Try
        Try
            cleanOutputCheckBox.Checked = My.Settings.LastCleanOutputState
            LogMessage($"Loaded LastCleanOutputState: {cleanOutputCheckBox.Checked}", False, False)
        Catch ex As Exception
            LogMessage($"Error loading LastCleanOutputState: {ex.Message}. Using default.", False, True)
        End Try

        ' The setting is only read here; a subfolder the profile does not hold leaves the selection.
        If outputSubfolderComboBox IsNot Nothing AndAlso outputSubfolderComboBox.Items.Contains(My.Settings.LastOutputSubfolder) Then
            outputSubfolderComboBox.SelectedItem = My.Settings.LastOutputSubfolder
            LogMessage($"Loaded LastOutputSubfolder: '{My.Settings.LastOutputSubfolder}'", False, False)
        Else
            LogMessage($"LastOutputSubfolder '{My.Settings.LastOutputSubfolder}' not found. Using default.", False, False)
        End If

        LogMessage("Application settings loading finished.", False, False)
    End Sub

End Class
