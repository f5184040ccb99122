''' <summary>
''' Exercises the main window's file-backed features: router lists, global scripts, stored
''' credentials and output subfolders. Each test clicks the buttons as a user would, answers the
''' resulting dialogs with DialogAnswers, then checks the files under app.DataRoot and the combo
''' boxes. Every test gets a fresh TestApp, with its own temporary data folder and reset settings.
''' Calls that open an editor or a folder are checked through the shell log that ExpectShellCall
''' polls.
''' </summary>
Public Class FileTests

    <Fact>
    Public Sub RouterListsAreCreatedEditedRefreshedAndDeleted()
        Using app As New TestApp()
            Ui.Run(Sub()
                       Dim f = app.Form
                       ' The name is typed without an extension. The asserted file is branch.csv,
                       ' holding only the header line "# IP,Name,Notes" and a CRLF.
                       Using New DialogAnswers("Create Router List|OK|branch")
                           f.createListButton.PerformClick()
                       End Using
                       Assert.Equal("# IP,Name,Notes" & vbCrLf, app.ReadFile("networks/Default/routers/branch.csv"))
                       Assert.Equal("branch.csv", f.routerListComboBox.SelectedItem)

                       f.editListButton.PerformClick()
                       app.ExpectShellCall("xdg-open " & Path.Combine(app.DataRoot, "networks/Default/routers/branch.csv"))

                       ' An existing list is never overwritten.
                       Using New DialogAnswers("Create Router List|OK|branch.csv", "Exists|OK")
                           f.createListButton.PerformClick()
                       End Using

                       ' A file written outside the program only shows up in the combo after
                       ' Refresh.
                       app.WriteFile("networks/Default/routers/extra.csv", "127.0.0.1,X")
                       f.refreshListsButton.PerformClick()
                       Assert.Contains("extra.csv", TestApp.Texts(f.routerListComboBox.Items))

                       f.routerListComboBox.SelectedItem = "branch.csv"
                       ' No leaves the file in place. Yes, below, deletes it and drops it from the
                       ' combo.
                       Using New DialogAnswers("Confirm|No")
                           f.deleteListButton.PerformClick()
                       End Using
                       Assert.True(File.Exists(Path.Combine(app.DataRoot, "networks/Default/routers/branch.csv")))
                       Using New DialogAnswers("Confirm|Yes")
                           f.deleteListButton.PerformClick()
                       End Using
                       Assert.False(File.Exists(Path.Combine(app.DataRoot, "networks/Default/routers/branch.csv")))
                       Assert.DoesNotContain("branch.csv", TestApp.Texts(f.routerListComboBox.Items))
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ScriptsAreCreatedEditedDeletedAndExplained()
        Using app As New TestApp()
            Ui.Run(Sub()
                       Dim f = app.Form
                       ' Typing "backup" creates backup.txt, whose only content is the "! Global
                       ' Script" header and a CRLF.
                       Using New DialogAnswers("Create Global Script|OK|backup")
                           f.createScriptButton.PerformClick()
                       End Using
                       Assert.Equal("! Global Script" & vbCrLf, app.ReadFile("scripts/backup.txt"))
                       Assert.Equal("backup.txt", f.scriptListComboBox.SelectedItem)
                       Assert.True(f.editScriptButton.Enabled)

                       f.editScriptButton.PerformClick()
                       app.ExpectShellCall("xdg-open " & Path.Combine(app.DataRoot, "scripts/backup.txt"))

                       Using New DialogAnswers("Scripting & AI Help|OK")
                           f.scriptHelpButton.PerformClick()
                       End Using

                       Using New DialogAnswers("Confirm|Yes")
                           f.deleteScriptButton.PerformClick()
                       End Using
                       Assert.False(File.Exists(Path.Combine(app.DataRoot, "scripts/backup.txt")))
                       ' After the only script is deleted, the combo falls back to its placeholder
                       ' item and Edit is disabled.
                       Assert.Equal("(No scripts found)", f.scriptListComboBox.SelectedItem)
                       Assert.False(f.editScriptButton.Enabled)
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub CredentialsAreKeptEncryptedAndReadBackAtStart()
        Using app As New TestApp()
            Ui.Run(Sub()
                       app.AddCredential("netadmin", "s3cret!")
                       ' The JSON holds the username as a quoted string, but the password text
                       ' must not appear in it.
                       Dim stored As String = app.ReadFile("networks/Default/ssh_creds.json")
                       Assert.Contains("""netadmin""", stored)
                       Assert.DoesNotContain("s3cret!", stored)

                       ' An empty username is refused with a warning.
                       Using New DialogAnswers("Invalid Input|OK")
                           ' A whitespace-only username counts as empty, so the count stays at 1.
                           app.AddCredential("  ", "x")
                       End Using
                       Assert.Equal(1, app.Form.credentialsListBox.Items.Count)
                   End Sub)
            ' After the restart, selecting the credential must show the original password in plain
            ' text again.
            app.Restart()
            Ui.Run(Sub()
                       Dim f = app.Form
                       Assert.Equal({"netadmin"}, TestApp.Texts(f.credentialsListBox.Items))
                       f.credentialsListBox.SelectedIndex = 0
                       Assert.Equal("s3cret!", f.passwordTextBox.Text)
                       Using New DialogAnswers("Confirm Delete|Yes")
                           f.removeCredentialButton.PerformClick()
                       End Using
                       Assert.Empty(f.credentialsListBox.Items)
                       ' Deleting the credential removes the username from the stored JSON, not
                       ' just from the list.
                       Assert.DoesNotContain("netadmin", app.ReadFile("networks/Default/ssh_creds.json"))
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub OutputSubfolderIsMadeAndFoldersGoToExplorer()
        Using app As New TestApp()
            Ui.Run(Sub()
                       Dim f = app.Form
                       f.saveOutputCheckBox.Checked = True
                       ' Create is disabled until a subfolder name is typed.
                       Assert.False(f.createOutputSubfolderButton.Enabled)
                       f.newSubfolderNameTextBox.Text = "run1"
                       Using New DialogAnswers("Create Subfolder|OK|run1")
                           f.createOutputSubfolderButton.PerformClick()
                       End Using
                       Assert.True(Directory.Exists(Path.Combine(app.DataRoot, "networks/Default/device-responses/run1")))
                       Assert.Equal("run1", f.outputSubfolderComboBox.SelectedItem)

                       f.showLogsButton.PerformClick()
                       f.showDeviceResponsesButton.PerformClick()
                       ' Both folder calls are checked after both clicks. ExpectShellCall only
                       ' searches the log text, so their order is not checked.
                       app.ExpectShellCall("explorer.exe " & Path.Combine(app.DataRoot, "networks", "Default", "logs"))
                       app.ExpectShellCall("explorer.exe " & Path.Combine(app.DataRoot, "networks", "Default", "device-responses"))
                   End Sub)
        End Using
    End Sub

End Class
