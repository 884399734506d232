Namespace My

    ''' <summary>
    ''' Application-wide events. An error that no handler caught is handed to Main.UnexpectedError,
    ''' which offers to report it, and the program keeps running.
    ''' </summary>
    Partial Friend Class MyApplication

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            e.ExitApplication = False
            Global.WelnoRix.Main.UnexpectedError(e.Exception)
        End Sub

    End Class

End Namespace
