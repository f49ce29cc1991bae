Namespace My

    ' The My.Settings property for MySettings (MySettings.Designer.vb defines no settings).
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.TextureOptimization.My.MySettings
            Get
                Return Global.TextureOptimization.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
