''' <summary>
''' Runs a firmware flasher window that watches for newly attached drives and, on each one, replaces
''' a firmware.bin in the drive's root with a firmware image taken from the program's working
''' directory. Load picks the image file pattern from devname and records the drives that already
''' exist. WndProc then compares each device-change message against that list and hands every new
''' drive letter to Processing. Processing finds the image, checks the drive, calls Compare to skip
''' identical firmware, and then deletes the old file and writes the new one. Every step reports
''' through Print, which shows bilingual text, plays a matching sound and stores lastmsgID;
''' Processing reads lastmsgID after Compare, and the language buttons use it to show the last
''' message again.
''' </summary>
Public Class UniUpdater

    ''' <summary>
    ''' Drives known before the latest device message. Load fills it, and WndProc adds and removes
    ''' entries, so only a letter missing from this list counts as a new device.
    ''' </summary>
    Dim allDrives As New List(Of System.IO.DriveInfo)

    ''' <summary>
    ''' Windows device-change message; the two constants below are the WParam codes for a device
    ''' that has arrived and one that has been fully removed.
    ''' </summary>
    Const WM_DEVICECHANGE As Integer = &H219
    Const DBT_DEVICEARRIVAL As Integer = &H8000
    Const DBT_DEVICEREMOVECOMPLETE As Integer = &H8004

    ''' <summary>
    ''' True for every devname except "CVS". It selects the follow-up prompt: message 1 (hold the
    ''' button while connecting) or message 2 (connect or reconnect).
    ''' </summary>
    Dim buttondevice As Boolean = True
    ''' <summary>
    ''' Selects the product: "UG", "BEC", "MON", "INNO" or "CVS" set the label and the image file
    ''' pattern in UniUpdater_Load.
    ''' </summary>
    Dim devname As String = "UG"
    ''' <summary>
    ''' Starting language. In production mode each successful flash also switches back to it.
    ''' </summary>
    Dim DefLanguage As String = "EN"
    ''' <summary>
    ''' When True, the EN/DE toggles are hidden and Button2 acts as the exit button. Print then
    ''' colours Button2 instead of Button1.
    ''' </summary>
    Dim MonoLang As Boolean = False
    ''' <summary>
    ''' When True, the exit button text also shows FlashCounter.
    ''' </summary>
    Dim Prod As Boolean = False
    ''' <summary>
    ''' Number of successful flashes in this session. It only goes up in Print case 12, and only in
    ''' production mode.
    ''' </summary>
    Dim FlashCounter As Integer = 0
    ''' <summary>
    ''' Root of the drive being processed, such as "E:\". WndProc sets it just before it calls
    ''' Processing.
    ''' </summary>
    Dim drivename As String
    ''' <summary>
    ''' Wildcard pattern that Load sets for the chosen product. Processing matches it against the
    ''' top level of the current directory.
    ''' </summary>
    Dim loadfilname As String
    ''' <summary>
    ''' firmware.bin found on the target drive. Processing clears it once the full path is built, so
    ''' each drive starts its check empty.
    ''' </summary>
    Dim founddelfile As String
    Dim founddelpath As String
    ''' <summary>
    ''' Full path of the firmware image in the working directory.
    ''' </summary>
    Dim foundcopyfile As String
    Dim newdriveString As String
    Dim removeddriveString As String
    ''' <summary>
    ''' Id of the last message Print handled. It starts at 0, a value Print has no case for.
    ''' </summary>
    Dim lastmsgID As Integer = 0
    ''' <summary>
    ''' Name that find_driveinfo compares against. List.Find passes only the element to its
    ''' predicate, so the wanted name goes through this field.
    ''' </summary>
    Dim find_driveinfo_arg As String
    Dim searched4copyfile As Boolean = False
    Dim drivenameString As String
    Dim pathnameString As String
    ''' <summary>
    ''' Result of Compare. Processing clears it once it has been used, so the next device is not
    ''' skipped.
    ''' </summary>
    Dim equal As Boolean = False
    ''' <summary>
    ''' Buffer for the new image, read in Compare. Its upper bound &amp;H20000 is inclusive in VB,
    ''' so it holds 131073 bytes.
    ''' </summary>
    Dim loadbuf(&H20000) As Byte
    Dim loadsize As Integer
    Dim copyfilereadalready As Boolean = False
    Dim errfilename As String
    Dim Lang As String = "EN"
    ''' <summary>
    ''' Countdown of Timer1 ticks before the first prompt appears.
    ''' </summary>
    Dim startctr As UShort


    ''' <summary>
    ''' The base handler runs first, so the form still processes every message normally. Processing
    ''' runs inside this handler, so the window stays blocked while it works and while its sounds
    ''' play to the end.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        MyBase.WndProc(msg)

        If msg.Msg = WM_DEVICECHANGE AndAlso msg.WParam = DBT_DEVICEARRIVAL Then
            For Each driveletter As String In System.IO.Directory.GetLogicalDrives()
                find_driveinfo_arg = driveletter
                ' Find returns Nothing when no entry matches. Example: allDrives holds C:\ and
                ' D:\, and a stick arrives as E:\. GetLogicalDrives returns C:\, D:\ and E:\, and
                ' only E:\ has no match.
                If allDrives.Find(AddressOf find_driveinfo) Is Nothing Then   'look for just inserted driveletter
                    newdriveString = driveletter
                    Print(3)
                    ' The drive is recorded before Processing runs, so a later arrival message
                    ' finds it in the list and does not flash it again.
                    allDrives.Add(New System.IO.DriveInfo(driveletter))     ' If identical driveletter in ListBox already existing, do not add it again
                    drivename = driveletter
                    Processing()
                End If
            Next
        End If

        If msg.Msg = WM_DEVICECHANGE AndAlso msg.WParam = DBT_DEVICEREMOVECOMPLETE Then
            ' Fresh snapshot, taken after the removal, to compare against the remembered drives.
            Dim allDrives_after_remove As List(Of System.IO.DriveInfo) = GetAllDrives()

            For Each eachDrive As System.IO.DriveInfo In allDrives.ToArray()
                find_driveinfo_arg = eachDrive.Name
                If allDrives_after_remove.Find(AddressOf find_driveinfo) Is Nothing Then
                    removeddriveString = eachDrive.Name
                    Print(4)
                    ' The loop walks a copy of allDrives, so one removal message drops every drive
                    ' that is gone, also when a device had several.
                    allDrives.Remove(eachDrive) ' if the drive entry was already removed, do not remove it again.
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Load runs before the window is first shown. The greeting sound below plays to the end before
    ''' the form appears.
    ''' </summary>
    Private Sub UniUpdater_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' A "CVS" device has no button to hold, so its prompts use message 2.
        If devname = "CVS" Then
            buttondevice = False
        End If

        Label1.Visible = True
        Label2.Visible = False
        PictureBox1.Visible = True
        PictureBox2.Visible = False
        Panel1.Visible = False


        ' Single-language layout: one exit button (Button2) and no language toggles. Otherwise
        ' Button1 is the exit button and shows the current language's word.
        If MonoLang Then
            Button1.Visible = False
            Button2.Visible = True
            If Prod Then
                ' The spaces push the flash count to the far side of the button face.
                Button2.Text = "EXIT                                     flashed: " + CStr(FlashCounter)

            Else
                Button2.Text = "EXIT"

            End If
            EN.Visible = False
            DE.Visible = False
        Else
            Button1.Visible = True
            Button2.Visible = False
            EN.Visible = True
            DE.Visible = True
            If DefLanguage = "EN" Then
                EN.BringToFront()
                Lang = "EN"
                If Prod Then
                    Button1.Text = "EXIT                                     flashed: " + CStr(FlashCounter)
                Else
                    Button1.Text = "EXIT"
                End If

            Else
                DE.BringToFront()
                Lang = "DE"
                If Prod Then
                    Button1.Text = "ENDE                                     flashed: " + CStr(FlashCounter)
                Else
                    Button1.Text = "ENDE"
                End If

            End If
        End If

        If Lang = "EN" Then
            My.Computer.Audio.Play(My.Resources._0e, AudioPlayMode.WaitToComplete)
        Else
            My.Computer.Audio.Play(My.Resources._0d, AudioPlayMode.WaitToComplete)
        End If

        ' Every branch sets loadfilname. "UG" also swaps to the second label and picture, shows
        ' Panel1 and uses a white background. The other branches only change Label1's text.
        Select Case devname

            Case "UG"
                Label1.Visible = False
                Label2.Visible = True
                PictureBox1.Visible = False
                PictureBox2.Visible = True
                PictureBox2.BringToFront()
                Panel1.Visible = True

                Me.BackColor = Color.White
                Me.ListBox1.ForeColor = Color.Black
                loadfilname = "opti_ug*.bin"


            Case "BEC"
                Label1.Text = "Pribelix HV²BEC"

                loadfilname = "r2_bec*.bin"

            Case "MON"
                Label1.Text = "Pribelix Monitor.HV²BEC"

                loadfilname = "r2_monbec*.bin"

            Case "INNO"
                Label1.Text = "Pribelix inno3DW"

                loadfilname = "r2_inno*.bin"

            Case "CVS"
                Label1.Text = "Pribelix CVS16"

                loadfilname = "r2_cvs*.bin"

        End Select

        ' Baseline of the drives already present, so WndProc does not treat them as new devices.
        allDrives = GetAllDrives()  'initialize ListBox

        ' With 10, the first prompt appears on the tenth Timer1 tick after loading.
        startctr = 10


    End Sub

    ''' <summary>
    ''' Adds the text for msgID in the current language and plays its sound. It then selects the
    ''' last list line so the list scrolls to it, and stores msgID in lastmsgID. An id with no case
    ''' adds nothing but still stores the id. For example, Print(0) on an empty list sets
    ''' SelectedIndex to -1, which clears the selection.
    ''' </summary>
    Private Sub Print(msgID As Integer)

        Select Case msgID
            Case 1
                If Lang = "EN" Then
                    ListBox1.Items.Add("Press and hold the <button> and connect your device to USB!")
                    ' Me.Update repaints the list now. Without it, the new line would not appear
                    ' until the blocking sound and the rest of the handler had finished.
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._1e, AudioPlayMode.WaitToComplete)    '"Connect your device to USB"
                Else
                    ListBox1.Items.Add("Drücken und halten Sie den <Knopf> und verbinden Sie Ihr Gerät mit USB!")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._1d, AudioPlayMode.WaitToComplete)    '"Connect your device to USB"
                End If

            Case 2
                If Lang = "EN" Then
                    ListBox1.Items.Add("Connect or reconnect your device to USB!")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._2e, AudioPlayMode.WaitToComplete)    '"Connect your device to USB"
                    If devname = "CVS" Then
                        ' The extra CVS sound plays in the background, so Print returns without
                        ' waiting for it.
                        My.Computer.Audio.Play(My.Resources._15e, AudioPlayMode.Background)
                    End If
                Else
                    ListBox1.Items.Add("Verbinden oder wiederverbinden Sie Ihr Gerät mit USB!")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._2d, AudioPlayMode.WaitToComplete)    '"Connect your device to USB"
                    If devname = "CVS" Then
                        My.Computer.Audio.Play(My.Resources._15d, AudioPlayMode.Background)
                    End If
                End If

            Case 3
                If Lang = "EN" Then
                    ListBox1.Items.Add("Device found as new drive " + newdriveString)
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._3e, AudioPlayMode.WaitToComplete)        '"Device found as new drive Z:\"
                Else
                    ListBox1.Items.Add("Gerät gefunden als neues Laufwerk " + newdriveString)
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._3d, AudioPlayMode.WaitToComplete)        '"Device found as new drive Z:\"
                End If

            Case 4
                If Lang = "EN" Then
                    ListBox1.Items.Add("   (" + removeddriveString + " removed)")
                    Me.Update()

                    My.Computer.Audio.Play(My.Resources._4e, AudioPlayMode.WaitToComplete)        '"Device removed
                Else
                    ListBox1.Items.Add("   (" + removeddriveString + " entfernt)")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._4d, AudioPlayMode.WaitToComplete)        '"Device removed
                End If
                ' A removal puts the exit button's colour back to neutral, clearing the red,
                ' yellow or green of the last result.
                If MonoLang Then
                    Button2.BackColor = Color.WhiteSmoke
                Else
                    Button1.BackColor = Color.WhiteSmoke
                End If

            Case 5
                If Lang = "EN" Then
                    ListBox1.Items.Add("Processing...")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._5e, AudioPlayMode.WaitToComplete)    '"in work..."
                Else
                    ListBox1.Items.Add("in Arbeit...")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._5d, AudioPlayMode.WaitToComplete)    '"in work..."
                End If

            Case 6
                If Lang = "EN" Then
                    ListBox1.Items.Add("*** Oops! No firmware file to flash. Exiting...")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._6e, AudioPlayMode.WaitToComplete)    '"Exiting program
                Else
                    ListBox1.Items.Add("*** Uups! Keine Firmware Datei zum Flashen. Beende...")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._6d, AudioPlayMode.WaitToComplete)    '"Exiting program
                End If
                If MonoLang Then
                    Button2.BackColor = Color.Red
                Else
                    Button1.BackColor = Color.Red
                End If

            Case 7
                If Lang = "EN" Then
                    ' drivenameString must be set before calling case 7 or case 11, as Processing
                    ' does.
                    ListBox1.Items.Add("*** Oops! No firmware.bin on " + drivenameString)
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("Connect another device for flashing or press EXIT...")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._7e, AudioPlayMode.WaitToComplete)        '"No firmware.bin on ?"
                Else
                    ListBox1.Items.Add("*** Uups! Kein firmware.bin auf " + drivenameString)
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("Schliessen Sie ein anderes Gerät an zum Flashen oder drücken Sie ENDE...")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._7d, AudioPlayMode.WaitToComplete)        '"No firmware.bin on ?"
                End If
                If MonoLang Then
                    Button2.BackColor = Color.Red
                Else
                    Button1.BackColor = Color.Red
                End If

            Case 8
                If Lang = "EN" Then
                    ListBox1.Items.Add("Press and hold the <button> and connect your device to USB!")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._1e, AudioPlayMode.WaitToComplete)    '"Connect your device to USB"
                Else
                    ListBox1.Items.Add("Drücken und halten Sie den <Knopf> und verbinden Sie Ihr Gerät mit USB!")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._1d, AudioPlayMode.WaitToComplete)    '"Connect your device to USB"
                End If

            Case 9
                If Lang = "EN" Then
                    ListBox1.Items.Add("*** Firmware on device is up to date already!")
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("Connect another device for flashing or press EXIT...")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._8e, AudioPlayMode.WaitToComplete)
                Else
                    ListBox1.Items.Add("*** Firmware des Gerätes ist bereits aktuell!")
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("Schliessen Sie ein anderes Gerät an zum Flashen oder drücken Sie ENDE...")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._8d, AudioPlayMode.WaitToComplete)
                End If
                If MonoLang Then
                    Button2.BackColor = Color.Yellow
                Else
                    Button1.BackColor = Color.Yellow
                End If

            Case 10
                If Lang = "EN" Then
                    ListBox1.Items.Add("    deleting old firmware...")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._9e, AudioPlayMode.WaitToComplete)        '"deleting old firmware"
                Else
                    ListBox1.Items.Add("    lösche alte Firmware...")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._9d, AudioPlayMode.WaitToComplete)        '"deleting old firmware"
                End If

            Case 11
                If Lang = "EN" Then
                    ListBox1.Items.Add("    copying " + pathnameString + " to " + drivenameString + "...")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._10e, AudioPlayMode.WaitToComplete)    '"copying new firmware"
                Else
                    ListBox1.Items.Add("    kopiere " + pathnameString + " zu " + drivenameString + "...")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._10d, AudioPlayMode.WaitToComplete)    '"copying new firmware"
                End If

            Case 12
                If Lang = "EN" Then
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("*** all done.  Enjoy the new firmware!")
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("Connect another device for flashing or press EXIT...")
                    ListBox1.Items.Add("Press and hold the <button> and connect your device to USB!")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._11e, AudioPlayMode.WaitToComplete)     '"all done"
                Else
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("*** alles fertig.  Viel Spaß mit der neuen Firmware!")
                    ListBox1.Items.Add(" ")
                    ListBox1.Items.Add("Schliessen Sie ein anderes Gerät an zum Flashen oder drücken Sie ENDE...")
                    ListBox1.Items.Add("Drücken und halten Sie den <Knopf> und verbinden Sie Ihr Gerät mit USB!")
                    Me.Update()
                    My.Computer.Audio.Play(My.Resources._11d, AudioPlayMode.WaitToComplete)     '"all done"
                End If
                ' The count and the switch back to DefLanguage happen only in production mode, so
                ' every operator starts the next device in the default language. A language switch
                ' that shows this message again (lastmsgID 12) neither counts nor switches back.
                If Prod AndAlso lastmsgID <> 12 Then
                    FlashCounter = FlashCounter + 1
                    If MonoLang Then
                        Button2.Text = "EXIT                                     flashed: " + CStr(FlashCounter)
                    Else
                        If DefLanguage = "EN" Then
                            EN.BringToFront()
                            Lang = "EN"
                            Button1.Text = "EXIT                                     flashed: " + CStr(FlashCounter)
                        Else
                            DE.BringToFront()
                            Lang = "DE"
                            Button1.Text = "ENDE                                     flashed: " + CStr(FlashCounter)
                        End If

                    End If
                End If
                ' Green marks a successful flash whether or not production mode is on.
                If MonoLang Then
                    Button2.BackColor = Color.LightGreen
                Else
                    Button1.BackColor = Color.LightGreen
                End If


            ' The sound starts in the background and the modal message box then waits for OK. No
            ' list line is added, so the SelectedIndex step below keeps the last existing line
            ' selected.
            Case 13
                If Lang = "EN" Then
                    My.Computer.Audio.Play(My.Resources._12e, AudioPlayMode.Background)
                    MsgBox(errfilename + " read error!")      '"Copy Read Failure"
                Else
                    My.Computer.Audio.Play(My.Resources._12d, AudioPlayMode.Background)
                    MsgBox(errfilename + " Lesefehler!")      '"Copy Read Failure"
                End If
                If MonoLang Then
                    Button2.BackColor = Color.Red
                Else
                    Button1.BackColor = Color.Red
                End If

            Case 14
                If Lang = "EN" Then
                    MsgBox(errfilename + " write error!")      '"Copy Write Failure"
                Else
                    MsgBox(errfilename + " Schreibfehler!")      '"Copy Write Failure"
                End If
                If MonoLang Then
                    Button2.BackColor = Color.Red
                Else
                    Button1.BackColor = Color.Red
                End If

        End Select

        ' Count - 1 selects the newest line, which scrolls the list down to it.
        ListBox1.SelectedIndex = (ListBox1.Items.Count - 1)
        lastmsgID = msgID
    End Sub

    ''' <summary>
    ''' Returns a new list with one DriveInfo per logical drive letter. WndProc uses it for the
    ''' post-removal snapshot, and Load uses it for the baseline.
    ''' </summary>
    Private Function GetAllDrives() As List(Of System.IO.DriveInfo)

        Dim temp_allDrives As New List(Of System.IO.DriveInfo)

        For Each driveletter As String In System.IO.Directory.GetLogicalDrives()
            temp_allDrives.Add(New System.IO.DriveInfo(driveletter))
        Next

        Return temp_allDrives

    End Function

    ''' <summary>
    ''' Match test for List.Find. It is true when the drive's Name, such as "E:\", equals
    ''' find_driveinfo_arg exactly.
    ''' </summary>
    Private Function find_driveinfo(ByVal d As System.IO.DriveInfo)
        If d.Name = find_driveinfo_arg Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Flashes the drive in drivename. The steps are: find the image, find firmware.bin, compare,
    ''' delete, read the image, write it. Each early exit first shows its message. Messages 7 and 9
    ''' then repeat the connect prompt, so the operator can attach the next device.
    ''' </summary>
    Private Sub Processing()
        ' Local copy buffer with the same 131073-byte size as loadbuf.
        Dim buf(&H20000) As Byte
        Dim size As Integer


        Print(5)

        ' The first path GetFiles yields is used. If nothing matches, foundcopyfile keeps its
        ' earlier value, which starts as Nothing.
        For Each foundFile As String In My.Computer.FileSystem.GetFiles(My.Computer.FileSystem.CurrentDirectory, FileIO.SearchOption.SearchTopLevelOnly, loadfilname)
            foundcopyfile = foundFile
            If foundFile <> "" Then
                Exit For
            End If
        Next

        ' VB compares Nothing equal to "", so this also catches the case where no image was ever
        ' found. The program shows message 6, waits about 11 seconds in total with a repaint
        ' between the sleeps, and then ends the process.
        If foundcopyfile = "" Then
            Print(6)
            Threading.Thread.Sleep(1000)
            Me.Update()
            Threading.Thread.Sleep(10000)
            Me.Update()
            End
        End If

        Dim dirToLookFrom As New System.IO.DirectoryInfo(drivename)

        ' <=====================================================>
        'Here I'm searching for just one specified file
        ' A drive with no medium, such as an empty card reader slot, has no root folder and counts
        ' as a drive without firmware.bin.
        Dim foundFiles() As System.IO.FileInfo = If(dirToLookFrom.Exists, dirToLookFrom.GetFiles("firmware.bin"), New System.IO.FileInfo() {})
        ' The search is for one exact name, and the last entry returned wins.
        For Each foundFile As System.IO.FileInfo In foundFiles
            founddelfile = foundFile.Name
        Next
        ' <=====================================================>

        If founddelfile = "" Then
            drivenameString = drivename
            Print(7)
            If buttondevice Then
                Print(1)
            Else
                Print(2)
            End If
            Exit Sub
        End If

        ' For "E:\" this gives "E:\firmware.bin"; a root without a trailing separator gets one.
        founddelpath = System.IO.Path.Combine(drivename, founddelfile)
        ' Cleared so that the next drive's search starts from empty.
        founddelfile = ""

        ' Compare reads founddelpath and foundcopyfile, so both must be set before this call.
        Compare()   'test if old firmware is equal to new firmware
        ' A read error in Compare has been shown (message 13), and the drive is left as it is.
        If lastmsgID = 13 Then Exit Sub

        ' Example: the old and new files both have 1000 bytes and match byte for byte. Equal is
        ' True, the device is left untouched and the button turns yellow.
        If equal Then
            equal = False
            Print(9)
            If buttondevice Then
                Print(1)
            Else
                Print(2)
            End If
            Exit Sub


        End If


        ' The old firmware.bin is deleted before the new image is written. If the delete fails,
        ' the drive is left with its old file and the exit button turns red.
        Print(10)
        Try
            My.Computer.FileSystem.DeleteFile(founddelpath)
        Catch ex As Exception
            errfilename = founddelpath
            Print(14)   'could not delete on target, e.g. a write-protected drive
            Exit Sub
        End Try

        ' Only the file name is shown in message 11; the full path stays in foundcopyfile.
        pathnameString = System.IO.Path.GetFileName(foundcopyfile)
        drivenameString = drivename

        Print(11)

        Try

            ' The whole image goes into buf in one Read call, with size taken from the stream
            ' length.
            Using f As New System.IO.FileStream(foundcopyfile, IO.FileMode.Open, IO.FileAccess.Read)
                size = f.Length
                f.Read(buf, 0, size)
                f.Close()
            End Using
        Catch ex As Exception
            errfilename = foundcopyfile
            Print(13)
            Exit Sub
        End Try

        Try
            ' The new file gets the image's own name, not firmware.bin. For example, an image
            ' named r2_bec_x.bin is written as E:\r2_bec_x.bin. FileMode.Create replaces any
            ' existing file of that name.
            Using f As New System.IO.FileStream(System.IO.Path.Combine(drivename, System.IO.Path.GetFileName(foundcopyfile)), IO.FileMode.Create, IO.FileAccess.Write)
                f.Write(buf, 0, size)
                f.Close()
            End Using
        Catch ex As Exception
            errfilename = System.IO.Path.Combine(drivename, System.IO.Path.GetFileName(foundcopyfile))
            Print(14)   'could not write on target now
            Exit Sub
        End Try
        ' Reaching here means the delete, the read and the write all succeeded.
        Print(12)


    End Sub

    ''' <summary>
    ''' Reads the drive's old firmware into a local buffer and the new image into loadbuf. It then
    ''' sets equal. Either read failing shows message 13, which Processing checks through lastmsgID
    ''' after this call returns.
    ''' </summary>
    Private Sub Compare()

        Dim oldbuf(&H20000) As Byte
        Dim oldsize As Integer

        Try

            ' oldbuf is local, so each comparison starts from a zeroed buffer.
            Using f As New System.IO.FileStream(founddelpath, IO.FileMode.Open, IO.FileAccess.Read)
                oldsize = f.Length
                f.Read(oldbuf, 0, oldsize)
                f.Close()
            End Using
        Catch ex As Exception
            errfilename = founddelpath
            Print(13)
        End Try

        Try
            Using f As New System.IO.FileStream(foundcopyfile, IO.FileMode.Open, IO.FileAccess.Read)
                loadsize = f.Length
                f.Read(loadbuf, 0, loadsize)
                f.Close()
            End Using
        Catch ex As Exception
            errfilename = foundcopyfile
            Print(13)
        End Try

        ' Files of different lengths are never equal; the loop compares the loadsize bytes read.
        equal = (oldsize = loadsize)
        ' Example: sizes of 1000 and 1000 give True, and a single differing byte at index 500
        ' turns it False. Sizes of 900 and 1000 are False before the loop starts.
        For i As Integer = 0 To loadsize - 1
            If oldbuf(i) <> loadbuf(i) Then
                equal = False
            End If
        Next

    End Sub

    ''' <summary>
    ''' Flips the language between EN and DE, shows the matching toggle image in front and relabels
    ''' Button1. It then repeats the last message in the new language. DE_Click does the same flip,
    ''' so either toggle switches languages.
    ''' </summary>
    Private Sub EN_Click(sender As Object, e As EventArgs) Handles EN.Click
        If Lang = "EN" Then
            DE.BringToFront()
            Lang = "DE"
            If Prod Then
                Button1.Text = "ENDE                                     flashed: " + CStr(FlashCounter)

            Else
                Button1.Text = "ENDE"
            End If

        Else
            EN.BringToFront()
            Lang = "EN"
            If Prod Then
                Button1.Text = "EXIT                                     flashed: " + CStr(FlashCounter)

            Else
                Button1.Text = "EXIT"

            End If

        End If
        ' The repeated message uses the stored drive names, so messages 3, 4, 7 and 11 show the
        ' same drive again.
        Print(lastmsgID)
    End Sub

    Private Sub DE_Click(sender As Object, e As EventArgs) Handles DE.Click

        If Lang = "EN" Then
            DE.BringToFront()
            Lang = "DE"
            If Prod Then
                Button1.Text = "ENDE                                     flashed: " + CStr(FlashCounter)

            Else
                Button1.Text = "ENDE"

            End If
        Else
            EN.BringToFront()
            Lang = "EN"
            If Prod Then
                Button1.Text = "EXIT                                     flashed: " + CStr(FlashCounter)

            Else
                Button1.Text = "EXIT"

            End If
        End If
        Print(lastmsgID)
    End Sub

    ''' <summary>
    ''' Plays the closing sound to the end, and then End stops the whole process at once.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If Lang = "EN" Then     ' "Program terminating"
            My.Computer.Audio.Play(My.Resources._14e, AudioPlayMode.WaitToComplete)
        Else
            My.Computer.Audio.Play(My.Resources._14d, AudioPlayMode.WaitToComplete)
        End If
        End
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If Lang = "EN" Then     ' "Program terminating"
            My.Computer.Audio.Play(My.Resources._14e, AudioPlayMode.WaitToComplete)
        Else
            My.Computer.Audio.Play(My.Resources._14d, AudioPlayMode.WaitToComplete)
        End If
        End
    End Sub

    ''' <summary>
    ''' A nonzero UShort counts as True. The counter runs from 10 down to 0, shows the first prompt
    ''' once when it reaches 0, and then stays at 0, so later ticks do nothing.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If startctr Then
            startctr -= 1
            If startctr = 0 Then
                If buttondevice Then
                    Print(1)    'tell to press and hold the ug button
                Else
                    Print(2)    'for CVS16
                End If


            End If

        End If

    End Sub

End Class
