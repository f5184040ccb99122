<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormApiKeySetup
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
        Label1 = New Label()
        apiKeyTextBox = New TextBox()
        saveApiKeyButton = New Button()
        cancelApiKeyButton = New Button()
        Label2 = New Label()
        getApiKeyLinkLabel = New LinkLabel()
        SuspendLayout()
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(12, 43)
        Label1.Name = "Label1"
        Label1.Size = New Size(91, 15)
        Label1.TabIndex = 0
        Label1.Text = "Gemini API Key:"
        ' 
        ' apiKeyTextBox
        ' 
        apiKeyTextBox.Location = New Point(110, 40)
        apiKeyTextBox.Name = "apiKeyTextBox"
        apiKeyTextBox.PasswordChar = "*"c
        apiKeyTextBox.Size = New Size(362, 23)
        apiKeyTextBox.TabIndex = 1
        ' 
        ' saveApiKeyButton
        ' 
        saveApiKeyButton.Location = New Point(300, 78)
        saveApiKeyButton.Name = "saveApiKeyButton"
        saveApiKeyButton.Size = New Size(83, 28)
        saveApiKeyButton.TabIndex = 2
        saveApiKeyButton.Text = "Save"
        saveApiKeyButton.UseVisualStyleBackColor = True
        ' 
        ' cancelApiKeyButton
        ' 
        cancelApiKeyButton.DialogResult = DialogResult.Cancel
        cancelApiKeyButton.Location = New Point(389, 78)
        cancelApiKeyButton.Name = "cancelApiKeyButton"
        cancelApiKeyButton.Size = New Size(83, 28)
        cancelApiKeyButton.TabIndex = 3
        cancelApiKeyButton.Text = "Cancel"
        cancelApiKeyButton.UseVisualStyleBackColor = True
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(12, 9)
        Label2.Name = "Label2"
        Label2.Size = New Size(413, 15)
        Label2.TabIndex = 4
        Label2.Text = "Please enter your Google AI Gemini API key. This will be stored for future use."
        ' 
        ' getApiKeyLinkLabel
        ' 
        getApiKeyLinkLabel.AutoSize = True
        getApiKeyLinkLabel.Location = New Point(12, 85)
        getApiKeyLinkLabel.Name = "getApiKeyLinkLabel"
        getApiKeyLinkLabel.Size = New Size(211, 15)
        getApiKeyLinkLabel.TabIndex = 5
        getApiKeyLinkLabel.TabStop = True
        getApiKeyLinkLabel.Text = "Get a free Gemini API Key from Google"
        ' 
        ' FormApiKeySetup
        ' 
        AcceptButton = saveApiKeyButton
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = cancelApiKeyButton
        ClientSize = New Size(484, 118)
        Controls.Add(getApiKeyLinkLabel)
        Controls.Add(Label2)
        Controls.Add(cancelApiKeyButton)
        Controls.Add(saveApiKeyButton)
        Controls.Add(apiKeyTextBox)
        Controls.Add(Label1)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "FormApiKeySetup"
        ShowIcon = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Set Gemini API Key"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents apiKeyTextBox As TextBox
    Friend WithEvents saveApiKeyButton As Button
    Friend WithEvents cancelApiKeyButton As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents getApiKeyLinkLabel As LinkLabel
End Class
