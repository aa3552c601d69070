' Watches for newly mounted drives and copies a firmware image from the program's working
' directory onto any drive that already holds a firmware.bin. WndProc receives device-change
' messages, diffs the current logical drives against the allDrives snapshot, and calls Processing
' for each newly seen root. Processing finds the image by the wildcard pattern in loadfilname,
' uses Compare to test byte equality with the drive's firmware.bin, and if they differ deletes
' firmware.bin and writes the image under its own file name. All user text goes through Print by
' numeric ID, which picks English or German from Lang and remembers lastmsgID so the language
' buttons can reprint it. Steps hand data to each other through form fields rather than
' parameters, so Processing relies on WndProc setting drivename first.
Option Explicit On
Imports System.Threading
Imports System.Threading.Timer
Imports System.IO
Imports System.Type
Imports System.String
Imports System.Windows.Forms.MessageBox

Public Class UniUpdater
    'Hardware Filter
    Private allDrives As New List(Of DriveInfo)   'List to store all avialable drives
    ''' <summary>
    ''' Windows message ID for device changes; the two values below are the WParam codes for arrival
    ''' and completed removal.
    ''' </summary>
    Private Const WM_DEVICECHANGE As Integer = &H219
    Private Const DBT_DEVICEARRIVAL As Integer = &H8000
    Private Const DBT_DEVICEREMOVECOMPLETE As Integer = &H8004

    Protected Overrides Sub WndProc(ByRef msg As Message) 'Windows message queue

        ' The base handler runs first so the form's normal message processing is kept before the
        ' device logic.
        MyBase.WndProc(msg)

        If msg.Msg = WM_DEVICECHANGE Then 'New Device connected

            ' IntPtr equality compares the wrapped values, so this matches when WParam carries the
            ' arrival code.
            If msg.WParam = New IntPtr(DBT_DEVICEARRIVAL) Then

                ' Every logical root (for example "E:\") is checked against the snapshot; each
                ' root not yet in allDrives is logged, recorded and processed in turn, so two new
                ' roots in one message are both handled.
                For Each d As String In Directory.GetLogicalDrives()
                    ' List.Find passes only the element to its predicate, so find_driveinfo reads
                    ' the name to match from this field, which must be set before each Find.
                    find_driveinfo_arg = d
                    Dim drive As DriveInfo = allDrives.Find(AddressOf find_driveinfo)
                    If drive Is Nothing Then
                        sString = d                             'open message
                        Print(3)
                        ' Recording the drive before Processing means a later arrival message does
                        ' not process it again, even when Processing returns early or finds no
                        ' firmware.bin.
                        allDrives.Add(New DriveInfo(d))
                        ' Processing's only input for the target; the root ends with a backslash,
                        ' so appending a file name yields a full path.
                        drivename = d
                        Processing()

                    End If
                Next
            End If
        End If

        If msg.Msg = WM_DEVICECHANGE Then 'Device removed

            If msg.WParam = New IntPtr(DBT_DEVICEREMOVECOMPLETE) Then

                ' A fresh list of mounted drives; the first snapshot entry missing from it is
                ' treated as the removed drive.
                Dim activeDrives As List(Of DriveInfo) = GetAllDrives()
                For Each d As DriveInfo In allDrives
                    find_driveinfo_arg = d.Name
                    Dim drive As DriveInfo = activeDrives.Find(AddressOf find_driveinfo)
                    If drive Is Nothing Then
                        dString = d.Name                        'open message
                        Print(4)
                        ' Removing from allDrives while For Each enumerates it would break the
                        ' enumerator, so the loop exits right after, and only one drive is dropped
                        ' per removal message.
                        allDrives.Remove(d)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    '**************************Initialization and Language Selection Handling ********************************
    Dim buttondevice As Boolean = True                            'set device with button to update, else cannot update automatically
    ''' <summary>
    ''' Chooses header text, logo and image pattern in Form1_Load; the value "CVS" also turns
    ''' buttondevice off.
    ''' </summary>
    Dim devname As String = "UG"                                  'Device name for display messages, set to CVS for universal updater
    Dim DefLanguage As String = "EN"                              'Define Default Language to English
    ''' <summary>
    ''' True hides the EN/DE controls and uses Button2 as the exit button; False uses Button1.
    ''' </summary>
    Dim MonoLang As Boolean = False                               'allows to disable bilingual versions
    ''' <summary>
    ''' True adds the count of flashed devices to the exit button text.
    ''' </summary>
    Dim Prod As Boolean = False                                   'used during production, else set to false

    ''' <summary>
    ''' Incremented only by message 12 in Prod mode.
    ''' </summary>
    Dim FlashCounter As Integer = 0                               'counts the number of flashed devices
    ''' <summary>
    ''' Order matters: default header, then language and exit button, then device overrides, then
    ''' the first prompt, and the drive snapshot last.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If devname = "CVS" Then
            buttondevice = False
        End If

        Label1.Visible = True                   'set device specific header text and logo
        Label2.Visible = False
        PictureBox1.Visible = True
        PictureBox2.Visible = False
        Panel1.Visible = False


        If MonoLang Then                        'pure language options
            Button1.Visible = False
            Button2.Visible = True
            If Prod Then
                ' The run of spaces pushes the counter toward the right side of the button text.
                Button2.Text = "EXIT                                     flashed: " & FlashCounter
            Else
                Button2.Text = "EXIT"
            End If
            EN.Visible = False
            DE.Visible = False


        Else                                    'bilingual options
            Button1.Visible = True
            Button2.Visible = False
            EN.Visible = True
            DE.Visible = True
            ' Sets Lang before the first Print so the opening prompt already uses the default
            ' language, and brings that language's control to the front.
            If DefLanguage = "EN" Then
                EN.BringToFront()
                Lang = "EN"
                If Prod Then
                    Button1.Text = "EXIT                                     flashed: " & FlashCounter
                Else
                    Button1.Text = "EXIT"
                End If
            Else
                DE.BringToFront()
                Lang = "DE"
                If Prod Then
                    Button1.Text = "ENDE                                     flashed: " & FlashCounter
                Else
                    Button1.Text = "ENDE"
                End If
            End If
        End If

        ' Each device sets its header and the wildcard pattern Processing uses to find the image
        ' in the working directory.
        Select Case devname
            Case "UG"                                                 'device specific changes
                Label1.Visible = False
                Label2.Visible = True
                PictureBox1.Visible = False
                PictureBox2.Visible = True
                PictureBox2.BringToFront()
                Panel1.Visible = True
                Me.BackColor = System.Drawing.Color.White
                ListBox1.ForeColor = System.Drawing.Color.Black
                ' For example "opti_ug*.bin" matches any .bin file whose name starts with opti_ug.
                loadfilname = "opti_ug*.bin"
            Case "BEC"
                Label1.Text = "PribeLix HV²BEC"
                loadfilname = "r2_bec*.bin"
            Case "MON"
                Label1.Text = "PribeLix Monitor.HV²BEC"
                loadfilname = "r2_monbec*.bin"
            Case "INNO"
                Label1.Text = "PribeLix inno3DW"
                loadfilname = "r2_inno*.bin"
            Case "CVS"
                Label1.Text = "PribeLix CVS16"
                loadfilname = "r2_cvs*.bin"
        End Select

        If buttondevice = True Then
            Print(1)                                'if button device is activated
        Else
            Print(2)                                'if no button device is activated
        End If
        ' Taken last so drives attached before startup are never treated as new arrivals.
        allDrives = GetAllDrives() 'initialize with all currently available drives

    End Sub

    '****debugging printinging ***

    Private Sub Print(ByVal msgID As Integer)      'change language here
        ' Each ID appends localized lines to ListBox1; the fields it reads (sString, dString,
        ' drivenameString, pathnameString, errfilename) must be set by the caller first.
        Select Case msgID                          '1= press and hold ...
            '***************************
            Case 1                                 'default message to start flashing
                If Lang = "EN" Then
                    ListBox1.Items.Add("Press and hold the <button> and connect your device to USB!")
                Else
                    ListBox1.Items.Add("Drücken und halten Sie den <Knopf> und verbinden Sie Ihr Gerät mit USB!")
                End If
            Case 2
                If Lang = "EN" Then
                    ListBox1.Items.Add("Connect or reconnect your device to USB!")
                Else
                    ListBox1.Items.Add("Verbinden oder wiederverbinden Sie Ihr Gerät mit USB!")
                End If
            Case 3
                If Lang = "EN" Then
                    ListBox1.Items.Add("Device found as new drive " & sString)
                Else
                    ListBox1.Items.Add("Gerät gefunden als neues Laufwerk " & sString)
                End If
            Case 4
                If Lang = "EN" Then
                    ListBox1.Items.Add("   (" & dString & " removed)")
                Else
                    ListBox1.Items.Add("   (" & dString & " entfernt)")
                End If
                ' Removal returns the exit button to its normal color after the red, yellow or
                ' green set by the last result.
                If MonoLang Then                            'set exit button back to norml color
                    Button2.BackColor = System.Drawing.Color.WhiteSmoke
                Else
                    Button1.BackColor = System.Drawing.Color.WhiteSmoke
                End If
            Case 5
                If Lang = "EN" Then
                    ListBox1.Items.Add("Processing...")
                Else
                    ListBox1.Items.Add("in Arbeit...")
                End If
                '***************************
            Case 6
                If Lang = "EN" Then
                    ListBox1.Items.Add("*** Oops! No firmware file to flash. Exiting...")
                Else
                    ListBox1.Items.Add("*** Uups! Keine Firmware Datei zum Flashen. Beende...")
                End If
                If MonoLang Then                              'set exit button to red
                    Button2.BackColor = System.Drawing.Color.Red
                Else
                    Button1.BackColor = System.Drawing.Color.Red
                End If
                ' Console.Beep takes frequency in Hz and duration in ms; this falling three-tone
                ' pattern marks a failure.
                System.Console.Beep(700, 100)
                System.Console.Beep(600, 100)
                System.Console.Beep(500, 500)
            Case 7
                If Lang = "EN" Then
                    ListBox1.Items.Add("*** Oops! No firmware.bin on " & drivenameString)
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("Connect another device for flashing or press EXIT...")
                Else
                    ListBox1.Items.Add("*** Uups! Kein firmware.bin auf " & drivenameString)
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("Schliessen Sie ein anderes Gerät an zum Flashen oder drücken Sie ENDE...")
                End If
                If MonoLang Then                              'set exit button to red
                    Button2.BackColor = System.Drawing.Color.Red
                Else
                    Button1.BackColor = System.Drawing.Color.Red
                End If
                System.Console.Beep(700, 100)
                System.Console.Beep(600, 100)
                System.Console.Beep(500, 500)
            Case 8
                If Lang = "EN" Then
                    ListBox1.Items.Add("Press and hold the <button> and connect your device to USB!")
                Else
                    ListBox1.Items.Add("Press and hold the <button> and connect your device to USB!")
                End If
            Case 9      'same file on drive, do nothing!
                If Lang = "EN" Then
                    ListBox1.Items.Add("*** Firmware on device is up to date already!")
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("Connect another device for flashing or press EXIT...")
                Else
                    ListBox1.Items.Add("*** Firmware des Gerätes ist bereits aktuell!")
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("Schliessen Sie ein anderes Gerät an zum Flashen oder drücken Sie ENDE...")
                End If
                If MonoLang Then                              'set exit button to yellow
                    Button2.BackColor = System.Drawing.Color.Yellow
                Else
                    Button1.BackColor = System.Drawing.Color.Yellow
                End If
                ' A two-tone pattern marks the already-up-to-date case.
                System.Console.Beep(1000, 100)
                System.Console.Beep(700, 500)
            Case 10
                If Lang = "EN" Then
                    ListBox1.Items.Add("    deleting old firmware...")
                Else
                    ListBox1.Items.Add("    lösche alte Firmware...")
                End If
            Case 11
                If Lang = "EN" Then
                    ListBox1.Items.Add("    copying " & pathnameString & " to " & drivenameString & "...")
                Else
                    ListBox1.Items.Add("    kopiere " & pathnameString & " zu " & drivenameString & "...")
                End If
            Case 12
                If Lang = "EN" Then
                    ListBox1.Items.Add(" ")

                    ListBox1.Items.Add("*** all done.  Enjoy the new firmware!")
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("Connect another device for flashing or press EXIT...")
                    ListBox1.Items.Add("Press and hold the <button> and connect your device to USB!")
                Else
                    ListBox1.Items.Add(" ")

                    ListBox1.Items.Add("*** alles fertig.  Viel Spaß mit der neuen Firmware!")
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("Schliessen Sie ein anderes Gerät an zum Flashen oder drücken Sie ENDE...")
                    ListBox1.Items.Add("Drücken und halten Sie den <Knopf> und verbinden Sie Ihr Gerät mit USB!")

                End If

                ' In Prod mode each completed flash raises the counter, so after a third device
                ' the text ends with "flashed: 3".
                If Prod = True Then
                    FlashCounter = FlashCounter + 1                 'show counter on button
                    If MonoLang Then                              'set exit button to count flashed
                        Button1.Text = "EXIT                                     flashed: " & FlashCounter
                    Else
                        ' In bilingual mode the displayed language returns to DefLanguage after
                        ' every flash.
                        If DefLanguage = "EN" Then
                            EN.BringToFront()
                            Lang = "EN"
                            Button1.Text = "EXIT                                     flashed: " & FlashCounter
                        Else
                            DE.BringToFront()
                            Lang = "DE"
                            Button1.Text = "ENDE                                     flashed: " & FlashCounter
                        End If
                    End If
                End If

                If MonoLang Then                              'set exit button to green
                    Button2.BackColor = System.Drawing.Color.LightGreen
                Else
                    Button1.BackColor = System.Drawing.Color.LightGreen
                End If
                ' A rising pattern marks success.
                System.Console.Beep(1500, 200)
                System.Console.Beep(2000, 500)
            Case 13
                If Lang = "EN" Then
                    ' This ID shows a modal message box instead of a list line, so the UI waits
                    ' until it is dismissed.
                    MsgBox(errfilename & " read error!")
                Else
                    MsgBox(errfilename & " Lesefehler!")
                End If
                If MonoLang Then                              'set exit button to red
                    Button2.BackColor = System.Drawing.Color.Red
                Else
                    Button1.BackColor = System.Drawing.Color.Red
                End If
                System.Console.Beep(700, 100)
                System.Console.Beep(600, 100)
                System.Console.Beep(500, 500)

        End Select
        ' Selecting the last item scrolls the list so the newest line stays visible.
        ListBox1.SelectedIndex = ListBox1.Items.Count - 1
        ' The language toggles reprint this ID; reprinting repeats the ID's side effects too, such
        ' as beeps and, for 12 in Prod mode, the counter increment.
        lastmsgID = msgID
    End Sub

    '**********************************************************
    Dim drivename As String
    Dim loadfilname As String
    Dim founddelfile As String
    Dim founddelfile2 As String
    Dim foundcopyfile As String
    Dim sString As String
    Dim dString As String
    Dim lastmsgID As Integer = 0

    ''' <summary>
    ''' Builds a new DriveInfo for every current logical root; used for the startup snapshot and for
    ''' the removal diff.
    ''' </summary>
    Private Function GetAllDrives() As List(Of DriveInfo)
        Dim drives As New List(Of DriveInfo)
        For Each drvstring As String In Directory.GetLogicalDrives()
            drives.Add(New DriveInfo(drvstring))
        Next
        Return drives
    End Function

    Private find_driveinfo_arg As String
    ''' <summary>
    ''' Predicate for List.Find: matches when the drive's Name equals find_driveinfo_arg, which
    ''' shares the "X:\" form returned by GetLogicalDrives.
    ''' </summary>
    Function find_driveinfo(ByVal d As DriveInfo)
        If d.Name = find_driveinfo_arg Then Return True
        Return False
    End Function

    '*************************************************
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        End
    End Sub

    Dim searched4copyfile As Boolean = False

    Dim drivenameString As String
    Dim pathnameString As String
    Dim equal As Boolean = False
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds &amp;H20000 + 1 bytes; Compare fills this field
    ''' with the image.
    ''' </summary>
    Dim loadbuf As Byte() = New Byte(&H20000) {}
    Dim loadsize As Integer
    Dim copyfilereadalready As Boolean = False
    Dim errfilename As String

    ''' <summary>
    ''' Handles one new drive: locate image, require an existing firmware.bin, compare, then delete
    ''' and copy, reporting each step through Print.
    ''' </summary>
    Private Sub Processing()                                            'main method to handle new drive events
        Dim fsize As Integer

        Print(5)
        ' This local shares the field's name, so inside Processing the read and write use this
        ' local buffer, not the one Compare filled.
        Dim loadbuf As Byte() = New Byte(&H20000) {}
        'find firmware.bin
        For Each foundFile As String In My.Computer.FileSystem.GetFiles( _
            My.Computer.FileSystem.CurrentDirectory,
            FileIO.SearchOption.SearchTopLevelOnly, loadfilname)
            foundcopyfile = foundFile
            If foundcopyfile <> "" Then
                Exit For
            End If
        Next

        ' Without an image there is nothing to flash: the UI thread is blocked for about 11 s,
        ' Me.Update repaints so the message shows, then End terminates the process.
        If foundcopyfile = "" Then                                                      'firmware.bin does not exist
            Print(6)
            Thread.Sleep(1000)
            Me.Update()
            Thread.Sleep(10000)
            Me.Update()
            End

        End If

        Dim drive As New DirectoryInfo(drivename)

        ' Searches the drive root for firmware.bin; founddelfile keeps its name when found.
        For Each foundFile As System.IO.FileInfo In drive.GetFiles("firmware.bin")      'find old firmware.bin
            founddelfile = foundFile.Name
        Next

        ' A drive without firmware.bin is not treated as a target; the prompt is reprinted and the
        ' drive stays recorded in allDrives.
        If founddelfile = "" Then                                      'if no firmware.bin is found
            drivenameString = drivename
            Print(7)
            If buttondevice Then
                Print(1)
            Else
                Print(2)
            End If
            Exit Sub
        End If

        ' For a root "E:\" this yields "E:\firmware.bin", the path Compare reads and the file
        ' deleted below.
        founddelfile2 = drivename & founddelfile

        ' Cleared so the check for the next drive starts empty and is not satisfied by this
        ' drive's result.
        founddelfile = ""
        Compare()

        ' Identical contents mean nothing is written; the prompt is reprinted for the next device.
        If equal Then '*********************************_same file
            equal = False
            Print(9)
            If buttondevice Then
                Print(1)
            Else
                Print(2)
            End If

            Exit Sub
        End If

        '*********************************_new file

        Print(10)

        ' The old firmware.bin is removed before the image is written, which is saved under the
        ' image's own file name.
        My.Computer.FileSystem.DeleteFile(founddelfile2)            'delete old firmware.bin


        ' File name only, used for the progress message.
        pathnameString = System.IO.Path.GetFileName(foundcopyfile)      'copy new firmware.bin         

        Print(11)

        Try                                  'load file into buffer
            ' The whole image is read in one call into the local buffer, so it must fit in its
            ' &H20001 bytes.
            Using Reader As New FileStream(foundcopyfile, FileMode.Open, FileAccess.Read)
                'Read all the data
                fsize = CInt(Reader.Length)
                Reader.Read(loadbuf, 0, fsize)
                Reader.Close()
            End Using

        Catch ex As AccessViolationException
            errfilename = foundcopyfile
            Print(13)
        End Try

        Try                                  'write to usb drive
            ' FileMode.Create creates the file or truncates an existing one, writing exactly the
            ' fsize bytes read above.
            Using Writer As New FileStream(drivename & System.IO.Path.GetFileName(foundcopyfile), FileMode.Create, FileAccess.Write)
                'Write all the data
                Writer.Write(loadbuf, 0, fsize)
                Writer.Close()

            End Using

        Catch ex As AccessViolationException
            errfilename = drivename & System.IO.Path.GetFileName(foundcopyfile)
            Print(14)
        End Try

        Print(12)

    End Sub

    ''' <summary>
    ''' Loads the drive's firmware.bin into tbuf and the image into the field loadbuf, then sets
    ''' equal to True only if no compared byte differs.
    ''' </summary>
    Private Sub Compare()
        Dim tbuf As Byte() = New Byte(&H20000) {}
        Dim tsize As Integer
        Try
            Using Reader As New FileStream(founddelfile2, FileMode.Open, FileAccess.Read)
                'Read all the data
                tsize = CInt(Reader.Length)
                Reader.Read(tbuf, 0, tsize)
                Reader.Close()
            End Using

        Catch ex As AccessViolationException
            errfilename = founddelfile2
            Print(13)
        End Try

        Try                                 'load file into buffer
            Using Reader As New FileStream(foundcopyfile, FileMode.Open, FileAccess.Read)
                'Read all the data
                loadsize = CInt(Reader.Length)
                Reader.Read(loadbuf, 0, loadsize)
                Reader.Close()
            End Using

        Catch ex As AccessViolationException
            errfilename = foundcopyfile
            Print(13)
        End Try

        equal = True

        ' The bound is inclusive, so for a 4-byte image indices 0 through 4 are compared.
        For i = 0 To loadsize
            If tbuf(i) <> loadbuf(i) Then
                equal = False
            End If
        Next

    End Sub

    '********************** Language Selection **************************
    Private Sub EN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EN.Click
        ' Both language handlers toggle the same way, so either control flips Lang and brings the
        ' control for the new language to the front.
        If Lang = "EN" Then
            DE.BringToFront()
            Lang = "DE"
            If Prod = True Then
                Button1.Text = "ENDE                                     flashed: " & FlashCounter
            Else
                Button1.Text = "ENDE"
            End If
        Else
            EN.BringToFront()
            Lang = "EN"
            If Prod = True Then
                Button1.Text = "EXIT                                     flashed: " & FlashCounter
            Else
                Button1.Text = "EXIT"
            End If

        End If
        ' Appends the last message again in the newly chosen language.
        Print(lastmsgID)

    End Sub

    Private Sub DE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DE.Click
        If Lang = "EN" Then
            DE.BringToFront()
            Lang = "DE"
            If Prod = True Then
                Button1.Text = "ENDE                                     flashed: " & FlashCounter
            Else
                Button1.Text = "ENDE"
            End If
        Else
            EN.BringToFront()
            Lang = "EN"
            If Prod = True Then
                Button1.Text = "EXIT                                     flashed: " & FlashCounter
            Else
                Button1.Text = "EXIT"
            End If
        End If
        Print(lastmsgID)


    End Sub
    ''' <summary>
    ''' Read by Print; Form1_Load sets it from DefLanguage only in bilingual mode, so in MonoLang
    ''' mode it stays "EN".
    ''' </summary>
    Dim Lang As String = "EN"

    ''' <summary>
    ''' End stops the process at once, as Button1 does in bilingual mode.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        End
    End Sub
    '************************************************************************

End Class
