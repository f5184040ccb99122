<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAskAI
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
        Me.userQuestionTextBox = New System.Windows.Forms.TextBox()
        Me.submitQuestionButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.instructionLabel = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.modelComboBox = New System.Windows.Forms.ComboBox()
        Me.aiResponseRichTextBox = New System.Windows.Forms.RichTextBox()
        Me.copyScriptButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'userQuestionTextBox
        '
        Me.userQuestionTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.userQuestionTextBox.Location = New System.Drawing.Point(12, 110)
        Me.userQuestionTextBox.Multiline = True
        Me.userQuestionTextBox.Name = "userQuestionTextBox"
        Me.userQuestionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.userQuestionTextBox.Size = New System.Drawing.Size(760, 80)
        Me.userQuestionTextBox.TabIndex = 1
        '
        'submitQuestionButton
        '
        Me.submitQuestionButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.submitQuestionButton.Location = New System.Drawing.Point(672, 196)
        Me.submitQuestionButton.Name = "submitQuestionButton"
        Me.submitQuestionButton.Size = New System.Drawing.Size(100, 28)
        Me.submitQuestionButton.TabIndex = 2
        Me.submitQuestionButton.Text = "Ask Gemini"
        Me.submitQuestionButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 92)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 15)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Your Question:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 237)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "AI Response:"
        '
        'instructionLabel
        '
        Me.instructionLabel.AutoSize = True
        Me.instructionLabel.Location = New System.Drawing.Point(12, 9)
        Me.instructionLabel.MaximumSize = New System.Drawing.Size(760, 0)
        Me.instructionLabel.Name = "instructionLabel"
        Me.instructionLabel.Size = New System.Drawing.Size(78, 15)
        Me.instructionLabel.TabIndex = 5
        Me.instructionLabel.Text = "Instructions..."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(344, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(78, 15)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Select Model:"
        '
        'modelComboBox
        '
        Me.modelComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.modelComboBox.FormattingEnabled = True
        Me.modelComboBox.Location = New System.Drawing.Point(419, 81)
        Me.modelComboBox.Name = "modelComboBox"
        Me.modelComboBox.Size = New System.Drawing.Size(362, 23)
        Me.modelComboBox.TabIndex = 0
        '
        'aiResponseRichTextBox
        '
        Me.aiResponseRichTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.aiResponseRichTextBox.Location = New System.Drawing.Point(12, 255)
        Me.aiResponseRichTextBox.Name = "aiResponseRichTextBox"
        Me.aiResponseRichTextBox.ReadOnly = True
        Me.aiResponseRichTextBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.aiResponseRichTextBox.Size = New System.Drawing.Size(760, 183)
        Me.aiResponseRichTextBox.TabIndex = 3
        Me.aiResponseRichTextBox.Text = ""
        '
        'copyScriptButton
        '
        Me.copyScriptButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.copyScriptButton.Enabled = False
        Me.copyScriptButton.Location = New System.Drawing.Point(556, 196)
        Me.copyScriptButton.Name = "copyScriptButton"
        Me.copyScriptButton.Size = New System.Drawing.Size(110, 28)
        Me.copyScriptButton.TabIndex = 7
        Me.copyScriptButton.Text = "Copy Script"
        Me.copyScriptButton.UseVisualStyleBackColor = True
        '
        'FormAskAI
        '
        Me.AcceptButton = Me.submitQuestionButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 450)
        Me.Controls.Add(Me.copyScriptButton)
        Me.Controls.Add(Me.aiResponseRichTextBox)
        Me.Controls.Add(Me.modelComboBox)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.instructionLabel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.submitQuestionButton)
        Me.Controls.Add(Me.userQuestionTextBox)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 350)
        Me.Name = "FormAskAI"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Ask AI for Scripting Help"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents userQuestionTextBox As TextBox
    Friend WithEvents submitQuestionButton As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents instructionLabel As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents modelComboBox As ComboBox
    Friend WithEvents aiResponseRichTextBox As RichTextBox
    Friend WithEvents copyScriptButton As Button
End Class
