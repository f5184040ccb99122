Imports System.Net
Imports System.Threading

Public Class UpdateTests

    <Fact>
    Public Sub HelpCheckForUpdatesOffersANewerVersionWithItsNotes()
        Using app As New TestApp()
            Ui.Run(Sub()
                       TestApp.Settings("UpdateXmlUrl") = TestApp.UpdateFeedUrl
                       ' Both prompts are declined, so no download starts; the wait on the log
                       ' line makes sure the whole check, including the mandatory notice, has
                       ' finished before the shared values below are read.
                       Using New DialogAnswers("Update Available|No", "Mandatory Update Required|OK")
                           app.Form.ToolStripMenuItemCheckForUpdates.PerformClick()
                           Ui.WaitFor(Function() app.Log.Contains("User declined mandatory update"))
                       End Using
                       ' The feed's version 99.0.0 is newer than the running one, which is why the
                       ' offer and the mandatory notice appear at all.
                       Assert.Equal(New Version(99, 0, 0), Form1.LatestVersionFromServer)
                       Assert.Equal("Faster runs", Form1.ReleaseNotesFromServer)
                       Assert.True(Form1.IsMandatoryUpdate)
                   End Sub)
        End Using
    End Sub

    ''' <summary>
    ''' Serves one feed text on 127.0.0.1 while the check runs, and returns what the check said.
    ''' </summary>
    Private Shared Function CheckAgainst(app As TestApp, feed As String) As Boolean
        ' Every call binds the same fixed port, so calls must run one after another, each
        ' disposing its listener before the next starts.
        Using listener As New HttpListener()
            listener.Prefixes.Add("http://127.0.0.1:8779/")
            listener.Start()
            ' The task serves exactly one request; GetContext blocks until the check connects,
            ' then answers with the feed text whatever path was asked for.
            Dim server = Tasks.Task.Run(Sub()
                                            Dim context = listener.GetContext()
                                            Dim body = Text.Encoding.UTF8.GetBytes(feed)
                                            context.Response.OutputStream.Write(body, 0, body.Length)
                                            context.Response.Close()
                                        End Sub)
            ' The listener prefix matches any path under the root, so the "update.xml" part only
            ' has to point inside it.
            TestApp.Settings("UpdateXmlUrl") = "http://127.0.0.1:8779/update.xml"
            Dim found As Boolean = app.Form.CheckForUpdates()
            ' Joining the server task keeps the listener alive until the response is sent, and
            ' lets any server exception surface in the test.
            server.Wait()
            Return found
        End Using
    End Function

    <Fact>
    Public Sub AnEqualOrOlderVersionOrABrokenFeedOffersNothing()
        Using app As New TestApp()
            Ui.Run(Sub()
                       ' ProductVersion can carry a suffix after "+", so only the part before it
                       ' is kept, which New Version can parse and which equals the running
                       ' version, so nothing newer is offered.
                       Dim current As String = Application.ProductVersion.Split("+"c)(0)
                       Assert.False(CheckAgainst(app, $"<update><version>{current}</version><url>http://127.0.0.1:8779/s.exe</url></update>"))
                       ' New Version(current) gives the form the log uses, so the check must have
                       ' parsed the served version before rejecting it.
                       Assert.Contains($"Parsed Latest Version from server: {New Version(current)}", app.Log)
                       Assert.False(CheckAgainst(app, "<update><version>0.0.1</version><url>http://127.0.0.1:8779/s.exe</url></update>"))
                       Assert.Contains("Parsed Latest Version from server: 0.0.1", app.Log)
                       Assert.False(CheckAgainst(app, "<update><version>99.0</version></update>"))
                       Assert.False(CheckAgainst(app, "<update><url>http://127.0.0.1:8779/s.exe</url></update>"))
                       ' Split yields one more piece than there are matches, so a result of 3
                       ' pieces means the missing-node message appeared exactly twice, once for
                       ' each of the two feeds above.
                       Assert.Equal(2, app.Log.Split({"Key version or url node missing"}, StringSplitOptions.None).Length - 1)
                       Assert.False(CheckAgainst(app, "this is not a feed"))
                       ' The log builds up over all five checks, so this only shows that the
                       ' unparsable text produced the error line.
                       Assert.Contains("ERROR: [Updater] XML parsing error", app.Log)
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub TheInstallerIsDownloadedInFullWithTheProgressDialog()
        Using app As New TestApp()
            Dim savePath As String = Path.Combine(app.Folder, "setup.exe")
            Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
            ' With no opener in reach the installer cannot be started, so the program is not ended.
            Environment.SetEnvironmentVariable("PATH", app.Folder)
            Try
                Ui.Run(Sub()
                           TestApp.Settings("UpdateXmlUrl") = TestApp.UpdateFeedUrl
                           Assert.True(app.Form.CheckForUpdates())
                           ' The -1 start value shows whether the install prompt was ever seen,
                           ' since a real progress value is never negative.
                           Dim progressWhenDone As Integer = -1
                           Using answers As New DialogAnswers("Save Update Installer|Save|" & savePath)
                               answers.Add("Install Update", Sub(dialog)
                                                                 ' The progress bar is read when the install prompt
                                                                 ' appears, so 100 here shows the download was
                                                                 ' reported complete before the install step.
                                                                 progressWhenDone = Application.OpenForms.OfType(Of FormUpdateProgress)().Single().downloadProgressBar.Value
                                                                 DialogAnswers.Click(dialog, "OK")
                                                             End Sub)
                               answers.Add("Install Error", Sub(dialog) DialogAnswers.Click(dialog, "OK"))
                               answers.Add("Downloading Update", Sub(dialog) DialogAnswers.Click(dialog, "Cancel"))
                               app.Form.DownloadAndInstallUpdate(app.Form)
                           End Using
                           Assert.Equal(100, progressWhenDone)
                           Using client As New WebClient()
                               ' A fresh download of the same URL is the expected content, so the
                               ' saved file must match it byte for byte.
                               Assert.Equal(client.DownloadData(Form1.DownloadUrlFromServer), File.ReadAllBytes(savePath))
                           End Using

                           ' A download that fails is reported as an error, and no installer is started.
                           Form1.DownloadUrlFromServer &= ".missing"
                           Using New DialogAnswers("Save Update Installer|Save|" & savePath & ".missing", "Update Error|OK", "Downloading Update|Cancel")
                               app.Form.DownloadAndInstallUpdate(app.Form)
                           End Using
                           Assert.False(File.Exists(savePath & ".missing"))
                       End Sub)
            Finally
                ' PATH is restored in Finally so a failed assertion does not leave later tests
                ' without a search path.
                Environment.SetEnvironmentVariable("PATH", searchPath)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub CancelStopsTheDownloadAndDeletesThePartFile()
        Using app As New TestApp(), sendRest As New ManualResetEventSlim(), listener As New HttpListener()
            Dim savePath As String = Path.Combine(app.Folder, "setup.exe")
            ' Sends a part of the installer, then the rest only once Cancel has been clicked.
            listener.Prefixes.Add("http://127.0.0.1:8779/")
            listener.Start()
            Dim server = Tasks.Task.Run(Sub()
                                            Dim context = listener.GetContext()
                                            ' The buffer holds 1,000,000 zero bytes; with
                                            ' ContentLength64 set, the client knows the full size,
                                            ' and the first 65,536 bytes (about 6.5%) move the
                                            ' progress bar above zero.
                                            Dim body(999999) As Byte
                                            context.Response.ContentLength64 = body.Length
                                            context.Response.OutputStream.Write(body, 0, 65536)
                                            context.Response.OutputStream.Flush()
                                            ' The 30-second limit keeps the server from blocking
                                            ' forever if Cancel is never clicked.
                                            sendRest.Wait(TimeSpan.FromSeconds(30))
                                            ' Once the client has cancelled and closed its
                                            ' connection, writing the rest can throw, and that is
                                            ' expected here.
                                            Try
                                                context.Response.OutputStream.Write(body, 65536, body.Length - 65536)
                                                context.Response.Close()
                                            Catch ex As Exception
                                            End Try
                                        End Sub)
            Ui.Run(Sub()
                       Form1.DownloadUrlFromServer = "http://127.0.0.1:8779/setup.exe"
                       Using answers As New DialogAnswers("Save Update Installer|Save|" & savePath)
                           answers.Add("Downloading Update", Sub(dialog)
                                                                 ' Waiting for progress above zero makes sure a part
                                                                 ' file has been written before Cancel is clicked.
                                                                 Ui.WaitFor(Function() CType(dialog, FormUpdateProgress).downloadProgressBar.Value > 0)
                                                                 Assert.True(File.Exists(savePath))
                                                                 DialogAnswers.Click(dialog, "Cancel")
                                                                 ' The rest is released only after Cancel, so the
                                                                 ' download cannot finish before it is cancelled.
                                                                 sendRest.Set()
                                                             End Sub)
                           app.Form.DownloadAndInstallUpdate(app.Form)
                       End Using
                       ' Cleanup can finish after the dialog closes, so the test waits for its log
                       ' line before checking that the file is gone.
                       Ui.WaitFor(Function() app.Log.Contains("Cleaned up temporary file: " & savePath))
                       Assert.False(File.Exists(savePath))
                   End Sub)
            ' Joining the server task before the Using block ends keeps the listener from being
            ' disposed while the server is still writing.
            server.Wait()
        End Using
    End Sub

End Class
