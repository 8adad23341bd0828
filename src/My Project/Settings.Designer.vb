Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The add-in's user settings (My Project\Settings.settings).
    ''' </summary>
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
        Public Property sUserName() As String
            Get
                Return CType(Me("sUserName"), String)
            End Get
            Set
                Me("sUserName") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property sPassword() As String
            Get
                Return CType(Me("sPassword"), String)
            End Get
            Set
                Me("sPassword") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Element")>
        Public Property sIsElementMode() As String
            Get
                Return CType(Me("sIsElementMode"), String)
            End Get
            Set
                Me("sIsElementMode") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("30")>
        Public Property iRefreshFocus4() As Integer
            Get
                Return CType(Me("iRefreshFocus4"), Integer)
            End Get
            Set
                Me("iRefreshFocus4") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("90")>
        Public Property iRefreshOutFocus4() As Integer
            Get
                Return CType(Me("iRefreshOutFocus4"), Integer)
            End Get
            Set
                Me("iRefreshOutFocus4") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property bAutoReloadKNTable4() As Boolean
            Get
                Return CType(Me("bAutoReloadKNTable4"), Boolean)
            End Get
            Set
                Me("bAutoReloadKNTable4") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8733/SpecDocExport")>
        Public Property sServiceAddress() As String
            Get
                Return CType(Me("sServiceAddress"), String)
            End Get
            Set
                Me("sServiceAddress") = Value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.MasterKeyver2_2022.My.MySettings
            Get
                Return Global.MasterKeyver2_2022.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
