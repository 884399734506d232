Namespace My

    ''' <summary>
    ''' Application-wide events. An error that no handler caught is handed to Main.UnexpectedError,
    ''' which offers to report it, and the program keeps running.
    ''' </summary>
    Partial Friend Class MyApplication

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            e.ExitApplication = False
            ' Mono keeps Application.ThreadException as one event for every thread, so a MyApplication
            ' that another thread makes through My.Application hears the same error: only the
            ' running one asks.
            If Me Is My.Application Then Global.WelnoRix.Main.UnexpectedError(e.Exception)
        End Sub

    End Class

End Namespace
