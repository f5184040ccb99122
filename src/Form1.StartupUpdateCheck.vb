Partial Public Class Form1

    Private Sub RunUpdateCheckForStartup(sender As Object, e As EventArgs) Handles MyBase.Shown
        CheckForApplicationUpdates()
    End Sub

    Private Sub BtnCheckForUpdates_Click(sender As Object, e As EventArgs)
        Dim btn = TryCast(sender, ToolStripMenuItem)
        ' Disabled meanwhile so checks don't overlap.
        If btn IsNot Nothing Then btn.Enabled = False

        Dim updateThread As New System.Threading.Thread(
        Sub()
            ' This code runs on a background thread
            CheckForApplicationUpdates() ' Call the main update check logic

            ' --- Re-enable the button on the UI thread after the check is done ---
            If btn IsNot Nothing AndAlso Not btn.IsDisposed Then
                Try
                    ' Controls belong to the UI thread; Invoke throws once the form's handle is
                    ' gone.
                    Me.Invoke(Sub()
                                  btn.Enabled = True
                              End Sub)
                Catch ex As Exception
                    LogMessage($"Error re-enabling update menu item: {ex.Message}", False, True)
                End Try
            End If
        End Sub)
        ' A background thread never keeps the process alive after the last form closes.
        updateThread.IsBackground = True
        updateThread.Start()

    End Sub

End Class
