' Starts the stand-ins for the program's servers on loopback, and stops them when a line "quit" is
' read; with standard input closed they run until the process is ended.

Module Program

    ''' <summary>
    ''' Stubs.exe [folder]: the sign-in server on 17001, the upload server on 17002 and the web
    ''' server on 17080, as the program's settings expect. Data is kept in folder (default
    ''' stubs/data beside the accounts and version files).
    ''' </summary>
    Public Sub Main(ByVal args As String())
        Dim home As String = AppDomain.CurrentDomain.BaseDirectory
        Dim stubs As String = Path.GetFullPath(Path.Combine(home, "..", "..", ".."))
        Dim folder As String = If(args.Length > 0, args(0), Path.Combine(stubs, "data"))
        Directory.CreateDirectory(folder)

        Dim signIn As New SignInServer(Path.Combine(stubs, "accounts.txt"))
        signIn.Start(17001)
        Dim upload As New UploadServer(folder)
        upload.Start(17002)
        Dim web As New WebServer(folder, Path.Combine(stubs, "version.txt"), signIn)
        web.Start(17080)
        Console.WriteLine("Stand-ins listening on 127.0.0.1: sign-in 17001, upload 17002, web 17080; data in " & folder)

        Do
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then Thread.Sleep(Timeout.Infinite)
            If line.Trim() = "quit" Then Exit Do
        Loop
        web.Stop()
        upload.Stop()
        signIn.Stop()
    End Sub

End Module
