Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Security.Cryptography

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control is declared WithEvents, so any Handles clause in the partial class binds to
    ''' whatever instance this field holds, and assigning a new instance moves those handlers to it.
    ''' InitializeComponent creates every one, which is why no control can be used before the
    ''' constructor has called it.
    ''' </summary>
    Friend WithEvents routerListComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents createListButton As System.Windows.Forms.Button
    Friend WithEvents refreshListsButton As System.Windows.Forms.Button
    Friend WithEvents editListButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents editScriptButton As System.Windows.Forms.Button
    Friend WithEvents refreshScriptsButton As System.Windows.Forms.Button
    Friend WithEvents createScriptButton As System.Windows.Forms.Button
    ''' <summary>
    ''' Like the network, router-list and output-subfolder combos, this one is set to DropDownList
    ''' in InitializeComponent, so the user can only pick a listed item; new names come from the
    ''' separate text boxes.
    ''' </summary>
    Friend WithEvents scriptListComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents usernameTextBox As System.Windows.Forms.TextBox
    ''' <summary>
    ''' PasswordChar only masks what is drawn on screen; the Text property still returns the typed
    ''' password as plain text.
    ''' </summary>
    Friend WithEvents passwordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents addCredentialButton As System.Windows.Forms.Button
    Friend WithEvents credentialsListBox As System.Windows.Forms.ListBox
    Friend WithEvents removeCredentialButton As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    ''' <summary>
    ''' InitializeComponent limits this to 1–100 and starts it at 10. NumericUpDown.Value is a
    ''' Decimal, so reading it as a count needs a conversion.
    ''' </summary>
    Friend WithEvents concurrencyNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents runButton As System.Windows.Forms.Button
    ''' <summary>
    ''' The log box is read-only, multiline and unwrapped, and it is anchored on all four sides, so
    ''' it grows and shrinks with the window. The other controls keep fixed positions.
    ''' </summary>
    Friend WithEvents logTextBox As System.Windows.Forms.TextBox
    Friend WithEvents showLogsButton As System.Windows.Forms.Button
    Friend WithEvents saveOutputCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents showDeviceResponsesButton As System.Windows.Forms.Button
    ''' <summary>
    ''' The Stop button starts disabled in InitializeComponent, so it can only be clicked after
    ''' other code enables it.
    ''' </summary>
    Friend WithEvents stopButton As System.Windows.Forms.Button
    ''' <summary>
    ''' TimeLabel starts with empty text and zero width. AutoSize makes it widen once text is
    ''' assigned.
    ''' </summary>
    Friend WithEvents TimeLabel As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents portsTextBox As System.Windows.Forms.TextBox
    Friend WithEvents subnetTextBox As System.Windows.Forms.TextBox
    Friend WithEvents useSubnetCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents pingBeforeSshCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents buildListCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents newListNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents nameIdentifierTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents HelpProvider2 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cleanOutputCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents statusStrip As System.Windows.Forms.StatusStrip
    ''' <summary>
    ''' The progress bar and the ETR label both start hidden (Visible = False), so they show nothing
    ''' until they are made visible.
    ''' </summary>
    Friend WithEvents overallToolStripProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents etrToolStripLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents deleteListButton As System.Windows.Forms.Button
    Friend WithEvents deleteScriptButton As System.Windows.Forms.Button
    Friend WithEvents scriptHelpButton As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents outputSubfolderComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents newSubfolderNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents createOutputSubfolderButton As System.Windows.Forms.Button
    Friend WithEvents askAiButton As System.Windows.Forms.Button
    Friend WithEvents setApiKeyButton As System.Windows.Forms.Button
    Friend WithEvents testScriptSingleDeviceButton As System.Windows.Forms.Button
    ''' <summary>
    ''' The ping attempts count is limited to 1–10 and defaults to 1. The ping timeout, by contrast,
    ''' is the fixed constant below and has no control on the form.
    ''' </summary>
    Friend WithEvents pingAttemptsNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelPingAttempts As System.Windows.Forms.Label
    Friend WithEvents LabelNetworkProfile As System.Windows.Forms.Label
    Friend WithEvents networkComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents newNetworkNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents createNetworkButton As System.Windows.Forms.Button
    Friend WithEvents deleteNetworkButton As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemCheckForUpdates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBoxNetwork As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxRouterLists As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxScripts As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxCredentials As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxSubnet As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxExecution As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxOutput As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxBuildList As System.Windows.Forms.GroupBox
    Friend WithEvents toolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel

    Private Const APP_NAME As String = "MassUpdaterSSH"
    Private Const ROOT_OUTPUT_FOLDER_DISPLAY_TEXT As String = "(Save to Root Device Responses Folder)"
    ''' <summary>
    ''' Each folder-name constant is a plain relative segment. The path fields below hold the full
    ''' locations instead.
    ''' </summary>
    Private Const NETWORKS_SUBFOLDER_NAME As String = "networks"
    Private Const DEFAULT_NETWORK_PROFILE_NAME As String = "Default"
    Private Const GLOBAL_SCRIPTS_FOLDER_NAME As String = "scripts"
    Private Const LOGS_SUBFOLDER_NAME As String = "logs"
    Private Const ROUTERS_SUBFOLDER_NAME As String = "routers"
    Private Const DEVICE_RESPONSES_SUBFOLDER_NAME As String = "device-responses"

    ''' <summary>
    ''' The path fields have no initialiser, so they are Nothing until assigned. Any code that reads
    ''' them must run after whatever sets them.
    ''' </summary>
    Private appDataRootPath As String
    Private networksRootPath As String
    Private globalScriptSubfolderPath As String
    Private routerSubfolderPath As String
    Private logsSubfolderPath As String
    Private deviceResponsesSubfolderPath As String
    Private credentialsFilePath As String
    ''' <summary>
    ''' Starts as an empty list, so code that reads it before a load never sees Nothing.
    ''' </summary>
    Private savedCredentials As List(Of CredentialInfo) = New List(Of CredentialInfo)()
    ''' <summary>
    ''' This holds only the bare file name. The full location is kept separately in
    ''' credentialsFilePath.
    ''' </summary>
    Private ReadOnly credentialsFileName As String = "ssh_creds.json"
    ''' <summary>
    ''' Starts as Nothing, so anything that cancels through it must check for Nothing first.
    ''' </summary>
    Private cts As CancellationTokenSource = Nothing
    ''' <summary>
    ''' Both timers are constructed with Me.components as their container, so the components.Dispose
    ''' call in Dispose also disposes them. They are Windows Forms timers, so Tick is raised on the
    ''' UI thread and handlers may update controls directly. Neither is enabled here.
    ''' </summary>
    Friend WithEvents etrRecalculationTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' The display timer ticks every 1000 ms and the recalculation timer every 5000 ms. This gives
    ''' five display ticks for each recalculation, so between recalculations the shown value can be
    ''' refreshed from the last stored estimate.
    ''' </summary>
    Friend WithEvents etrDisplayTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' These are plain fields with no initial value, so the two counts start at 0 and the start
    ''' time at DateTime.MinValue. Code that divides by the total or measures elapsed time from the
    ''' start must handle those defaults.
    ''' </summary>
    Private devicesProcessedCount As Integer
    Private totalDevicesToProcess As Integer
    Private processStartTime As DateTime
    ''' <summary>
    ''' MinValue lets an unset value be told apart from any real duration or time.
    ''' </summary>
    Private lastCalculatedEtrValue As TimeSpan = TimeSpan.MinValue
    ''' <summary>
    ''' DateTime.MinValue acts as the "never recalculated" marker, matching lastCalculatedEtrValue
    ''' above.
    ''' </summary>
    Private timeOfLastEtrRecalculation As DateTime = DateTime.MinValue
    ''' <summary>
    ''' CurrentUser scope means only the same Windows account can decrypt what was protected.
    ''' Changing this or the entropy after credentials are saved would leave the existing file
    ''' unreadable.
    ''' </summary>
    Private ReadOnly dpapiScope As DataProtectionScope = DataProtectionScope.CurrentUser
    ''' <summary>
    ''' Nothing means no extra entropy is mixed into the DPAPI protection. Decryption then depends
    ''' only on the scope, and the same value must be supplied when unprotecting.
    ''' </summary>
    Private ReadOnly dpapiEntropy As Byte() = Nothing
    Private Const PING_TIMEOUT As Integer = 2000
    ''' <summary>
    ''' Matches a script line such as VARIABLE host = "r1", giving name host and value r1. The
    ''' keyword is case-insensitive and the name must start with a letter or underscore. The lazy
    ''' group is still anchored to the last quote, so the value is everything between the first and
    ''' last quote, inner quotes included.
    ''' </summary>
    Private ReadOnly varDeclarationRegex As Regex = New Regex("^VARIABLE\s+([a-zA-Z_][a-zA-Z0-9_]*)\s*=\s*""(.*?)""\s*$", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
    ''' <summary>
    ''' Matches ${name} with the same name rule. This pattern has no IgnoreCase, so ${Host} and
    ''' ${host} are captured as different names.
    ''' </summary>
    Private ReadOnly varSubstitutionRegex As Regex = New Regex("\$\{([a-zA-Z_][a-zA-Z0-9_]*)\}", RegexOptions.Compiled)

    ''' <summary>
    ''' These are Shared, so they are one set for the whole process, readable without a Form1
    ''' instance.
    ''' </summary>
    Public Shared IsMandatoryUpdate As Boolean = False
    ''' <summary>
    ''' These three fields have no initialiser, so they are Nothing until something assigns them.
    ''' Any reader must check for Nothing before comparing the version or using the URL or notes.
    ''' </summary>
    Public Shared LatestVersionFromServer As Version
    Public Shared DownloadUrlFromServer As String
    Public Shared ReleaseNotesFromServer As String

    ''' <summary>
    ''' InitializeComponent must run before anything touches the controls, because it creates them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base class is disposed even if disposing the components
        ' throws.
        Try
            ' components stays Nothing when the designer added no components, so it is checked
            ' before use.
            If disposing AndAlso components IsNot Nothing Then
                ' Disposing the container also disposes the two timers and ToolTip1, because each
                ' was constructed with Me.components.
                components.Dispose()
            End If
        Finally
            ' The base Form disposal disposes the controls in the form's Controls collection,
            ' which covers the group boxes and their child controls, the menu strip and the status
            ' strip.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBoxNetwork = New System.Windows.Forms.GroupBox()
        Me.GroupBoxRouterLists = New System.Windows.Forms.GroupBox()
        Me.GroupBoxScripts = New System.Windows.Forms.GroupBox()
        Me.GroupBoxCredentials = New System.Windows.Forms.GroupBox()
        Me.GroupBoxSubnet = New System.Windows.Forms.GroupBox()
        Me.GroupBoxExecution = New System.Windows.Forms.GroupBox()
        Me.GroupBoxOutput = New System.Windows.Forms.GroupBox()
        Me.GroupBoxBuildList = New System.Windows.Forms.GroupBox()
        Me.LabelNetworkProfile = New System.Windows.Forms.Label()
        Me.networkComboBox = New System.Windows.Forms.ComboBox()
        Me.deleteNetworkButton = New System.Windows.Forms.Button()
        Me.newNetworkNameTextBox = New System.Windows.Forms.TextBox()
        Me.createNetworkButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.routerListComboBox = New System.Windows.Forms.ComboBox()
        Me.createListButton = New System.Windows.Forms.Button()
        Me.editListButton = New System.Windows.Forms.Button()
        Me.deleteListButton = New System.Windows.Forms.Button()
        Me.refreshListsButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.scriptListComboBox = New System.Windows.Forms.ComboBox()
        Me.createScriptButton = New System.Windows.Forms.Button()
        Me.editScriptButton = New System.Windows.Forms.Button()
        Me.deleteScriptButton = New System.Windows.Forms.Button()
        Me.refreshScriptsButton = New System.Windows.Forms.Button()
        Me.testScriptSingleDeviceButton = New System.Windows.Forms.Button()
        Me.askAiButton = New System.Windows.Forms.Button()
        Me.setApiKeyButton = New System.Windows.Forms.Button()
        Me.scriptHelpButton = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.usernameTextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.passwordTextBox = New System.Windows.Forms.TextBox()
        Me.addCredentialButton = New System.Windows.Forms.Button()
        Me.credentialsListBox = New System.Windows.Forms.ListBox()
        Me.removeCredentialButton = New System.Windows.Forms.Button()
        Me.useSubnetCheckBox = New System.Windows.Forms.CheckBox()
        Me.subnetTextBox = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.portsTextBox = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.concurrencyNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.pingBeforeSshCheckBox = New System.Windows.Forms.CheckBox()
        Me.LabelPingAttempts = New System.Windows.Forms.Label()
        Me.pingAttemptsNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.runButton = New System.Windows.Forms.Button()
        Me.stopButton = New System.Windows.Forms.Button()
        Me.saveOutputCheckBox = New System.Windows.Forms.CheckBox()
        Me.cleanOutputCheckBox = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.outputSubfolderComboBox = New System.Windows.Forms.ComboBox()
        Me.newSubfolderNameTextBox = New System.Windows.Forms.TextBox()
        Me.createOutputSubfolderButton = New System.Windows.Forms.Button()
        Me.showDeviceResponsesButton = New System.Windows.Forms.Button()
        Me.showLogsButton = New System.Windows.Forms.Button()
        Me.buildListCheckBox = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.nameIdentifierTextBox = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.newListNameTextBox = New System.Windows.Forms.TextBox()
        Me.TimeLabel = New System.Windows.Forms.Label()
        Me.logTextBox = New System.Windows.Forms.TextBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemCheckForUpdates = New System.Windows.Forms.ToolStripMenuItem()
        Me.statusStrip = New System.Windows.Forms.StatusStrip()
        Me.toolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.overallToolStripProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.etrToolStripLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.etrRecalculationTimer = New System.Windows.Forms.Timer(Me.components)
        Me.etrDisplayTimer = New System.Windows.Forms.Timer(Me.components)
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.HelpProvider2 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.concurrencyNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pingAttemptsNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxNetwork.SuspendLayout()
        Me.GroupBoxRouterLists.SuspendLayout()
        Me.GroupBoxScripts.SuspendLayout()
        Me.GroupBoxCredentials.SuspendLayout()
        Me.GroupBoxSubnet.SuspendLayout()
        Me.GroupBoxExecution.SuspendLayout()
        Me.GroupBoxOutput.SuspendLayout()
        Me.GroupBoxBuildList.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.statusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxNetwork
        '
        Me.GroupBoxNetwork.Controls.Add(Me.LabelNetworkProfile)
        Me.GroupBoxNetwork.Controls.Add(Me.networkComboBox)
        Me.GroupBoxNetwork.Controls.Add(Me.deleteNetworkButton)
        Me.GroupBoxNetwork.Controls.Add(Me.newNetworkNameTextBox)
        Me.GroupBoxNetwork.Controls.Add(Me.createNetworkButton)
        Me.GroupBoxNetwork.Location = New System.Drawing.Point(12, 30)
        Me.GroupBoxNetwork.Name = "GroupBoxNetwork"
        Me.GroupBoxNetwork.Size = New System.Drawing.Size(485, 85)
        Me.GroupBoxNetwork.Text = "Network Profile"
        '
        'GroupBoxRouterLists
        '
        Me.GroupBoxRouterLists.Controls.Add(Me.Label1)
        Me.GroupBoxRouterLists.Controls.Add(Me.routerListComboBox)
        Me.GroupBoxRouterLists.Controls.Add(Me.createListButton)
        Me.GroupBoxRouterLists.Controls.Add(Me.editListButton)
        Me.GroupBoxRouterLists.Controls.Add(Me.deleteListButton)
        Me.GroupBoxRouterLists.Controls.Add(Me.refreshListsButton)
        Me.GroupBoxRouterLists.Location = New System.Drawing.Point(12, 120)
        Me.GroupBoxRouterLists.Name = "GroupBoxRouterLists"
        Me.GroupBoxRouterLists.Size = New System.Drawing.Size(485, 60)
        Me.GroupBoxRouterLists.Text = "Router Lists"
        '
        'GroupBoxScripts
        '
        Me.GroupBoxScripts.Controls.Add(Me.Label2)
        Me.GroupBoxScripts.Controls.Add(Me.scriptListComboBox)
        Me.GroupBoxScripts.Controls.Add(Me.createScriptButton)
        Me.GroupBoxScripts.Controls.Add(Me.editScriptButton)
        Me.GroupBoxScripts.Controls.Add(Me.deleteScriptButton)
        Me.GroupBoxScripts.Controls.Add(Me.refreshScriptsButton)
        Me.GroupBoxScripts.Controls.Add(Me.testScriptSingleDeviceButton)
        Me.GroupBoxScripts.Controls.Add(Me.askAiButton)
        Me.GroupBoxScripts.Controls.Add(Me.setApiKeyButton)
        Me.GroupBoxScripts.Controls.Add(Me.scriptHelpButton)
        Me.GroupBoxScripts.Location = New System.Drawing.Point(12, 185)
        Me.GroupBoxScripts.Name = "GroupBoxScripts"
        Me.GroupBoxScripts.Size = New System.Drawing.Size(485, 90)
        Me.GroupBoxScripts.Text = "Scripts"
        '
        'GroupBoxCredentials
        '
        Me.GroupBoxCredentials.Controls.Add(Me.Label3)
        Me.GroupBoxCredentials.Controls.Add(Me.usernameTextBox)
        Me.GroupBoxCredentials.Controls.Add(Me.Label4)
        Me.GroupBoxCredentials.Controls.Add(Me.passwordTextBox)
        Me.GroupBoxCredentials.Controls.Add(Me.addCredentialButton)
        Me.GroupBoxCredentials.Controls.Add(Me.credentialsListBox)
        Me.GroupBoxCredentials.Controls.Add(Me.removeCredentialButton)
        Me.GroupBoxCredentials.Location = New System.Drawing.Point(12, 280)
        Me.GroupBoxCredentials.Name = "GroupBoxCredentials"
        Me.GroupBoxCredentials.Size = New System.Drawing.Size(485, 155)
        Me.GroupBoxCredentials.Text = "SSH Credentials"
        '
        'GroupBoxSubnet
        '
        Me.GroupBoxSubnet.Controls.Add(Me.useSubnetCheckBox)
        Me.GroupBoxSubnet.Controls.Add(Me.subnetTextBox)
        Me.GroupBoxSubnet.Location = New System.Drawing.Point(12, 440)
        Me.GroupBoxSubnet.Name = "GroupBoxSubnet"
        Me.GroupBoxSubnet.Size = New System.Drawing.Size(485, 55)
        Me.GroupBoxSubnet.Text = "Subnet Targets"
        '
        'GroupBoxExecution
        '
        Me.GroupBoxExecution.Controls.Add(Me.Label6)
        Me.GroupBoxExecution.Controls.Add(Me.portsTextBox)
        Me.GroupBoxExecution.Controls.Add(Me.Label5)
        Me.GroupBoxExecution.Controls.Add(Me.concurrencyNumericUpDown)
        Me.GroupBoxExecution.Controls.Add(Me.pingBeforeSshCheckBox)
        Me.GroupBoxExecution.Controls.Add(Me.LabelPingAttempts)
        Me.GroupBoxExecution.Controls.Add(Me.pingAttemptsNumericUpDown)
        Me.GroupBoxExecution.Controls.Add(Me.runButton)
        Me.GroupBoxExecution.Controls.Add(Me.stopButton)
        Me.GroupBoxExecution.Location = New System.Drawing.Point(12, 500)
        Me.GroupBoxExecution.Name = "GroupBoxExecution"
        Me.GroupBoxExecution.Size = New System.Drawing.Size(485, 95)
        Me.GroupBoxExecution.Text = "Execution"
        '
        'GroupBoxOutput
        '
        Me.GroupBoxOutput.Controls.Add(Me.saveOutputCheckBox)
        Me.GroupBoxOutput.Controls.Add(Me.cleanOutputCheckBox)
        Me.GroupBoxOutput.Controls.Add(Me.Label9)
        Me.GroupBoxOutput.Controls.Add(Me.outputSubfolderComboBox)
        Me.GroupBoxOutput.Controls.Add(Me.newSubfolderNameTextBox)
        Me.GroupBoxOutput.Controls.Add(Me.createOutputSubfolderButton)
        Me.GroupBoxOutput.Controls.Add(Me.showDeviceResponsesButton)
        Me.GroupBoxOutput.Controls.Add(Me.showLogsButton)
        Me.GroupBoxOutput.Location = New System.Drawing.Point(505, 30)
        Me.GroupBoxOutput.Name = "GroupBoxOutput"
        Me.GroupBoxOutput.Size = New System.Drawing.Size(483, 150)
        Me.GroupBoxOutput.Text = "Output"
        '
        'GroupBoxBuildList
        '
        Me.GroupBoxBuildList.Controls.Add(Me.buildListCheckBox)
        Me.GroupBoxBuildList.Controls.Add(Me.Label7)
        Me.GroupBoxBuildList.Controls.Add(Me.nameIdentifierTextBox)
        Me.GroupBoxBuildList.Controls.Add(Me.Label8)
        Me.GroupBoxBuildList.Controls.Add(Me.newListNameTextBox)
        Me.GroupBoxBuildList.Location = New System.Drawing.Point(505, 185)
        Me.GroupBoxBuildList.Name = "GroupBoxBuildList"
        Me.GroupBoxBuildList.Size = New System.Drawing.Size(483, 90)
        Me.GroupBoxBuildList.Text = "Build New List"
        '
        'LabelNetworkProfile
        '
        Me.LabelNetworkProfile.AutoSize = True
        Me.LabelNetworkProfile.Location = New System.Drawing.Point(10, 25)
        Me.LabelNetworkProfile.Name = "LabelNetworkProfile"
        Me.LabelNetworkProfile.Size = New System.Drawing.Size(95, 15)
        Me.LabelNetworkProfile.Text = "Network Profile:"
        '
        'networkComboBox
        '
        Me.networkComboBox.Location = New System.Drawing.Point(110, 22)
        Me.networkComboBox.Name = "networkComboBox"
        Me.networkComboBox.Size = New System.Drawing.Size(250, 23)
        Me.networkComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'deleteNetworkButton
        '
        Me.deleteNetworkButton.Location = New System.Drawing.Point(366, 21)
        Me.deleteNetworkButton.Name = "deleteNetworkButton"
        Me.deleteNetworkButton.Size = New System.Drawing.Size(104, 25)
        Me.deleteNetworkButton.Text = "Delete Profile"
        Me.deleteNetworkButton.UseVisualStyleBackColor = True
        '
        'newNetworkNameTextBox
        '
        Me.newNetworkNameTextBox.Location = New System.Drawing.Point(110, 53)
        Me.newNetworkNameTextBox.Name = "newNetworkNameTextBox"
        Me.newNetworkNameTextBox.Size = New System.Drawing.Size(250, 23)
        '
        'createNetworkButton
        '
        Me.createNetworkButton.Location = New System.Drawing.Point(366, 52)
        Me.createNetworkButton.Name = "createNetworkButton"
        Me.createNetworkButton.Size = New System.Drawing.Size(104, 25)
        Me.createNetworkButton.Text = "Create Profile"
        Me.createNetworkButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(105, 15)
        Me.Label1.Text = "Router List (CSV):"
        '
        'routerListComboBox
        '
        Me.routerListComboBox.Location = New System.Drawing.Point(120, 22)
        Me.routerListComboBox.Name = "routerListComboBox"
        Me.routerListComboBox.Size = New System.Drawing.Size(140, 23)
        Me.routerListComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'createListButton
        '
        Me.createListButton.Location = New System.Drawing.Point(266, 21)
        Me.createListButton.Name = "createListButton"
        Me.createListButton.Size = New System.Drawing.Size(50, 25)
        Me.createListButton.Text = "New"
        Me.createListButton.UseVisualStyleBackColor = True
        '
        'editListButton
        '
        Me.editListButton.Location = New System.Drawing.Point(318, 21)
        Me.editListButton.Name = "editListButton"
        Me.editListButton.Size = New System.Drawing.Size(50, 25)
        Me.editListButton.Text = "Edit"
        Me.editListButton.UseVisualStyleBackColor = True
        '
        'deleteListButton
        '
        Me.deleteListButton.Location = New System.Drawing.Point(370, 21)
        Me.deleteListButton.Name = "deleteListButton"
        Me.deleteListButton.Size = New System.Drawing.Size(50, 25)
        Me.deleteListButton.Text = "Delete"
        Me.deleteListButton.UseVisualStyleBackColor = True
        '
        'refreshListsButton
        '
        Me.refreshListsButton.Location = New System.Drawing.Point(422, 21)
        Me.refreshListsButton.Name = "refreshListsButton"
        Me.refreshListsButton.Size = New System.Drawing.Size(58, 25)
        Me.refreshListsButton.Text = "Refresh"
        Me.refreshListsButton.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 15)
        Me.Label2.Text = "Script:"
        '
        'scriptListComboBox
        '
        Me.scriptListComboBox.Location = New System.Drawing.Point(120, 22)
        Me.scriptListComboBox.Name = "scriptListComboBox"
        Me.scriptListComboBox.Size = New System.Drawing.Size(140, 23)
        Me.scriptListComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'createScriptButton
        '
        Me.createScriptButton.Location = New System.Drawing.Point(266, 21)
        Me.createScriptButton.Name = "createScriptButton"
        Me.createScriptButton.Size = New System.Drawing.Size(50, 25)
        Me.createScriptButton.Text = "New"
        Me.createScriptButton.UseVisualStyleBackColor = True
        '
        'editScriptButton
        '
        Me.editScriptButton.Location = New System.Drawing.Point(318, 21)
        Me.editScriptButton.Name = "editScriptButton"
        Me.editScriptButton.Size = New System.Drawing.Size(50, 25)
        Me.editScriptButton.Text = "Edit"
        Me.editScriptButton.UseVisualStyleBackColor = True
        '
        'deleteScriptButton
        '
        Me.deleteScriptButton.Location = New System.Drawing.Point(370, 21)
        Me.deleteScriptButton.Name = "deleteScriptButton"
        Me.deleteScriptButton.Size = New System.Drawing.Size(50, 25)
        Me.deleteScriptButton.Text = "Delete"
        Me.deleteScriptButton.UseVisualStyleBackColor = True
        '
        'refreshScriptsButton
        '
        Me.refreshScriptsButton.Location = New System.Drawing.Point(422, 21)
        Me.refreshScriptsButton.Name = "refreshScriptsButton"
        Me.refreshScriptsButton.Size = New System.Drawing.Size(58, 25)
        Me.refreshScriptsButton.Text = "Refresh"
        Me.refreshScriptsButton.UseVisualStyleBackColor = True
        '
        'testScriptSingleDeviceButton
        '
        Me.testScriptSingleDeviceButton.Location = New System.Drawing.Point(120, 54)
        Me.testScriptSingleDeviceButton.Name = "testScriptSingleDeviceButton"
        Me.testScriptSingleDeviceButton.Size = New System.Drawing.Size(110, 25)
        Me.testScriptSingleDeviceButton.Text = "Test on Device"
        Me.testScriptSingleDeviceButton.UseVisualStyleBackColor = True
        '
        'askAiButton
        '
        Me.askAiButton.Location = New System.Drawing.Point(236, 54)
        Me.askAiButton.Name = "askAiButton"
        Me.askAiButton.Size = New System.Drawing.Size(75, 25)
        Me.askAiButton.Text = "Ask AI"
        Me.askAiButton.UseVisualStyleBackColor = True
        '
        'setApiKeyButton
        '
        Me.setApiKeyButton.Location = New System.Drawing.Point(317, 54)
        Me.setApiKeyButton.Name = "setApiKeyButton"
        Me.setApiKeyButton.Size = New System.Drawing.Size(85, 25)
        Me.setApiKeyButton.Text = "AI API Key"
        Me.setApiKeyButton.UseVisualStyleBackColor = True
        '
        'scriptHelpButton
        '
        Me.scriptHelpButton.Location = New System.Drawing.Point(408, 54)
        Me.scriptHelpButton.Name = "scriptHelpButton"
        Me.scriptHelpButton.Size = New System.Drawing.Size(62, 25)
        Me.scriptHelpButton.Text = "Help"
        Me.scriptHelpButton.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 15)
        Me.Label3.Text = "Username:"
        '
        'usernameTextBox
        '
        Me.usernameTextBox.Location = New System.Drawing.Point(80, 22)
        Me.usernameTextBox.Name = "usernameTextBox"
        Me.usernameTextBox.Size = New System.Drawing.Size(160, 23)
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 15)
        Me.Label4.Text = "Password:"
        '
        'passwordTextBox
        '
        Me.passwordTextBox.Location = New System.Drawing.Point(80, 53)
        Me.passwordTextBox.Name = "passwordTextBox"
        Me.passwordTextBox.Size = New System.Drawing.Size(160, 23)
        Me.passwordTextBox.PasswordChar = "*"c
        '
        'addCredentialButton
        '
        Me.addCredentialButton.Location = New System.Drawing.Point(80, 84)
        Me.addCredentialButton.Name = "addCredentialButton"
        Me.addCredentialButton.Size = New System.Drawing.Size(160, 25)
        Me.addCredentialButton.Text = "Add Credential"
        Me.addCredentialButton.UseVisualStyleBackColor = True
        '
        'credentialsListBox
        '
        Me.credentialsListBox.Location = New System.Drawing.Point(250, 22)
        Me.credentialsListBox.Name = "credentialsListBox"
        Me.credentialsListBox.Size = New System.Drawing.Size(220, 94)
        Me.credentialsListBox.IntegralHeight = False
        '
        'removeCredentialButton
        '
        Me.removeCredentialButton.Location = New System.Drawing.Point(250, 121)
        Me.removeCredentialButton.Name = "removeCredentialButton"
        Me.removeCredentialButton.Size = New System.Drawing.Size(220, 25)
        Me.removeCredentialButton.Text = "Remove Credential"
        Me.removeCredentialButton.UseVisualStyleBackColor = True
        '
        'useSubnetCheckBox
        '
        Me.useSubnetCheckBox.AutoSize = True
        Me.useSubnetCheckBox.Location = New System.Drawing.Point(10, 24)
        Me.useSubnetCheckBox.Name = "useSubnetCheckBox"
        Me.useSubnetCheckBox.Size = New System.Drawing.Size(150, 19)
        Me.useSubnetCheckBox.Text = "Use Subnet(s) Instead"
        '
        'subnetTextBox
        '
        Me.subnetTextBox.Location = New System.Drawing.Point(170, 22)
        Me.subnetTextBox.Name = "subnetTextBox"
        Me.subnetTextBox.Size = New System.Drawing.Size(300, 23)
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 25)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(38, 15)
        Me.Label6.Text = "Ports:"
        '
        'portsTextBox
        '
        Me.portsTextBox.Location = New System.Drawing.Point(90, 22)
        Me.portsTextBox.Name = "portsTextBox"
        Me.portsTextBox.Size = New System.Drawing.Size(100, 23)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(200, 25)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(77, 15)
        Me.Label5.Text = "Concurrency:"
        '
        'concurrencyNumericUpDown
        '
        Me.concurrencyNumericUpDown.Location = New System.Drawing.Point(280, 22)
        Me.concurrencyNumericUpDown.Name = "concurrencyNumericUpDown"
        Me.concurrencyNumericUpDown.Size = New System.Drawing.Size(50, 23)
        Me.concurrencyNumericUpDown.Minimum = 1
        Me.concurrencyNumericUpDown.Maximum = 100
        Me.concurrencyNumericUpDown.Value = 10
        '
        'pingBeforeSshCheckBox
        '
        Me.pingBeforeSshCheckBox.AutoSize = True
        Me.pingBeforeSshCheckBox.Location = New System.Drawing.Point(10, 57)
        Me.pingBeforeSshCheckBox.Name = "pingBeforeSshCheckBox"
        Me.pingBeforeSshCheckBox.Size = New System.Drawing.Size(115, 19)
        Me.pingBeforeSshCheckBox.Text = "Ping before SSH"
        '
        'LabelPingAttempts
        '
        Me.LabelPingAttempts.AutoSize = True
        Me.LabelPingAttempts.Location = New System.Drawing.Point(200, 59)
        Me.LabelPingAttempts.Name = "LabelPingAttempts"
        Me.LabelPingAttempts.Size = New System.Drawing.Size(59, 15)
        Me.LabelPingAttempts.Text = "Attempts:"
        '
        'pingAttemptsNumericUpDown
        '
        Me.pingAttemptsNumericUpDown.Location = New System.Drawing.Point(280, 56)
        Me.pingAttemptsNumericUpDown.Name = "pingAttemptsNumericUpDown"
        Me.pingAttemptsNumericUpDown.Size = New System.Drawing.Size(50, 23)
        Me.pingAttemptsNumericUpDown.Minimum = 1
        Me.pingAttemptsNumericUpDown.Maximum = 10
        Me.pingAttemptsNumericUpDown.Value = 1
        '
        'runButton
        '
        Me.runButton.Location = New System.Drawing.Point(340, 18)
        Me.runButton.Name = "runButton"
        Me.runButton.Size = New System.Drawing.Size(130, 32)
        Me.runButton.Text = "Run"
        Me.runButton.UseVisualStyleBackColor = True
        '
        'stopButton
        '
        Me.stopButton.Location = New System.Drawing.Point(340, 55)
        Me.stopButton.Name = "stopButton"
        Me.stopButton.Size = New System.Drawing.Size(130, 28)
        Me.stopButton.Enabled = False
        Me.stopButton.Text = "Stop"
        Me.stopButton.UseVisualStyleBackColor = True
        '
        'saveOutputCheckBox
        '
        Me.saveOutputCheckBox.AutoSize = True
        Me.saveOutputCheckBox.Location = New System.Drawing.Point(10, 24)
        Me.saveOutputCheckBox.Name = "saveOutputCheckBox"
        Me.saveOutputCheckBox.Size = New System.Drawing.Size(93, 19)
        Me.saveOutputCheckBox.Text = "Save Output"
        '
        'cleanOutputCheckBox
        '
        Me.cleanOutputCheckBox.AutoSize = True
        Me.cleanOutputCheckBox.Location = New System.Drawing.Point(130, 24)
        Me.cleanOutputCheckBox.Name = "cleanOutputCheckBox"
        Me.cleanOutputCheckBox.Size = New System.Drawing.Size(200, 19)
        Me.cleanOutputCheckBox.Text = "Clean Output (raw output only)"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(10, 55)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 15)
        Me.Label9.Text = "Output Subfolder:"
        '
        'outputSubfolderComboBox
        '
        Me.outputSubfolderComboBox.Location = New System.Drawing.Point(120, 52)
        Me.outputSubfolderComboBox.Name = "outputSubfolderComboBox"
        Me.outputSubfolderComboBox.Size = New System.Drawing.Size(350, 23)
        Me.outputSubfolderComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'newSubfolderNameTextBox
        '
        Me.newSubfolderNameTextBox.Location = New System.Drawing.Point(120, 84)
        Me.newSubfolderNameTextBox.Name = "newSubfolderNameTextBox"
        Me.newSubfolderNameTextBox.Size = New System.Drawing.Size(235, 23)
        '
        'createOutputSubfolderButton
        '
        Me.createOutputSubfolderButton.Location = New System.Drawing.Point(361, 83)
        Me.createOutputSubfolderButton.Name = "createOutputSubfolderButton"
        Me.createOutputSubfolderButton.Size = New System.Drawing.Size(109, 25)
        Me.createOutputSubfolderButton.Text = "Create Subfolder"
        Me.createOutputSubfolderButton.UseVisualStyleBackColor = True
        '
        'showDeviceResponsesButton
        '
        Me.showDeviceResponsesButton.Location = New System.Drawing.Point(10, 115)
        Me.showDeviceResponsesButton.Name = "showDeviceResponsesButton"
        Me.showDeviceResponsesButton.Size = New System.Drawing.Size(225, 25)
        Me.showDeviceResponsesButton.Text = "Show Device Responses"
        Me.showDeviceResponsesButton.UseVisualStyleBackColor = True
        '
        'showLogsButton
        '
        Me.showLogsButton.Location = New System.Drawing.Point(245, 115)
        Me.showLogsButton.Name = "showLogsButton"
        Me.showLogsButton.Size = New System.Drawing.Size(225, 25)
        Me.showLogsButton.Text = "Show Logs"
        Me.showLogsButton.UseVisualStyleBackColor = True
        '
        'buildListCheckBox
        '
        Me.buildListCheckBox.AutoSize = True
        Me.buildListCheckBox.Location = New System.Drawing.Point(10, 24)
        Me.buildListCheckBox.Name = "buildListCheckBox"
        Me.buildListCheckBox.Size = New System.Drawing.Size(190, 19)
        Me.buildListCheckBox.Text = "Build New List from Output"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 58)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(95, 15)
        Me.Label7.Text = "Name Identifier:"
        '
        'nameIdentifierTextBox
        '
        Me.nameIdentifierTextBox.Location = New System.Drawing.Point(110, 55)
        Me.nameIdentifierTextBox.Name = "nameIdentifierTextBox"
        Me.nameIdentifierTextBox.Size = New System.Drawing.Size(120, 23)
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(240, 58)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(97, 15)
        Me.Label8.Text = "New List Name:"
        '
        'newListNameTextBox
        '
        Me.newListNameTextBox.Location = New System.Drawing.Point(345, 55)
        Me.newListNameTextBox.Name = "newListNameTextBox"
        Me.newListNameTextBox.Size = New System.Drawing.Size(125, 23)
        '
        'TimeLabel
        '
        Me.TimeLabel.AutoSize = True
        Me.TimeLabel.Location = New System.Drawing.Point(505, 280)
        Me.TimeLabel.Name = "TimeLabel"
        Me.TimeLabel.Size = New System.Drawing.Size(0, 15)
        Me.TimeLabel.Text = ""
        '
        'logTextBox
        '
        Me.logTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.logTextBox.Location = New System.Drawing.Point(505, 298)
        Me.logTextBox.Name = "logTextBox"
        Me.logTextBox.Size = New System.Drawing.Size(483, 297)
        Me.logTextBox.Multiline = True
        Me.logTextBox.ReadOnly = True
        Me.logTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.logTextBox.WordWrap = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1000, 24)
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemCheckForUpdates})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'ToolStripMenuItemCheckForUpdates
        '
        Me.ToolStripMenuItemCheckForUpdates.Name = "ToolStripMenuItemCheckForUpdates"
        Me.ToolStripMenuItemCheckForUpdates.Text = "Check for &Updates"
        '
        'statusStrip
        '
        Me.statusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolStripStatusLabel, Me.overallToolStripProgressBar, Me.etrToolStripLabel})
        Me.statusStrip.Location = New System.Drawing.Point(0, 603)
        Me.statusStrip.Name = "statusStrip"
        Me.statusStrip.Size = New System.Drawing.Size(1000, 22)
        '
        'toolStripStatusLabel
        '
        Me.toolStripStatusLabel.Name = "toolStripStatusLabel"
        Me.toolStripStatusLabel.Text = "Global Progress: Idle"
        '
        'overallToolStripProgressBar
        '
        Me.overallToolStripProgressBar.Name = "overallToolStripProgressBar"
        Me.overallToolStripProgressBar.Size = New System.Drawing.Size(300, 16)
        Me.overallToolStripProgressBar.Visible = False
        '
        'etrToolStripLabel
        '
        Me.etrToolStripLabel.Name = "etrToolStripLabel"
        Me.etrToolStripLabel.Text = "ETR: --:--:--"
        Me.etrToolStripLabel.Visible = False
        '
        'etrRecalculationTimer
        '
        Me.etrRecalculationTimer.Interval = 5000
        '
        'etrDisplayTimer
        '
        Me.etrDisplayTimer.Interval = 1000
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 625)
        Me.Controls.Add(Me.TimeLabel)
        Me.Controls.Add(Me.logTextBox)
        Me.Controls.Add(Me.GroupBoxNetwork)
        Me.Controls.Add(Me.GroupBoxRouterLists)
        Me.Controls.Add(Me.GroupBoxScripts)
        Me.Controls.Add(Me.GroupBoxCredentials)
        Me.Controls.Add(Me.GroupBoxSubnet)
        Me.Controls.Add(Me.GroupBoxExecution)
        Me.Controls.Add(Me.GroupBoxOutput)
        Me.Controls.Add(Me.GroupBoxBuildList)
        Me.Controls.Add(Me.statusStrip)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(1016, 560)
        Me.Name = "Form1"
        Me.Text = "SelmeNix - Mass SSH Script Runner"
        CType(Me.concurrencyNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pingAttemptsNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxNetwork.ResumeLayout(False)
        Me.GroupBoxNetwork.PerformLayout()
        Me.GroupBoxRouterLists.ResumeLayout(False)
        Me.GroupBoxRouterLists.PerformLayout()
        Me.GroupBoxScripts.ResumeLayout(False)
        Me.GroupBoxScripts.PerformLayout()
        Me.GroupBoxCredentials.ResumeLayout(False)
        Me.GroupBoxCredentials.PerformLayout()
        Me.GroupBoxSubnet.ResumeLayout(False)
        Me.GroupBoxSubnet.PerformLayout()
        Me.GroupBoxExecution.ResumeLayout(False)
        Me.GroupBoxExecution.PerformLayout()
        Me.GroupBoxOutput.ResumeLayout(False)
        Me.GroupBoxOutput.PerformLayout()
        Me.GroupBoxBuildList.ResumeLayout(False)
        Me.GroupBoxBuildList.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.statusStrip.ResumeLayout(False)
        Me.statusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
