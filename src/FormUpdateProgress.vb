Public Class FormUpdateProgress

    ''' <summary>
    ''' Run by the Cancel button before the dialog closes.
    ''' </summary>
    Private cancelAction As Action

    ''' <summary>
    ''' Called from the BackgroundWorker's ProgressChanged event, which runs on the UI thread.
    ''' </summary>
    Public Sub UpdateProgress(percent As Integer, text As String)
        downloadProgressBar.Value = percent
        statusLabel.Text = If(text, $"Downloading update... {percent}%")
    End Sub

    Public Sub SetCancelAction(action As Action)
        cancelAction = action
    End Sub

    Private Sub cancelUpdateButton_Click(sender As Object, e As EventArgs) Handles cancelUpdateButton.Click
        cancelAction?.Invoke()
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
