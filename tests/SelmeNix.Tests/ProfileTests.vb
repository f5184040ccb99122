''' <summary>
''' Checks that network profiles keep their router lists and credentials apart. Creating a profile
''' makes its routers, logs and device-responses folders and selects it. Switching the network combo
''' reloads the lists and credentials of the chosen profile. The selected profile survives a
''' restart, and deleting it removes its folder and returns to Default.
''' </summary>
Public Class ProfileTests

    <Fact>
    Public Sub EachProfileKeepsItsOwnListsAndCredentials()
        Using app As New TestApp()
            Ui.Run(Sub()
                       Dim f = app.Form
                       ' With the name box empty, Create is disabled. Delete is disabled while
                       ' Default is selected, which the later checks on Default repeat.
                       Assert.False(f.createNetworkButton.Enabled)
                       Assert.False(f.deleteNetworkButton.Enabled)
                       f.newNetworkNameTextBox.Text = "Lab"
                       f.createNetworkButton.PerformClick()
                       Assert.Equal("Lab", f.networkComboBox.SelectedItem)
                       ' The name box is cleared after a successful create.
                       Assert.Equal("", f.newNetworkNameTextBox.Text)
                       Assert.True(f.deleteNetworkButton.Enabled)
                       For Each folder In {"routers", "logs", "device-responses"}
                           Assert.True(Directory.Exists(Path.Combine(app.DataRoot, "networks", "Lab", folder)), folder)
                       Next
                       app.WriteFile("networks/Lab/routers/lab.csv", "127.0.0.1,LAB")
                       f.refreshListsButton.PerformClick()
                       app.AddCredential("labuser", "pw1")

                       f.networkComboBox.SelectedItem = "Default"
                       Assert.Equal("(No router lists found)", f.routerListComboBox.SelectedItem)
                       Assert.Empty(f.credentialsListBox.Items)
                       Assert.False(f.deleteNetworkButton.Enabled)
                       app.AddCredential("defaultuser", "pw2")

                       f.networkComboBox.SelectedItem = "Lab"
                       Assert.Equal({"lab.csv"}, TestApp.Texts(f.routerListComboBox.Items))
                       Assert.Equal({"labuser"}, TestApp.Texts(f.credentialsListBox.Items))

                       ' A name that is already a profile is refused with a warning.
                       f.newNetworkNameTextBox.Text = "Default"
                       Using New DialogAnswers("Exists|OK")
                           f.createNetworkButton.PerformClick()
                       End Using
                       ' Two entries, Default and Lab, remain after the duplicate name is refused.
                       Assert.Equal(2, f.networkComboBox.Items.Count)
                   End Sub)
            app.Restart()
            Ui.Run(Sub()
                       Dim f = app.Form
                       ' Lab is selected again after the restart, because the last chosen profile
                       ' is stored.
                       Assert.Equal("Lab", f.networkComboBox.SelectedItem)
                       Assert.Equal({"labuser"}, TestApp.Texts(f.credentialsListBox.Items))
                       Using New DialogAnswers("Confirm|Yes")
                           f.deleteNetworkButton.PerformClick()
                       End Using
                       Assert.False(Directory.Exists(Path.Combine(app.DataRoot, "networks", "Lab")))
                       Assert.Equal("Default", f.networkComboBox.SelectedItem)
                       Assert.Equal({"defaultuser"}, TestApp.Texts(f.credentialsListBox.Items))
                       Assert.False(f.deleteNetworkButton.Enabled)
                   End Sub)
        End Using
    End Sub

End Class
