Namespace My

    ''' <summary>
    ''' The panel's user-scoped settings: the server address, user name, encrypted password and
    ''' token of the last login.
    ''' </summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' One shared instance serves the whole process. ApplicationSettingsBase.Synchronized wraps
        ''' it so each member access takes a lock, and every caller of Default or My.Settings reads
        ''' and writes the same values.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property URL() As String
            Get
                ' The indexer key must match the property name exactly, because
                ' ApplicationSettingsBase finds the setting by that name, so renaming only one of
                ' them breaks both reading and writing. Being user-scoped, the value is kept per
                ' user and is written out only when Save is called, as WPFLogin does after a login
                ' succeeds.
                Return CType(Me("URL"), String)
            End Get
            Set(value As String)
                Me("URL") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property USER_NAME() As String
            Get
                Return CType(Me("USER_NAME"), String)
            End Get
            Set(value As String)
                Me("USER_NAME") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property PASSWORD() As String
            Get
                ' Holds what WPFLogin stores here: the result of CEncryption.Encrypt on the typed
                ' password, not the password itself.
                Return CType(Me("PASSWORD"), String)
            End Get
            Set(value As String)
                Me("PASSWORD") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property TOKEN() As String
            Get
                Return CType(Me("TOKEN"), String)
            End Get
            Set(value As String)
                Me("TOKEN") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Gives the settings as My.Settings.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                ' Returns the same synchronized instance as MySettings.Default. HideModuleName
                ' lets callers write My.Settings.URL without naming the module.
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
