<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormUpdateProgress
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        statusLabel = New Label()
        downloadProgressBar = New ProgressBar()
        cancelUpdateButton = New Button()
        SuspendLayout()
        ' 
        ' statusLabel
        ' 
        statusLabel.AutoSize = True
        statusLabel.Location = New Point(12, 9)
        statusLabel.Name = "statusLabel"
        statusLabel.Size = New Size(128, 15)
        statusLabel.TabIndex = 0
        statusLabel.Text = "Downloading update..."
        ' 
        ' downloadProgressBar
        ' 
        downloadProgressBar.Location = New Point(12, 32)
        downloadProgressBar.Name = "downloadProgressBar"
        downloadProgressBar.Size = New Size(360, 23)
        downloadProgressBar.TabIndex = 1
        ' 
        ' cancelUpdateButton
        ' 
        cancelUpdateButton.Location = New Point(289, 64)
        cancelUpdateButton.Name = "cancelUpdateButton"
        cancelUpdateButton.Size = New Size(83, 28)
        cancelUpdateButton.TabIndex = 2
        cancelUpdateButton.Text = "Cancel"
        cancelUpdateButton.UseVisualStyleBackColor = True
        ' 
        ' FormUpdateProgress
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = cancelUpdateButton
        ClientSize = New Size(384, 104)
        ControlBox = False
        Controls.Add(cancelUpdateButton)
        Controls.Add(downloadProgressBar)
        Controls.Add(statusLabel)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "FormUpdateProgress"
        ShowIcon = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Downloading Update"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents statusLabel As Label
    Friend WithEvents downloadProgressBar As ProgressBar
    Friend WithEvents cancelUpdateButton As Button
End Class
