Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' The settings live in the reader library, so they are saved here when SaveMySettingsOnExit
        ''' asks for it.
        ''' </summary>
        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shutdown
            If SaveMySettingsOnExit Then AppResources.ApplicationSettings.Settings.Save()
        End Sub

    End Class

End Namespace
