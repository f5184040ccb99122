''' <summary>
''' Checks what a fresh start produces: the data folders, the window's default choices and an
''' error-free log. It also checks that every choice a user makes is stored when the window closes
''' and restored, with the dependent controls set to match, after TestApp.Restart.
''' </summary>
Public Class StartAndSettingsTests

    <Fact>
    Public Sub StartMakesTheDataFoldersAndFillsTheWindow()
        Using app As New TestApp()
            ' The folders are checked outside Ui.Run because the TestApp constructor has already
            ' shown the window that creates them.
            For Each folder In {"scripts", "networks/Default/routers", "networks/Default/logs", "networks/Default/device-responses"}
                Assert.True(Directory.Exists(Path.Combine(app.DataRoot, folder)), folder)
            Next
            Ui.Run(Sub()
                       Assert.Equal("Default", app.Form.networkComboBox.SelectedItem)
                       Assert.Equal("(No router lists found)", app.Form.routerListComboBox.SelectedItem)
                       Assert.Equal("(No scripts found)", app.Form.scriptListComboBox.SelectedItem)
                       Assert.Equal("22", app.Form.portsTextBox.Text)
                       Assert.Equal(10D, app.Form.concurrencyNumericUpDown.Value)
                       Assert.False(app.Form.runButton.Enabled)
                       Assert.False(app.Form.stopButton.Enabled)
                       ' TestApp points the update check at a port where it fails at once. Its
                       ' Updater error is removed so that only other ERROR lines fail the test.
                       Assert.DoesNotContain("ERROR: ", app.Log.Replace("ERROR: [Updater]", ""))
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub StoredChoicesComeBackAfterARestart()
        Using app As New TestApp(Sub(a)
                                     a.WriteFile("networks/Default/routers/core.csv", "127.0.0.1,CORE")
                                     a.WriteFile("scripts/show.txt", "echo hi")
                                     ' The empty .keep file makes the run1 subfolder exist, so it
                                     ' can be chosen in the output combo.
                                     a.WriteFile("networks/Default/device-responses/run1/.keep", "")
                                 End Sub)
            Ui.Run(Sub()
                       Dim f = app.Form
                       f.routerListComboBox.SelectedItem = "core.csv"
                       f.scriptListComboBox.SelectedItem = "show.txt"
                       f.useSubnetCheckBox.Checked = True
                       f.subnetTextBox.Text = "127.0.0.1/32"
                       f.saveOutputCheckBox.Checked = True
                       f.cleanOutputCheckBox.Checked = True
                       f.outputSubfolderComboBox.SelectedItem = "run1"
                       f.pingBeforeSshCheckBox.Checked = True
                       f.pingAttemptsNumericUpDown.Value = 3
                       f.concurrencyNumericUpDown.Value = 4
                       f.portsTextBox.Text = "22,2222"
                       f.buildListCheckBox.Checked = True
                       f.nameIdentifierTextBox.Text = "hostname"
                       f.newListNameTextBox.Text = "NEW"
                   End Sub)
            ' Restart closes the window, which stores the settings, reloads them and shows a new
            ' Form1.
            app.Restart()
            Ui.Run(Sub()
                       Dim f = app.Form
                       Assert.Equal("core.csv", f.routerListComboBox.SelectedItem)
                       Assert.Equal("show.txt", f.scriptListComboBox.SelectedItem)
                       Assert.True(f.useSubnetCheckBox.Checked)
                       Assert.Equal("127.0.0.1/32", f.subnetTextBox.Text)
                       Assert.True(f.saveOutputCheckBox.Checked)
                       Assert.True(f.cleanOutputCheckBox.Checked)
                       Assert.Equal("run1", f.outputSubfolderComboBox.SelectedItem)
                       Assert.True(f.pingBeforeSshCheckBox.Checked)
                       Assert.Equal(3D, f.pingAttemptsNumericUpDown.Value)
                       Assert.Equal(4D, f.concurrencyNumericUpDown.Value)
                       Assert.Equal("22,2222", f.portsTextBox.Text)
                       Assert.True(f.buildListCheckBox.Checked)
                       Assert.Equal("hostname", f.nameIdentifierTextBox.Text)
                       Assert.Equal("NEW", f.newListNameTextBox.Text)
                       ' The restored modes set the dependent controls as the user left them.
                       Assert.True(f.subnetTextBox.Enabled)
                       Assert.False(f.routerListComboBox.Enabled)
                       Assert.True(f.pingAttemptsNumericUpDown.Enabled)
                   End Sub)
        End Using
    End Sub

End Class
