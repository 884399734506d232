''' <summary>
''' Hands addresses, files and folders to the desktop, which opens each with its own program.
''' </summary>
Module Shell

    ''' <summary>
    ''' Opens a web address in the user's browser.
    ''' </summary>
    Public Sub OpenLink(ByVal url As String)
        Open(url)
    End Sub

    ''' <summary>
    ''' Opens a file with the program the desktop associates with it.
    ''' </summary>
    Public Sub ForceOpen(ByVal path As String)
        Open(path)
    End Sub

    ''' <summary>
    ''' Shows a folder in the desktop's file manager.
    ''' </summary>
    Public Sub OpenFolder(ByVal path As String)
        Open(path)
    End Sub

    ''' <summary>
    ''' Windows opens the target through the shell; elsewhere the desktop's xdg-open does.
    ''' </summary>
    Private Sub Open(ByVal target As String)
        Dim info As ProcessStartInfo
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            info = New ProcessStartInfo("xdg-open", """" & target & """")
            info.UseShellExecute = False
        Else
            info = New ProcessStartInfo(target)
            info.UseShellExecute = True
        End If
        Process.Start(info)
    End Sub

End Module
