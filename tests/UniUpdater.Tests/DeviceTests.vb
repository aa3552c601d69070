' The device jobs. A stick is a tmpfs mounted from a source under /dev/, which Mono lists as a logical drive
' (mounting needs root); the program's folder is a temp folder holding the local image opti_ug_v2.bin.
Public Class DeviceTests
    Implements IDisposable

    Const WM_DEVICECHANGE As Integer = &H219
    Const DBT_DEVICEARRIVAL As Integer = &H8000
    Const DBT_DEVICEREMOVECOMPLETE As Integer = &H8004

    ''' <summary>
    ''' Each test instance gets its own folder, since the Guid in "N" format has no hyphens and
    ''' differs per instance, so leftovers of one test never reach another.
    ''' </summary>
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "uu-" + Guid.NewGuid().ToString("N"))
    Private ReadOnly stick As String = Path.Combine(work, "stick")
    Private ReadOnly image As Byte() = {1, 2, 3, 4, 5}
    ''' <summary>
    ''' Read before the constructor changes the current directory, so Dispose can put it back.
    ''' </summary>
    Private ReadOnly startFolder As String = Environment.CurrentDirectory

    Public Sub New()
        Directory.CreateDirectory(work)
        File.WriteAllBytes(Path.Combine(work, "opti_ug_v2.bin"), image)
        ' Dispose restores the starting directory before it deletes work.
        Environment.CurrentDirectory = work
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = startFolder
        ' A test that fails before unmounting leaves the stick mounted, so it is unmounted before
        ' the recursive delete. The exit code is ignored because a test may already have unmounted
        ' it.
        If Directory.Exists(stick) Then Run("umount", stick)
        Directory.Delete(work, True)
    End Sub

    ' What Windows sends the form when a device comes or goes, handed to its WndProc.
    Private Shared Sub Notify(form As Form, wParam As Integer)
        ' lParam stays zero. OnMessage hands the message straight to the form's WndProc on this
        ' thread, so the form has handled the notice when Notify returns, and the asserts that
        ' follow see its result.
        Dim m As Message = Message.Create(form.Handle, WM_DEVICECHANGE, New IntPtr(wParam), IntPtr.Zero)
        form.WindowTarget.OnMessage(m)
    End Sub

    ' remount, such as "ro" or "size=8k", is applied once firmware.bin is on the stick.
    Private Sub Plug(form As Form, firmware As Byte(), Optional remount As String = Nothing)
        Directory.CreateDirectory(stick)
        ' A failed mount stops the test here, not at a later assert on the stick's files.
        Assert.Equal(0, Run("mount", "-t tmpfs /dev/usb-test " + stick))
        If firmware IsNot Nothing Then File.WriteAllBytes(Path.Combine(stick, "firmware.bin"), firmware)
        ' Remounting comes after the write because firmware.bin could not be put onto a stick that
        ' is already "ro".
        If remount IsNot Nothing Then Assert.Equal(0, Run("mount", "-o remount," + remount + " " + stick))
        Notify(form, DBT_DEVICEARRIVAL)
    End Sub

    ' Runs the step and answers each message box that it opens with OK, as the user would; returns their number.
    Private Shared Function MessageBoxesDuring(stepToRun As Action) As Integer
        Dim boxes As Integer = 0
        ' A Forms timer ticks only while messages are pumped, which happens while a message box
        ' opened inside the step runs its modal loop. Each tick closes every open form except the
        ' program's window.
        Using answer As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler answer.Tick, Sub()
                                        ' The forms are copied to an array first, because closing
                                        ' one changes Application.OpenForms during the loop.
                                        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) TypeOf f IsNot Global.UniUpdater.UniUpdater).ToArray()
                                            box.Close()
                                            boxes += 1
                                        Next
                                    End Sub
            answer.Start()
            ' The step runs synchronously, so a box opened by Plug blocks here until a tick closes
            ' it.
            stepToRun()
        End Using
        Return boxes
    End Function

    Private Function StickFiles() As String()
        ' Only names are kept, so asserts compare against bare names such as "firmware.bin".
        Return Directory.GetFiles(stick).Select(AddressOf Path.GetFileName).ToArray()
    End Function

    <Fact>
    Public Sub OlderFirmwareIsReplacedByTheLocalImage()
        Using form As Form = FormTests.StartedForm()
            Plug(form, {9, 9, 9})
            ' The old firmware.bin {9,9,9} is gone, and only the local image is left.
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
            ' The stick holds the same five bytes as the local image, so firmware.bin is not
            ' replaced and no image is added.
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
    Public Sub LockedLocalImageIsAReadErrorAndTheStickKeepsItsFirmware()
        ' The lock with FileShare.None is held for the whole Using, so reading opti_ug_v2.bin
        ' fails while the form handles the arrival.
        Using form As Form = FormTests.StartedForm(),
              locked As New FileStream(Path.Combine(work, "opti_ug_v2.bin"), FileMode.Open, FileAccess.Read, FileShare.None)
            Assert.Equal(1, MessageBoxesDuring(Sub() Plug(form, {9, 9, 9})))
            Assert.Equal({"firmware.bin"}, StickFiles())
            Assert.DoesNotContain("*** all done.  Enjoy the new firmware!", FormTests.Lines(form))
            Assert.Equal(Color.Red, form.Controls("Button1").BackColor)
        End Using
    End Sub

    ' A write-protected stick refuses the delete of firmware.bin, a full one the new image.
    <Fact>
    Public Sub WriteErrorOnTheStickIsShownAndNotTakenForSuccess()
        ' This is 65536 bytes, more than the 8192 bytes of a size=8k tmpfs, so copying the image
        ' fails on the full stick.
        File.WriteAllBytes(Path.Combine(work, "opti_ug_v2.bin"), New Byte(65535) {})
        Using form As Form = FormTests.StartedForm()
            For Each remount As String In {"ro", "size=8k"}
                Assert.Equal(1, MessageBoxesDuring(Sub() Plug(form, {9, 9, 9}, remount)))
                Assert.DoesNotContain("*** all done.  Enjoy the new firmware!", FormTests.Lines(form))
                Assert.Equal(Color.Red, form.Controls("Button1").BackColor)
                ' The stick is unplugged and the form told of it before the next pass, because
                ' Plug mounts the same directory again.
                Assert.Equal(0, Run("umount", stick))
                Notify(form, DBT_DEVICEREMOVECOMPLETE)
            Next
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
        ' This firmware.bin in work is the file UsbStick copies onto the stick it mounts.
        File.WriteAllBytes(Path.Combine(work, "firmware.bin"), {9, 9, 9})
        Using program As Process = OutOfProcess.Start(work)
            Try
                ' This mounts the stick, copies the file and posts the arrival to the running
                ' program's window.
                Assert.Equal(0, Run("mono", OutOfProcess.Beside("UsbStick.exe") + " insert " + stick + " " + Path.Combine(work, "firmware.bin")))
                Assert.True(program.WaitForExit(30000), "the program did not end")
                Assert.Equal({"firmware.bin"}, StickFiles())
            Finally
                ' The kill keeps a hung program from outliving the test and its folder.
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
    End Sub

End Class
