Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Net.Cache
Imports System.Net.Http

Partial Public Class Form1

#Region "Credential Types"

    Private Class CredentialInfo
        Public Property Username As String
        Public Property Password As String

        ''' <summary>
        ''' List and combo controls display an item by calling ToString, so a bound CredentialInfo
        ''' shows its Username and never its Password.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Username
        End Function
    End Class

    ''' <summary>
    ''' Holds the user name next to a password string named as encrypted; nothing in this class
    ''' encrypts or decrypts it, so whatever fills EncryptedPassword decides its form.
    ''' </summary>
    Private Class CredentialInfoDTO
        Public Property Username As String
        Public Property EncryptedPassword As String
    End Class

#End Region

#Region "UI Updates"

    ''' <summary>
    ''' Clamps the shared devicesProcessedCount to the bar's Maximum before assigning it, because a
    ''' ToolStripProgressBar throws ArgumentOutOfRangeException when Value is set above Maximum;
    ''' with Maximum 10 and a count of 12 the bar shows 10.
    ''' </summary>
    Private Sub UpdateOverallProgressSafe()
        If overallToolStripProgressBar IsNot Nothing AndAlso Not overallToolStripProgressBar.IsDisposed Then
            ' Make sure we never exceed the max value
            If devicesProcessedCount <= overallToolStripProgressBar.Maximum Then
                overallToolStripProgressBar.Value = devicesProcessedCount
            Else
                ' Cap at Max.
                overallToolStripProgressBar.Value = overallToolStripProgressBar.Maximum
            End If
        End If
    End Sub

#End Region

