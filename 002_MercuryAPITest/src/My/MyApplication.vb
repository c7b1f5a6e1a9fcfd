Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' The settings live in the reader library, so they are saved here when SaveMySettingsOnExit
        ''' asks for it.
        ''' </summary>
        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shutdown
            If Not SaveMySettingsOnExit Then Return
            ' Mono saves a value that was read but never set as empty, which would lose LastPC's
            ' default; setting each value to itself keeps it.
            For Each Value As Configuration.SettingsPropertyValue In My.Settings.PropertyValues
                Value.PropertyValue = Value.PropertyValue
            Next
            My.Settings.Save()
        End Sub

    End Class

    ''' <summary>
    ''' My.Settings: the settings class lives in the reader library.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
