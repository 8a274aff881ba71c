Namespace My

    ''' <summary>
    ''' Application settings of the library; the values are the defaults below unless the
    ''' program's configuration file overrides them.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' Culture of the administration window (PMapps).
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("en-US")>
        Public Property PMAdminLanguage() As String
            Get
                Return CType(Me("PMAdminLanguage"), String)
            End Get
            Set(ByVal value As String)
                Me("PMAdminLanguage") = value
            End Set
        End Property

        ''' <summary>
        ''' Number of rows the project and list grids read at most (SELECT TOP n).
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("1000")>
        Public ReadOnly Property PMMaxNumberOfGridRows() As Integer
            Get
                Return CType(Me("PMMaxNumberOfGridRows"), Integer)
            End Get
        End Property

        ''' <summary>
        ''' Password (encrypted with LorsaTro.Common.Crypto) that CreateSQLScript writes for the
        ''' database user of a new ProMo+ database; empty unless the configuration file gives one.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public ReadOnly Property DSP() As String
            Get
                Return CType(Me("DSP"), String)
            End Get
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.ProMoPlus.Apps.My.MySettings
            Get
                Return Global.ProMoPlus.Apps.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
