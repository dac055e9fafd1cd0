Namespace My
    ''' <summary>Gives My.Settings.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                ' Creates nothing: each read passes on whatever MySettings.Default holds at that
                ' moment.
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
