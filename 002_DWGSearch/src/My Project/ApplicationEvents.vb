Namespace My
    ' Startup: the start report, then the trial extension, before Form1 is shown.
    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            SendAppStartPing()
            CheckTrialExpiry()
        End Sub

    End Class
End Namespace
