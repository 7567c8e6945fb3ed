Namespace My
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.淘客采集大师.My.MySettings
            Get
                ' Every access through My.Settings returns the one shared Default instance of
                ' MySettings.
                Return Global.淘客采集大师.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
