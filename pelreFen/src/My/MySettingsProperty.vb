Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.pelreFen.My.MySettings
            Get
                Return Global.pelreFen.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
