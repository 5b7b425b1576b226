' The My.Settings property that My/MySettings.Designer.vb uses (the settings designer's module;
' same as 013_WindowsApplication1/src/My/Settings.Designer.vb).
Namespace My
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.ZALVERIX_7.My.MySettings
            Get
                Return Global.ZALVERIX_7.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
