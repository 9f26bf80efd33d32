Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Calls Form1's instance check at application startup, before the main form is created and
        ''' shown.
        ''' </summary>
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Form1.CheckForExistingInstance()
        End Sub
    End Class
End Namespace
