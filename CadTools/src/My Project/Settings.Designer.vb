Namespace My
    ''' <summary>The plug-in's settings, kept for each user.</summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        ''' <summary>The folder that the batch command last took drawings from.</summary>
        <Global.System.Configuration.UserScopedSetting(), Global.System.Configuration.DefaultSettingValue("")>
        Public Property OpenDwgsPath() As String
            Get
                Return CType(Me("OpenDwgsPath"), String)
            End Get
            Set(ByVal value As String)
                Me("OpenDwgsPath") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.CadTools.My.MySettings
            Get
                Return Global.CadTools.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
