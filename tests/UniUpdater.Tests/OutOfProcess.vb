' The program run as its own process under the tests' display, for the jobs that end it, and the commands the
' tests run.
Friend Module OutOfProcess

    ' A file in the tests' output folder, where the build puts UniUpdater.exe and UsbStick.exe (the test assemblies
    ' themselves may run from a shadow copy).
    Function Beside(file As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file)
    End Function

    ' Starts the program in the folder and waits for its window "Easy USB Updater".
    Function Start(folder As String) As Process
        ' Windows of forms that earlier tests disposed stay on the display until this process's X requests are
        ' sent; gone, they cannot be taken for the program's window.
        Application.DoEvents()
        Dim program As Process = Process.Start(New ProcessStartInfo("mono", Beside("UniUpdater.exe")) With {.UseShellExecute = False, .WorkingDirectory = folder})
        FirstLine("timeout", "30 xdotool search --sync --name ""Easy USB Updater""")
        Return program
    End Function

    Function Run(command As String, arguments As String) As Integer
        Using p As Process = Process.Start(New ProcessStartInfo(command, arguments) With {.UseShellExecute = False})
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    ' Runs a command that must succeed and returns the first line it prints.
    Function FirstLine(command As String, arguments As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim line As String = p.StandardOutput.ReadLine()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
            Return line
        End Using
    End Function

End Module
