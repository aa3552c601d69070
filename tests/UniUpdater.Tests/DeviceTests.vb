' The device jobs. A stick is a tmpfs mounted from a source under /dev/, which Mono lists as a logical drive
' (mounting needs root); the program's folder is a temp folder holding the local image opti_ug_v2.bin.
Public Class DeviceTests
    Implements IDisposable

    Const WM_DEVICECHANGE As Integer = &H219
    Const DBT_DEVICEARRIVAL As Integer = &H8000
    Const DBT_DEVICEREMOVECOMPLETE As Integer = &H8004

    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "uu-" + Guid.NewGuid().ToString("N"))
    Private ReadOnly stick As String = Path.Combine(work, "stick")
    Private ReadOnly image As Byte() = {1, 2, 3, 4, 5}
    Private ReadOnly startFolder As String = Environment.CurrentDirectory

    Public Sub New()
        Directory.CreateDirectory(work)
        File.WriteAllBytes(Path.Combine(work, "opti_ug_v2.bin"), image)
        Environment.CurrentDirectory = work
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = startFolder
        If Directory.Exists(stick) Then Run("umount", stick)
        Directory.Delete(work, True)
    End Sub

    ' What Windows sends the form when a device comes or goes, handed to its WndProc.
    Private Shared Sub Notify(form As Form, wParam As Integer)
        Dim m As Message = Message.Create(form.Handle, WM_DEVICECHANGE, New IntPtr(wParam), IntPtr.Zero)
        form.WindowTarget.OnMessage(m)
    End Sub

    Private Sub Plug(form As Form, firmware As Byte())
        Directory.CreateDirectory(stick)
        Assert.Equal(0, Run("mount", "-t tmpfs /dev/usb-test " + stick))
        If firmware IsNot Nothing Then File.WriteAllBytes(Path.Combine(stick, "firmware.bin"), firmware)
        Notify(form, DBT_DEVICEARRIVAL)
    End Sub

    Private Function StickFiles() As String()
        Return Directory.GetFiles(stick).Select(AddressOf Path.GetFileName).ToArray()
    End Function

    <Fact>
    Public Sub OlderFirmwareIsReplacedByTheLocalImage()
        Using form As Form = FormTests.StartedForm()
            Plug(form, {9, 9, 9})
            Assert.Equal({"opti_ug_v2.bin"}, StickFiles())
            Assert.Equal(image, File.ReadAllBytes(Path.Combine(stick, "opti_ug_v2.bin")))
            Dim lines As String() = FormTests.Lines(form)
            Assert.Contains("    copying opti_ug_v2.bin to " + stick + "...", lines)
            Assert.Contains("*** all done.  Enjoy the new firmware!", lines)
            Assert.Equal(FormTests.Prompt, lines.Last())
            Assert.Equal(Color.LightGreen, form.Controls("Button1").BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub EqualFirmwareIsReportedUpToDateAndLeftAlone()
        Using form As Form = FormTests.StartedForm()
            Plug(form, image)
            Assert.Equal({"firmware.bin"}, StickFiles())
            Assert.Contains("*** Firmware on device is up to date already!", FormTests.Lines(form))
            Assert.Equal(Color.Yellow, form.Controls("Button1").BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub StickWithoutFirmwareBinIsRefused()
        Using form As Form = FormTests.StartedForm()
            Plug(form, Nothing)
            Assert.Empty(StickFiles())
            Dim lines As String() = FormTests.Lines(form)
            Assert.Contains("*** Oops! No firmware.bin on " + stick, lines)
            Assert.Equal(FormTests.Prompt, lines.Last())
            Assert.Equal(Color.Red, form.Controls("Button1").BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub RemovedStickIsReported()
        Using form As Form = FormTests.StartedForm()
            Plug(form, Nothing)
            Assert.Equal(0, Run("umount", stick))
            Notify(form, DBT_DEVICEREMOVECOMPLETE)
            Assert.Equal("   (" + stick + " removed)", FormTests.Lines(form).Last())
            Assert.Equal(Color.WhiteSmoke, form.Controls("Button1").BackColor)
        End Using
    End Sub

    ' Without a local image the program says so and ends (End), so it runs as its own process, with the stick
    ' plugged by stubs/UsbStick.
    <Fact>
    Public Sub WithoutLocalImageTheProgramEndsAndTheStickKeepsItsFirmware()
        File.Delete(Path.Combine(work, "opti_ug_v2.bin"))
        File.WriteAllBytes(Path.Combine(work, "firmware.bin"), {9, 9, 9})
        Using program As Process = OutOfProcess.Start(work)
            Try
                Assert.Equal(0, Run("mono", OutOfProcess.Beside("UsbStick.exe") + " insert " + stick + " " + Path.Combine(work, "firmware.bin")))
                Assert.True(program.WaitForExit(30000), "the program did not end")
                Assert.Equal({"firmware.bin"}, StickFiles())
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

End Class
