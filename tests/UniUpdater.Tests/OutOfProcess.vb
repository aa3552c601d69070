' The program run as its own process under the tests' display, for the jobs that end it.
Friend Module OutOfProcess

    ' A file in the tests' output folder, where the build puts UniUpdater.exe and UsbStick.exe (the test assemblies
    ' themselves may run from a shadow copy).
    Function Beside(file As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file)
    End Function

    Function Start(folder As String) As Process
        ' Windows of forms that earlier tests disposed stay on the display until this process's X requests are
        ' sent; gone, they cannot be taken for the program's window.
        Application.DoEvents()
        Return Process.Start(New ProcessStartInfo("mono", Beside("UniUpdater.exe")) With {.UseShellExecute = False, .WorkingDirectory = folder})
    End Function

    ' Waits for the window "Easy USB Updater" and returns its X window id.
    Function WindowId() As String
        Dim search As New ProcessStartInfo("timeout", "30 xdotool search --sync --name ""Easy USB Updater""") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(search)
            Dim id As String = p.StandardOutput.ReadLine()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
            Return id
        End Using
    End Function

End Module
