''' <summary>
''' Runs scripts through the main window against the SSH device on TestApp.DevicePort, then checks
''' log lines, output files, failure logs and built router lists. Prepared writes core.csv and
''' run.txt before the program starts, sets the port and adds the credentials. RunAndWait clicks Run
''' and polls until Run is enabled again and the log shows a "--- SSH Process" line. Tests that
''' click Run themselves wait on their own log text instead.
''' </summary>
Public Class RunTests

    ''' <summary>
    ''' Trace, as the assertions check it. The comment line is not sent. ${site} turns the third
    ''' line into "hostname LAB1-SW". The CONTAINS test sees LAB1, so contains-ran runs, and the
    ''' EQUALS test then matches. ${undeclared} becomes empty, giving "equals-ran x" plus a logged
    ''' warning. That output does not equal "equals-ran", so skipped never runs. The ls exits with
    ''' status 2, which goes to the runtime log.
    ''' </summary>
    Private Const LanguageScript As String =
        "# a comment is not sent" & vbLf &
        "VARIABLE site = ""LAB1""" & vbLf &
        "echo hostname ${site}-SW" & vbLf &
        "IF_LAST_OUTPUT_CONTAINS ""LAB1""" & vbLf &
        "echo contains-ran" & vbLf &
        "END_IF" & vbLf &
        "IF_LAST_OUTPUT_EQUALS ""contains-ran""" & vbLf &
        "echo equals-ran ${undeclared}x" & vbLf &
        "END_IF" & vbLf &
        "IF_LAST_OUTPUT_EQUALS ""equals-ran""" & vbLf &
        "echo skipped" & vbLf &
        "END_IF" & vbLf &
        "" & vbLf &
        "ls /no-such-folder" & vbLf

    ''' <summary>
    ''' The router list, the script and the credentials, the working one last, in place, with the
    ''' stand-in device's port.
    ''' </summary>
    Private Shared Function Prepared(script As String, routers As String, ParamArray passwords As String()) As TestApp
        ' These files exist before Form1 starts, so the list and the script are found at start.
        Dim app As New TestApp(Sub(a)
                                   a.WriteFile("networks/Default/routers/core.csv", routers)
                                   a.WriteFile("scripts/run.txt", script)
                               End Sub)
        Ui.Run(Sub()
                   app.Form.portsTextBox.Text = TestApp.DevicePort
                   ' The extra passwords are added before the working DevicePassword, so a refused
                   ' login is seen before the successful one.
                   For Each password In passwords.Concat({TestApp.DevicePassword})
                       app.AddCredential(TestApp.DeviceUser, password)
                   Next
               End Sub)
        Return app
    End Function

    <Fact>
    Public Sub RunOverAListAppliesTheScriptSavesOutputAndBuildsANewList()
        Using app = Prepared(LanguageScript, "127.0.0.1,CORE-A" & vbLf & "127.0.0.1,CORE-B")
            Ui.Run(Sub()
                       Dim f = app.Form
                       f.pingBeforeSshCheckBox.Checked = True
                       f.pingAttemptsNumericUpDown.Value = 2
                       f.saveOutputCheckBox.Checked = True
                       f.cleanOutputCheckBox.Checked = True
                       f.buildListCheckBox.Checked = True
                       f.nameIdentifierTextBox.Text = "hostname"
                       f.newListNameTextBox.Text = "NEW"
                       Assert.True(f.runButton.Enabled)
                       app.RunAndWait()
                       Assert.Contains("--- SSH Process Completed ---", app.Log)
                       Assert.Contains("Ping ok", app.Log)
                       Assert.Contains("Variable 'undeclared' is not declared", app.Log)
                       ' Clean output keeps only each command's output, separated by LF, with no
                       ' header or command lines.
                       Dim clean As String = "hostname LAB1-SW" & vbLf & "contains-ran" & vbLf & "equals-ran x" & vbLf
                       Assert.Equal(clean, app.ReadFile("networks/Default/device-responses/CORE-A_127.0.0.1.txt"))
                       Assert.Equal(clean, app.ReadFile("networks/Default/device-responses/CORE-B_127.0.0.1.txt"))
                       ' The built list has an "IP,Name" header and one row per device. The name
                       ' is taken from the output line starting with "hostname", so both devices
                       ' give LAB1-SW.
                       Assert.Equal({"IP,Name", "127.0.0.1,LAB1-SW", "127.0.0.1,LAB1-SW"}, app.ReadFile("networks/Default/routers/NEW.csv").Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
                       Assert.Contains("NEW.csv", TestApp.Texts(f.routerListComboBox.Items))
                       ' Single requires exactly one runtime log in the profile's logs folder.
                       Dim runtimeLog As String = Directory.GetFiles(Path.Combine(app.DataRoot, "networks/Default/logs"), "runtime-*.log").Single()
                       Assert.Contains("'ls /no-such-folder' exited with status 2", File.ReadAllText(runtimeLog))

                       ' Detailed output heads the file with the device and adds each command and its time.
                       f.cleanOutputCheckBox.Checked = False
                       f.buildListCheckBox.Checked = False
                       app.RunAndWait()
                       Dim detailed As String = app.ReadFile("networks/Default/device-responses/CORE-A_127.0.0.1.txt")
                       Assert.StartsWith("# Device: CORE-A (127.0.0.1) - Port: 2222 - User: netadmin", detailed)
                       ' The time in brackets is matched loosely as digits, dashes, colons and
                       ' spaces.
                       Assert.Matches("--- \[[-0-9: ]+\] echo contains-ran ---" & vbLf & "contains-ran" & vbLf, detailed)
                       Assert.DoesNotContain("skipped", detailed)
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub UnreachableDevicesGoToTheFailureLogAndOtherPortsAndCredentialsAreTried()
        Using app = Prepared("echo reached", "127.0.0.1,CORE-A", "wrong")
            Ui.Run(Sub()
                       Dim f = app.Form
                       ' The connection fails on the only port given, so the device is written to
                       ' a failure log named after the list, core.
                       f.portsTextBox.Text = "2299"
                       app.RunAndWait()
                       Dim failureLog As String = Directory.GetFiles(Path.Combine(app.DataRoot, "networks/Default/logs"), "*_core_failed_devices.log").Single()
                       Assert.Contains("127.0.0.1 - CORE-A", File.ReadAllText(failureLog))

                       ' Ports are tried in order. 2299 fails to connect. On 2222 the "wrong"
                       ' password is refused before DevicePassword logs in.
                       f.portsTextBox.Text = "2299, 2222"
                       app.RunAndWait()
                       Assert.Contains("Connection failed on port 2299", app.Log)
                       Assert.Contains("Login failed on port 2222 as 'netadmin'", app.Log)
                       Assert.Contains("Connected on port 2222 as 'netadmin'", app.Log)
                       Assert.Contains("< reached", app.Log)
                       Assert.Contains("No devices reported with ping or SSH connection failures", app.Log)
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub SubnetRunFollowsTheCidrTextAndAsksBeforeWideBlocks()
        Using app = Prepared("echo subnet-reached", "")
            Ui.Run(Sub()
                       Dim f = app.Form
                       f.useSubnetCheckBox.Checked = True
                       f.subnetTextBox.Text = "127.0.0.1"
                       ' Text without a prefix length is not valid CIDR, so Run stays disabled.
                       ' The /32 below is a single address.
                       Assert.False(f.runButton.Enabled)
                       f.subnetTextBox.Text = "127.0.0.1/32"
                       Assert.True(f.runButton.Enabled)
                       app.RunAndWait()
                       Assert.Contains("[127.0.0.1] < subnet-reached", app.Log)

                       ' A /8 or wider block asks first; No ends the run before any address is tried.
                       f.subnetTextBox.Text = "10.0.0.0/8"
                       ' A /8 block covers 16,777,216 addresses. Answering No must end the run
                       ' before any SSH attempt.
                       Using New DialogAnswers("Large IP Range Warning|No")
                           f.runButton.PerformClick()
                       End Using
                       ' The run ends after the dialog closes, so the test waits for Run to be
                       ' enabled before reading the log.
                       Ui.WaitFor(Function() f.runButton.Enabled)
                       Assert.Contains("User cancelled operation due to large CIDR warning for: 10.0.0.0/8", app.Log)
                       Assert.DoesNotContain("Trying SSH", app.Log)
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub StopCancelsARunAndTheWindowComesBackIdle()
        ' Three one-second sleeps leave time to click Stop. not-reached must never be echoed.
        Using app = Prepared("sleep 1" & vbLf & "sleep 1" & vbLf & "sleep 1" & vbLf & "echo not-reached", "127.0.0.1,CORE-A")
            Ui.Run(Sub()
                       Dim f = app.Form
                       f.runButton.PerformClick()
                       Ui.WaitFor(Function() app.Log.Contains("> sleep 1"))
                       Assert.True(f.stopButton.Enabled)
                       f.stopButton.PerformClick()
                       Ui.WaitFor(Function() app.Log.Contains("--- SSH Process Cancelled by User ---"))
                       Assert.Contains("Script stopped: the run was cancelled.", app.Log)
                       Assert.DoesNotContain("not-reached", app.Log)
                       Assert.True(f.runButton.Enabled)
                       Assert.False(f.stopButton.Enabled)
                       Assert.False(f.overallToolStripProgressBar.Visible)
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub TestButtonRunsTheScriptOnTheDeviceTheUserNames()
        Using app = Prepared("echo tested", "")
            Ui.Run(Sub()
                       Dim f = app.Form
                       f.scriptListComboBox.SelectedItem = "run.txt"
                       Assert.True(f.testScriptSingleDeviceButton.Enabled)
                       ' An octet of 999 is over 255, so the address is refused with the Invalid
                       ' IP warning and nothing runs.
                       Using New DialogAnswers("Test Script on One Device|OK|999.1.2.3", "Invalid IP|OK")
                           f.testScriptSingleDeviceButton.PerformClick()
                       End Using
                       Using New DialogAnswers("Test Script on One Device|OK|127.0.0.1")
                           f.testScriptSingleDeviceButton.PerformClick()
                       End Using
                       ' The test run is asynchronous; its closing log line marks the end.
                       Ui.WaitFor(Function() app.Log.Contains("--- Test on 127.0.0.1 finished"))
                       Assert.Contains("[127.0.0.1] < tested", app.Log)
                       Assert.Contains("--- Test on 127.0.0.1 finished: script run, results above ---", app.Log)
                   End Sub)
        End Using
    End Sub

End Class
