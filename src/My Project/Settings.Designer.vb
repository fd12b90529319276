Namespace My
    'User-scoped settings of PelleLia: General.SaveSettings keeps them for the user.
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Partial Public NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property AcceptedEULA() As Boolean
            Get
                Return CType(Me("AcceptedEULA"), Boolean)
            End Get
            Set
                Me("AcceptedEULA") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Account_ID() As String
            Get
                Return CType(Me("Account_ID"), String)
            End Get
            Set
                Me("Account_ID") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property Installed_Excel() As Boolean
            Get
                Return CType(Me("Installed_Excel"), Boolean)
            End Get
            Set
                Me("Installed_Excel") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property Installed_Word() As Boolean
            Get
                Return CType(Me("Installed_Word"), Boolean)
            End Get
            Set
                Me("Installed_Word") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property Installed_ShellFpc() As Boolean
            Get
                Return CType(Me("Installed_ShellFpc"), Boolean)
            End Get
            Set
                Me("Installed_ShellFpc") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property License_Paid() As Boolean
            Get
                Return CType(Me("License_Paid"), Boolean)
            End Get
            Set
                Me("License_Paid") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8125/")>
        Public Property Server_Url() As String
            Get
                Return CType(Me("Server_Url"), String)
            End Get
            Set
                Me("Server_Url") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property EnableSelfUpdate() As Boolean
            Get
                Return CType(Me("EnableSelfUpdate"), Boolean)
            End Get
            Set
                Me("EnableSelfUpdate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("%CommonProgramFiles%\microsoft shared\VSTO\10.0\VSTOInstaller.exe")>
        Public Property VSTOInstaller_Path() As String
            Get
                Return CType(Me("VSTOInstaller_Path"), String)
            End Get
            Set
                Me("VSTOInstaller_Path") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LocalInstall_Folder() As String
            Get
                Return CType(Me("LocalInstall_Folder"), String)
            End Get
            Set
                Me("LocalInstall_Folder") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Public Module MySettingsProperty
        Public ReadOnly Property Settings() As Global.PelleLia.My.MySettings
            Get
                Return Global.PelleLia.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
