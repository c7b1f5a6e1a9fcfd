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
            For Each Value As Configuration.SettingsPropertyValue In AppResources.ApplicationSettings.Settings.PropertyValues
                Value.PropertyValue = Value.PropertyValue
            Next
            AppResources.ApplicationSettings.Settings.Save()
        End Sub

    End Class

End Namespace
