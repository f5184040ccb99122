Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property


        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property UserGeminiApiKey() As String
            Get
                Return CType(Me("UserGeminiApiKey"), String)
            End Get
            Set
                Me("UserGeminiApiKey") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property UserSelectedGeminiModel() As String
            Get
                Return CType(Me("UserSelectedGeminiModel"), String)
            End Get
            Set
                Me("UserSelectedGeminiModel") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Default")>
        Public Property LastSelectedNetwork() As String
            Get
                Return CType(Me("LastSelectedNetwork"), String)
            End Get
            Set
                Me("LastSelectedNetwork") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastSubnetText() As String
            Get
                Return CType(Me("LastSubnetText"), String)
            End Get
            Set
                Me("LastSubnetText") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastNameIdentifierText() As String
            Get
                Return CType(Me("LastNameIdentifierText"), String)
            End Get
            Set
                Me("LastNameIdentifierText") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastNewListNameText() As String
            Get
                Return CType(Me("LastNewListNameText"), String)
            End Get
            Set
                Me("LastNewListNameText") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("22")>
        Public Property LastPortsText() As String
            Get
                Return CType(Me("LastPortsText"), String)
            End Get
            Set
                Me("LastPortsText") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastRouterListSelection() As String
            Get
                Return CType(Me("LastRouterListSelection"), String)
            End Get
            Set
                Me("LastRouterListSelection") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastScriptListSelection() As String
            Get
                Return CType(Me("LastScriptListSelection"), String)
            End Get
            Set
                Me("LastScriptListSelection") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LastOutputSubfolder() As String
            Get
                Return CType(Me("LastOutputSubfolder"), String)
            End Get
            Set
                Me("LastOutputSubfolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property LastUseSubnetState() As Boolean
            Get
                Return CType(Me("LastUseSubnetState"), Boolean)
            End Get
            Set
                Me("LastUseSubnetState") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property LastSaveOutputState() As Boolean
            Get
                Return CType(Me("LastSaveOutputState"), Boolean)
            End Get
            Set
                Me("LastSaveOutputState") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property LastPingBeforeSshState() As Boolean
            Get
                Return CType(Me("LastPingBeforeSshState"), Boolean)
            End Get
            Set
                Me("LastPingBeforeSshState") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property LastBuildListState() As Boolean
            Get
                Return CType(Me("LastBuildListState"), Boolean)
            End Get
            Set
                Me("LastBuildListState") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property LastCleanOutputState() As Boolean
            Get
                Return CType(Me("LastCleanOutputState"), Boolean)
            End Get
            Set
                Me("LastCleanOutputState") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("10")>
        Public Property LastConcurrencyValue() As Decimal
            Get
                Return CType(Me("LastConcurrencyValue"), Decimal)
            End Get
            Set
                Me("LastConcurrencyValue") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("1")>
        Public Property LastPingAttempts() As Integer
            Get
                Return CType(Me("LastPingAttempts"), Integer)
            End Get
            Set
                Me("LastPingAttempts") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("https://updates.example/massupdater-update.xml")>
        Public ReadOnly Property UpdateXmlUrl() As String
            Get
                Return CType(Me("UpdateXmlUrl"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("https://generativelanguage.googleapis.com/v1beta/")>
        Public ReadOnly Property GeminiApiBaseUrl() As String
            Get
                Return CType(Me("GeminiApiBaseUrl"), String)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.SelmeNix.My.MySettings
            Get
                Return Global.SelmeNix.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
