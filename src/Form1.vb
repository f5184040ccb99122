Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports System.Net.Sockets
Imports System.Threading
Imports System.Collections.Concurrent
Imports System.Diagnostics
Imports Renci.SshNet
Imports System.ComponentModel
Imports System.Text.Json
Imports System.Net.Http
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography
Imports System.Xml

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents routerListComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents createListButton As System.Windows.Forms.Button
    Friend WithEvents refreshListsButton As System.Windows.Forms.Button
    Friend WithEvents editListButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents editScriptButton As System.Windows.Forms.Button
    Friend WithEvents refreshScriptsButton As System.Windows.Forms.Button
    Friend WithEvents createScriptButton As System.Windows.Forms.Button
    Friend WithEvents scriptListComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents usernameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents passwordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents addCredentialButton As System.Windows.Forms.Button
    Friend WithEvents credentialsListBox As System.Windows.Forms.ListBox
    Friend WithEvents removeCredentialButton As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents concurrencyNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents runButton As System.Windows.Forms.Button
    Friend WithEvents logTextBox As System.Windows.Forms.TextBox
    Friend WithEvents showLogsButton As System.Windows.Forms.Button
    Friend WithEvents saveOutputCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents showDeviceResponsesButton As System.Windows.Forms.Button
    Friend WithEvents stopButton As System.Windows.Forms.Button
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

    Private Const APP_NAME As String = "MassUpdaterSSH"
    Private Const ROOT_OUTPUT_FOLDER_DISPLAY_TEXT As String = "(Save to Root Device Responses Folder)"
    Private Const NETWORKS_SUBFOLDER_NAME As String = "networks"
    Private Const DEFAULT_NETWORK_PROFILE_NAME As String = "Default"
    Private Const GLOBAL_SCRIPTS_FOLDER_NAME As String = "scripts"
    Private Const LOGS_SUBFOLDER_NAME_CONST As String = "logs"
    Private Const ROUTERS_SUBFOLDER_NAME_CONST As String = "routers"
    Private Const DEVICE_RESPONSES_SUBFOLDER_NAME_CONST As String = "device-responses"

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
    Private ReadOnly credentialsFileName As String = "ssh_creds.json"
    ''' <summary>
    ''' Starts as Nothing, so anything that cancels through it must check for Nothing first.
    ''' </summary>
    Private cts As CancellationTokenSource = Nothing
    Friend WithEvents etrRecalculationTimer As System.Windows.Forms.Timer
    Friend WithEvents etrDisplayTimer As System.Windows.Forms.Timer
    Private devicesProcessedCount As Integer
    Private totalDevicesToProcess As Integer
    Private processStartTime As DateTime
    ''' <summary>
    ''' MinValue lets an unset value be told apart from any real duration or time.
    ''' </summary>
    Private lastCalculatedEtrValue As TimeSpan = TimeSpan.MinValue
    Private timeOfLastEtrRecalculation As DateTime = DateTime.MinValue
    ''' <summary>
    ''' CurrentUser scope means only the same Windows account can decrypt what was protected.
    ''' Changing this or the entropy after credentials are saved would leave the existing file
    ''' unreadable.
    ''' </summary>
    Private ReadOnly dpapiScope As DataProtectionScope = DataProtectionScope.CurrentUser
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
    Private Const UPDATE_XML_URL As String = "https://updates.example/massupdater-update.xml"

    ''' <summary>
    ''' These are Shared, so they are one set for the whole process, readable without a Form1
    ''' instance.
    ''' </summary>
    Public Shared IsMandatoryUpdate As Boolean = False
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
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
