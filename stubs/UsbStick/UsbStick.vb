' Stands in for a USB stick and for the device notice that Windows sends when one is plugged in or pulled out.
' A tmpfs mounted from a source under /dev/ is listed by Mono as a logical drive; WM_DEVICECHANGE is posted to the
' window "Easy USB Updater" as the X ClientMessage that Mono's X11 driver turns into a window message.
'   mono UsbStick.exe insert DIR [FILE...]   mounts DIR, copies the FILEs onto it, posts DBT_DEVICEARRIVAL
'   mono UsbStick.exe remove DIR             unmounts DIR, posts DBT_DEVICEREMOVECOMPLETE
' Mounting needs root.
Module UsbStick

    Const WindowName As String = "Easy USB Updater"
    Const WM_DEVICECHANGE As Integer = &H219
    Const DBT_DEVICEARRIVAL As Integer = &H8000
    Const DBT_DEVICEREMOVECOMPLETE As Integer = &H8004
    Const ClientMessage As Integer = 33

    ' XClientMessageEvent, padded to the size of an XEvent (24 longs).
    <StructLayout(LayoutKind.Sequential, Size:=24 * 8)>
    Structure XClientMessageEvent
        Dim type As Integer
        Dim serial As IntPtr
        Dim send_event As Integer
        Dim display As IntPtr
        Dim window As IntPtr
        Dim message_type As IntPtr
        Dim format As Integer
        Dim hwnd, msg, wParam, lParam, unused As IntPtr
    End Structure

    Declare Function XOpenDisplay Lib "libX11" (name As IntPtr) As IntPtr
    Declare Function XDefaultRootWindow Lib "libX11" (display As IntPtr) As IntPtr
    Declare Function XQueryTree Lib "libX11" (display As IntPtr, w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer
    Declare Function XFetchName Lib "libX11" (display As IntPtr, w As IntPtr, ByRef name As IntPtr) As Integer
    Declare Function XInternAtom Lib "libX11" (display As IntPtr, name As String, onlyIfExists As Integer) As IntPtr
    Declare Function XSendEvent Lib "libX11" (display As IntPtr, w As IntPtr, propagate As Integer, mask As IntPtr, ByRef e As XClientMessageEvent) As Integer
    Declare Function XFlush Lib "libX11" (display As IntPtr) As Integer

    Function Main(args As String()) As Integer
        If args.Length >= 2 AndAlso args(0) = "insert" Then
            Directory.CreateDirectory(args(1))
            If Run("mount", "-t tmpfs /dev/usb-" + Path.GetFileName(args(1)) + " """ + args(1) + """") <> 0 Then Return 1
            For Each file As String In args.Skip(2)
                System.IO.File.Copy(file, Path.Combine(args(1), Path.GetFileName(file)))
            Next
            Return Post(DBT_DEVICEARRIVAL)
        ElseIf args.Length = 2 AndAlso args(0) = "remove" Then
            If Run("umount", """" + args(1) + """") <> 0 Then Return 1
            Return Post(DBT_DEVICEREMOVECOMPLETE)
        End If
        Console.Error.WriteLine("usage: UsbStick insert DIR [FILE...] | UsbStick remove DIR")
        Return 2
    End Function

    Function Run(command As String, arguments As String) As Integer
        Using p As Process = Process.Start(New ProcessStartInfo(command, arguments) With {.UseShellExecute = False})
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    ' Posts WM_DEVICECHANGE to the form: its handle is the single child of the top-level window named WindowName.
    Function Post(wParam As Integer) As Integer
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        If display = IntPtr.Zero Then
            Console.Error.WriteLine("cannot open the display named by DISPLAY")
            Return 1
        End If
        Dim root, parent, children, inner As IntPtr
        Dim count, innerCount As Integer
        XQueryTree(display, XDefaultRootWindow(display), root, parent, children, count)
        For i As Integer = 0 To count - 1
            Dim top As IntPtr = Marshal.ReadIntPtr(children, i * IntPtr.Size)
            Dim name As IntPtr
            If XFetchName(display, top, name) <> 0 AndAlso Marshal.PtrToStringAnsi(name) = WindowName Then
                XQueryTree(display, top, root, parent, inner, innerCount)
                Dim e As New XClientMessageEvent With {
                    .type = ClientMessage, .window = top, .format = 32,
                    .message_type = XInternAtom(display, "_SWF_PostMessageAtom", 0),
                    .hwnd = Marshal.ReadIntPtr(inner), .msg = New IntPtr(WM_DEVICECHANGE), .wParam = New IntPtr(wParam)}
                XSendEvent(display, top, 0, IntPtr.Zero, e)
                XFlush(display)
                Return 0
            End If
        Next
        Console.Error.WriteLine("no window named """ + WindowName + """")
        Return 1
    End Function

End Module
