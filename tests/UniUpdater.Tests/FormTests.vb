' The window's own jobs: the start, the language flags and EXIT. All tests share one display, one form at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class FormTests

    Friend Const Prompt As String = "Press and hold the <button> and connect your device to USB!"

    ' Pumps the form's messages until the condition holds, so timers and handlers run as in the program.
    Friend Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim deadline As Date = Now.AddSeconds(30)
        Do Until condition()
            If Now > deadline Then Throw New TimeoutException()
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    Friend Shared Function Lines(form As Form) As String()
        Return CType(form.Controls("ListBox1"), ListBox).Items.Cast(Of String)().ToArray()
    End Function

    ' The program's own window, shown and waited for until it has given the connect prompt.
    Friend Shared Function StartedForm() As Form
        Dim form As New Global.UniUpdater.UniUpdater()
        form.Show()
        WaitFor(Function() Lines(form).Contains(Prompt))
        Return form
    End Function

    <Fact>
    Public Sub StartShowsUltraGuardHeaderAndPrompt()
        Using form As Form = StartedForm()
            Assert.Equal(Prompt, Lines(form).Last())
            Assert.True(form.Controls("Label2").Visible)
            Assert.False(form.Controls("Label1").Visible)
            Assert.Equal("Easy USB Updater", form.Text)
        End Using
    End Sub

    ' EN and DE lie on top of each other; the one in front comes first in the form's z-order.
    Private Shared Function FlagInFront(form As Form) As Button
        Dim en As Control = form.Controls("EN"), de As Control = form.Controls("DE")
        Return CType(If(form.Controls.GetChildIndex(en) < form.Controls.GetChildIndex(de), en, de), Button)
    End Function

    <Fact>
    Public Sub FlagInFrontSwitchesLanguageAndRepeatsTheLastMessage()
        Using form As Form = StartedForm()
            FlagInFront(form).PerformClick()
            Assert.Equal("ENDE", form.Controls("Button1").Text)
            Assert.Equal("Drücken und halten Sie den <Knopf> und verbinden Sie Ihr Gerät mit USB!", Lines(form).Last())
            FlagInFront(form).PerformClick()
            Assert.Equal("EXIT", form.Controls("Button1").Text)
            Assert.Equal(Prompt, Lines(form).Last())
        End Using
    End Sub

    ' EXIT ends the program with End, so it runs as its own process and Button1 gets a real click. Mono scales the
    ' form; the button is found as the visible X window named after its text.
    <Fact>
    Public Sub ExitButtonEndsTheProgram()
        Using program As Process = OutOfProcess.Start(Path.GetTempPath())
            Try
                Dim button As String = FirstLine("xdotool", "search --onlyvisible --name ^EXIT$")
                Assert.Equal(0, Run("xdotool", "mousemove --window " + button + " 10 10 click 1"))
                Assert.True(program.WaitForExit(15000), "the program did not end")
                Assert.Equal(0, program.ExitCode)
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

End Class
