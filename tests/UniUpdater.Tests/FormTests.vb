' Tests that run the real window in this process. All tests share one display and one form at a time.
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

End Class
