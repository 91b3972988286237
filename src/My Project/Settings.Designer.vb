Namespace My
''' <summary>The plug-in's user settings, kept between runs.</summary>
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)
    <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("False")>
    Public Property CopyToClipboard() As Boolean
        Get
            Return CType(Me("CopyToClipboard"), Boolean)
        End Get
        Set
            Me("CopyToClipboard") = Value
        End Set
    End Property
    <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("False")>
    Public Property CreateBlock() As Boolean
        Get
            Return CType(Me("CreateBlock"), Boolean)
        End Get
        Set
            Me("CreateBlock") = Value
        End Set
    End Property
End Class

<Global.Microsoft.VisualBasic.HideModuleName()>
Friend Module MySettingsProperty
    Friend ReadOnly Property Settings() As MySettings
        Get
            Return MySettings.Default
        End Get
    End Property
End Module
End Namespace