#Region "Auto-Update Logic"

    ''' <summary>
    ''' Checks for updates by fetching and parsing an XML file from a web server.
    ''' This function is for XML-based updates (.xml file).
    ''' </summary>
    ''' <returns>True if a newer version is available; otherwise, false.</returns>
    Public Function CheckForUpdates() As Boolean
        ' Every failure path ends in False: download and XML-content failures return from their
        ' own handlers, XmlException returns at its catch, and FormatException or any other
        ' exception falls through to the final Return False.
        Try
            ' ProductVersion can carry build metadata after a plus sign, such as "1.2.3+abcdef",
            ' which System.Version cannot parse, so only "1.2.3" is kept; a suffix such as
            ' "1.2.3-beta" is not stripped and makes the Version constructor throw
            ' FormatException.
            Dim currentVersionString As String = Application.ProductVersion
            LogUpdateMessage($"Raw Application.ProductVersion: {currentVersionString}", False, False)

            ' This string will hold the cleaned version for the System.Version constructor
            Dim cleanedVersionStringForParsing As String = currentVersionString

            ' Find the position of the first '+' character, if any
            Dim plusIndex As Integer = currentVersionString.IndexOf("+"c)

            ' If a '+' is found, take the substring before it
            If plusIndex >= 0 Then
                cleanedVersionStringForParsing = currentVersionString.Substring(0, plusIndex)
            End If

            LogUpdateMessage($"Cleaned application version string for parsing: {cleanedVersionStringForParsing}", False, False)

            ' Parse the cleaned version string
            Dim currentVersion As New Version(cleanedVersionStringForParsing)

            LogUpdateMessage($"Current application version parsed as: {currentVersion}", False, False)

            Using client As New WebClient()

                ' --- IMPORTANT: Prevent caching of the update XML file ---
                client.CachePolicy = New RequestCachePolicy(RequestCacheLevel.NoCacheNoStore)
                ' --- End Cache Prevention ---

                Dim xmlContent As String = ""
                Try
                    ' The address comes from application settings, and DownloadString blocks the
                    ' calling thread until the whole document arrives or the request fails.
                    xmlContent = client.DownloadString(My.Settings.UpdateXmlUrl)

                    ' Log raw XML content for debugging
                    LogUpdateMessage($"Raw XML Data Received from {My.Settings.UpdateXmlUrl}:{vbCrLf}{xmlContent}", False, False)

                Catch webEx As WebException
                    LogUpdateMessage($"WebException during DownloadString from {My.Settings.UpdateXmlUrl}: {webEx.Message}", True, False)
                    ' For HTTP error statuses the WebException carries the server's response, so
                    ' its body is logged as well; a failure with no response, such as a DNS or
                    ' connection error, leaves Response as Nothing.
                    If webEx.Response IsNot Nothing Then
                        Try
                            Using reader As New StreamReader(webEx.Response.GetResponseStream())
                                LogUpdateMessage($"Server error response content:{vbCrLf}{reader.ReadToEnd()}", True, False)
                            End Using
                        Catch innerEx As Exception
                            LogUpdateMessage($"Error reading server error response stream: {innerEx.Message}", True, False)
                        End Try
                    End If
                    Return False
                Catch ex As Exception
                    LogUpdateMessage($"Generic Exception during DownloadString from {My.Settings.UpdateXmlUrl}: {ex.Message}", True, False)
                    Return False
                End Try

                ' Basic validation for XML content
                If String.IsNullOrWhiteSpace(xmlContent) Then
                    LogUpdateMessage("Downloaded XML data is empty or null.", True, False)
                    Return False
                End If

                Dim xmlDoc As New Xml.XmlDocument()
                ' Malformed content makes LoadXml throw XmlException, which skips the rest of this
                ' block and is handled by the outer catch.
                xmlDoc.LoadXml(xmlContent)

                ' The absolute paths require a root element named update; version and url must
                ' both be present, while notes and mandatory are optional.
                Dim versionNode As Xml.XmlNode = xmlDoc.SelectSingleNode("/update/version")
                Dim urlNode As Xml.XmlNode = xmlDoc.SelectSingleNode("/update/url")
                Dim notesNode As Xml.XmlNode = xmlDoc.SelectSingleNode("/update/notes")
                Dim mandatoryNode As Xml.XmlNode = xmlDoc.SelectSingleNode("/update/mandatory")

                If versionNode IsNot Nothing AndAlso urlNode IsNot Nothing Then
                    Dim serverVersionString As String = versionNode.InnerText

                    ' Log the exact string from server for debugging
                    LogUpdateMessage($"Extracted InnerText from server version node: '{serverVersionString}'", False, False)

                    ' These fields are shared with CheckForApplicationUpdates and
                    ' DownloadAndInstallUpdate and are set before the comparison, so they hold the
                    ' server's values even when no update is reported. Version compares component
                    ' by component with undefined parts counting as lower than zero, so "1.10"
                    ' beats "1.9" and "1.2.0" beats "1.2".
                    LatestVersionFromServer = New Version(serverVersionString)
                    DownloadUrlFromServer = urlNode.InnerText
                    ReleaseNotesFromServer = If(notesNode IsNot Nothing, notesNode.InnerText.Trim(), "No release notes provided.")
                    ' Boolean.TryParse accepts only "True" or "False" in any letter case, with
                    ' surrounding spaces allowed; text such as "1" or "yes" fails and sets
                    ' IsMandatoryUpdate to False.
                    If mandatoryNode IsNot Nothing Then Boolean.TryParse(mandatoryNode.InnerText, IsMandatoryUpdate)

                    LogUpdateMessage($"Parsed Latest Version from server: {LatestVersionFromServer}", False, False)
                    LogUpdateMessage($"Download URL: {DownloadUrlFromServer}", False, False)
                    LogUpdateMessage($"Mandatory update: {IsMandatoryUpdate}", False, False)

                    ' Compare versions
                    Return (LatestVersionFromServer > currentVersion)
                Else
                    LogUpdateMessage("Error: Could not parse update XML. Key version or url node missing.", True, False)
                    Return False
                End If
            End Using
        Catch xmlEx As Xml.XmlException
            LogUpdateMessage($"XML parsing error: {xmlEx.Message}. Check the raw XML data logged above.", True, False)
            Return False
        Catch ex As FormatException
            LogUpdateMessage($"Version format error: {ex.Message}. Problematic string was likely logged above.", True, False)
        Catch ex As Exception
            LogUpdateMessage($"General error checking for updates: {ex.Message}", True, False)
        End Try
        Return False
    End Function

    'Sub to handle the downloading and installing of the application
    Public Sub DownloadAndInstallUpdate(ownerForm As Form)
        ' The URL is filled only by a CheckForUpdates run that found both the version and url
        ' nodes, so calling this before such a check stops here.
        If String.IsNullOrWhiteSpace(DownloadUrlFromServer) Then
            MessageBox.Show(ownerForm, "Update download URL is not available.", "Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Dim saveFileDialog As New SaveFileDialog()
        Try
            ' LocalPath excludes the query string, so a URL whose path ends in /files/setup.exe
            ' suggests setup.exe; a string that is not an absolute URI throws UriFormatException
            ' and the fixed default name is used instead.
            saveFileDialog.FileName = Path.GetFileName(New Uri(DownloadUrlFromServer).LocalPath)
        Catch ex As UriFormatException
            saveFileDialog.FileName = "update_setup.exe"
            LogUpdateMessage($"Could not parse filename from URL '{DownloadUrlFromServer}': {ex.Message}", False, False)
        End Try

        ' The dialog opens on the first filter entry, so the .exe filter is selected unless the
        ' user changes it.
        saveFileDialog.Filter = "Executable files (*.exe)|*.exe|MSI Installers (*.msi)|*.msi|All files (*.*)|*.*"
        saveFileDialog.Title = "Save Update Installer"

        If saveFileDialog.ShowDialog(ownerForm) = DialogResult.OK Then
            Dim savePath As String = saveFileDialog.FileName

            ' Create and show the progress dialog
            Using updateProgressDialog As New FormUpdateProgress()
                ' ReportProgress throws InvalidOperationException unless WorkerReportsProgress is
                ' True, and CancelAsync does likewise without WorkerSupportsCancellation. Because
                ' the worker is started on the UI thread, ProgressChanged and RunWorkerCompleted
                ' run back on that thread, which lets them touch the dialog and show message
                ' boxes.
                Dim backgroundWorker As New BackgroundWorker With {
                    .WorkerReportsProgress = True,
                    .WorkerSupportsCancellation = True
                }

                ' DoWork runs on a thread-pool thread, so it blocks on each async call with
                ' GetAwaiter().GetResult() and touches no controls directly; it speaks to the UI
                ' only through ReportProgress and its result.
                AddHandler backgroundWorker.DoWork, Sub(bwSender, bwE)
                                                        Dim bw = CType(bwSender, BackgroundWorker)
                                                        Try
                                                            Using httpClient As New HttpClient()
                                                                ' ResponseHeadersRead returns as soon as headers
                                                                ' arrive, so the body is streamed in chunks rather
                                                                ' than buffered whole; EnsureSuccessStatusCode turns
                                                                ' a non-success status, such as 404, into an
                                                                ' HttpRequestException that ends the download.
                                                                Dim response As HttpResponseMessage = httpClient.GetAsync(DownloadUrlFromServer, HttpCompletionOption.ResponseHeadersRead).GetAwaiter().GetResult()
                                                                response.EnsureSuccessStatusCode()

                                                                Dim totalBytes = response.Content.Headers.ContentLength
                                                                Dim totalBytesRead As Long = 0
                                                                Dim buffer(8191) As Byte

                                                                ' FileMode.Create overwrites any existing file at
                                                                ' the chosen path, and FileShare.None keeps other
                                                                ' processes from opening it while it is being
                                                                ' written.
                                                                Using contentStream As Stream = response.Content.ReadAsStreamAsync().GetAwaiter().GetResult(), fileStream As New FileStream(savePath, FileMode.Create, FileAccess.Write, FileShare.None, 8192, True)
                                                                    While True
                                                                        ' Cancellation is polled once per chunk, so after
                                                                        ' Cancel is pressed at most one more read and write
                                                                        ' finish before the loop stops.
                                                                        If bw.CancellationPending Then
                                                                            bwE.Cancel = True
                                                                            Exit While
                                                                        End If
                                                                        ' A read of zero bytes means the response body is
                                                                        ' finished and ends the loop normally.
                                                                        Dim bytesRead As Integer = contentStream.ReadAsync(buffer, 0, buffer.Length).GetAwaiter().GetResult()
                                                                        If bytesRead = 0 Then Exit While
                                                                        fileStream.Write(buffer, 0, bytesRead)
                                                                        totalBytesRead += bytesRead
                                                                        If totalBytes IsNot Nothing Then
                                                                            ' VB's / divides in floating point before CInt
                                                                            ' rounds, so 4,096 of 10,000 bytes gives 40.96 and
                                                                            ' reports 41; without a Content-Length header no
                                                                            ' progress is reported and the bar stays where it
                                                                            ' is.
                                                                            bw.ReportProgress(CInt(100 * totalBytesRead / totalBytes.Value))
                                                                        End If
                                                                    End While
                                                                End Using
                                                            End Using
                                                        Catch ex As Exception
                                                            Throw ' RunWorkerCompleted reports it through bwE.Error
                                                        End Try
                                                    End Sub


                AddHandler backgroundWorker.ProgressChanged, Sub(bwSender, bwE)
                                                                 ' DoWork never passes a UserState, so the cast
                                                                 ' yields Nothing and the dialog shows its own
                                                                 ' percentage text.
                                                                 updateProgressDialog.UpdateProgress(bwE.ProgressPercentage, TryCast(bwE.UserState, String))
                                                             End Sub

                AddHandler backgroundWorker.RunWorkerCompleted, Sub(bwSender, bwE)
                                                                    ' Cancelled reflects bwE.Cancel set in DoWork, so
                                                                    ' only a download stopped by the Cancel button
                                                                    ' deletes the partial file.
                                                                    If bwE.Cancelled Then
                                                                        ' Delete the partially downloaded file
                                                                        TryDeleteFile(savePath)
                                                                    ElseIf bwE.Error IsNot Nothing Then
                                                                        ' bwE.Error holds the exception rethrown from
                                                                        ' DoWork, for example an HttpRequestException from a
                                                                        ' failed status or an IOException from the file
                                                                        ' write.
                                                                        MessageBox.Show(ownerForm, $"Error during update download: {bwE.Error.Message}", "Update Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                                    Else
                                                                        ' Success
                                                                        ' 1. Present clear dialog
                                                                        MessageBox.Show(ownerForm, $"The new version will be installed now. You can copy the installer to another device at this time.{Environment.NewLine}{Environment.NewLine}" &
                                                                            "To run the installer now, close this dialog, stop the app, and launch the installer." &
                                                                            $"{Environment.NewLine}{Environment.NewLine}" &
                                                                            "When the installer completes, click OK to start the new version", "Install Update")
                                                                        ' If the installer fails to start, the error is
                                                                        ' shown and the application keeps running; only a
                                                                        ' successful start reaches Environment.Exit, which
                                                                        ' ends the process without the usual form closing.
                                                                        Try
                                                                            ' 2. Start the installer
                                                                            Dim processInfo As New ProcessStartInfo(savePath) With {
                                                                                .UseShellExecute = True
                                                                            }
                                                                            StartWithShell(processInfo)

                                                                            ' 3. Exit update program
                                                                            Environment.Exit(0)
                                                                        Catch ex As Exception
                                                                            MessageBox.Show(ownerForm, $"Failed to start the installer: {ex.Message}", "Install Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                                        End Try
                                                                    End If
                                                                End Sub

                ' CancelAsync only sets CancellationPending, so the dialog closes at once while
                ' the worker finishes its current chunk, after which RunWorkerCompleted deletes
                ' the file.
                updateProgressDialog.SetCancelAction(Sub() backgroundWorker.CancelAsync())

                ' The worker must start before ShowDialog, because ShowDialog blocks this method
                ' until the dialog closes.
                backgroundWorker.RunWorkerAsync()
                updateProgressDialog.ShowDialog(ownerForm)
            End Using
        Else
            LogUpdateMessage("User cancelled the Save File Dialog for the update.", False, False)
        End If
    End Sub

    ''' <summary>
    ''' Errors are logged and swallowed so cleanup never interrupts the completion handler;
    ''' File.Delete also succeeds silently when the file does not exist.
    ''' </summary>
    Private Sub TryDeleteFile(filePath As String)
        Try
            File.Delete(filePath)
            LogUpdateMessage($"Cleaned up temporary file: {filePath}", False, False)
        Catch ex As Exception
            LogUpdateMessage($"Error deleting temporary file '{filePath}': {ex.Message}", False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Checks for updates and, when a newer version is found, asks the user whether to install it.
    ''' </summary>
    Private Sub CheckForApplicationUpdates()
        ' Callers run this both on the UI thread (the Shown handler) and on background threads
        ' (the menu handlers). Control.Invoke marshals the prompt to the UI thread from a
        ' background thread and runs it directly when already there.
        Try
            If CheckForUpdates() Then
                ' We need to switch back to the UI thread to show a MessageBox
                Invoke(Sub()
                           Dim message As String = $"A new version ({LatestVersionFromServer}) of {APP_NAME} is available." &
                               vbCrLf & vbCrLf &
                               "Release Notes:" & vbCrLf &
                               ReleaseNotesFromServer & vbCrLf & vbCrLf &
                               "Would you like to download and install it now?"
                           ' Invoke is synchronous, so a background caller waits here through this
                           ' prompt and, after Yes, through the whole modal download dialog.
                           Dim result = MessageBox.Show(Me, message, "Update Available", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                           If result = DialogResult.Yes Then
                               ' User chose to update. Start the download and install process.
                               DownloadAndInstallUpdate(Me)
                           Else
                               ' User declined the update.
                               If IsMandatoryUpdate Then
                                   ' A declined mandatory update only produces this warning and a
                                   ' log entry; nothing in this path closes or restricts the
                                   ' application.
                                   MessageBox.Show(Me, "This is a mandatory update. The application may close or not function correctly without it. Please update as soon as possible by restarting the application or using the 'Check for Updates' feature.", "Mandatory Update Required", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                   LogUpdateMessage("User declined mandatory update. Application may exit or be restricted.", False, False)
                               Else
                                   LogUpdateMessage("User declined optional update.", False, False)
                               End If
                           End If
                       End Sub)
            Else
                ' CheckForUpdates returns False both when the version is current and when the
                ' check failed, so only its earlier log entries tell the two apart.
                LogUpdateMessage("Application is up-to-date or update check failed (see logs).", False, False)
            End If
        Catch ex As Exception
            ' Besides the update logic, this also catches exceptions from Invoke itself, such as
            ' when the form's handle no longer exists.
            LogUpdateMessage($"Error in CheckForApplicationUpdates task: {ex.Message}", True, False)
        End Try
    End Sub

    ' Handles the click event for "Check for Updates..."
    Private Sub ToolStripMenuItemCheckForUpdates_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemCheckForUpdates.Click
        Dim itemThatWasClicked As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)

        If itemThatWasClicked IsNot Nothing Then
            ' The item stays disabled until the background check finishes, which keeps two checks
            ' from running at the same time.
            itemThatWasClicked.Enabled = False ' Disable this specific menu item
        End If

        LogMessage("Manual update check initiated by user...", False, False)
        ' Run the check in the background so the UI doesn't freeze
        Task.Run(Sub()
                     ' CheckForApplicationUpdates handles its own exceptions, so execution always
                     ' reaches the re-enable step, whether or not the check succeeded.
                     CheckForApplicationUpdates()
                     If itemThatWasClicked IsNot Nothing Then
                         ' Menu items belong to the UI thread, so re-enabling is marshalled
                         ' through Invoke rather than done on the task's pool thread.
                         Invoke(Sub() itemThatWasClicked.Enabled = True)
                     End If
                 End Sub)
    End Sub

#End Region

End Class
