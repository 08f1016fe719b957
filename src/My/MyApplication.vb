' Hooks the application's startup and shutdown events: startup runs modGenerale.InitApp, and
' shutdown disposes both log objects, empties the temp folder, then forces a garbage collection.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shutdown
            modGenerale.Log.Dispose()
            modGenerale.LogError.Dispose()
            modGenerale.EmptyTempFolder()
            GC.Collect()
        End Sub

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            modGenerale.InitApp()
        End Sub
    End Class
End Namespace
