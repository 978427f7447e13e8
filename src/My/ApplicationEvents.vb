Namespace My

    Partial Friend Class MyApplication

        ' Startup: fills the globals before the main window is created; an unknown user ends the program.
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            e.Cancel = Not Init_Globals(e.CommandLine)
        End Sub

    End Class

End Namespace
