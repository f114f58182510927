' A Windows Forms tool for updating a USB HID device's firmware, with a hidden serial terminal. On
' load it extracts embedded files into a temp folder. It then starts a background thread that
' polls for a HID device with the VID/PID pair and subscribes to that device's insert and remove
' events. On insertion, the device's product string and version decide whether Button1 is enabled.
' The flash buttons run the extracted flasher on a worker task and stream its output into
' RichTextBox1 through printlog. Every RichTextBox change in printlog and printlog_noret goes
' through InvokeControl, because these methods are called from worker, HID-event and serial
' threads as well as the UI thread.
Imports System.IO
Imports System.IO.Ports
Imports System.Management
Imports HidLibrary
Imports System.ComponentModel
Imports System.Threading
Imports System.Drawing

Public Class Form1
    ''' <summary>
    ''' Vendor and product IDs passed to HidDevices.Enumerate in SearchUsbLoop; a device must match
    ''' both to be picked up.
    ''' </summary>
    Const VID As Integer = &H4D8
    Const PID As Integer = &H3C

    ''' <summary>
    ''' WithEvents wires OutputDataReceived to the log; FlashFile assigns a new Process on each
    ''' flash, so the handlers always follow the latest run.
    ''' </summary>
    WithEvents mphidflashProcess As Process
    ''' <summary>
    ''' Assigned by the search thread; WithEvents attaches myDevice_Inserted and myDevice_Removed
    ''' once it is set.
    ''' </summary>
    WithEvents myDevice As HidDevice
    Private HidSearchThread As Thread

    ''' <summary>
    ''' Filled from the device's product string in myDevice_Inserted and checked again by
    ''' FlashRoutine before flashing.
    ''' </summary>
    Private ProductID As String
    Private ManufacturerID As String
    ''' <summary>
    ''' All extracted files land here, and Form1_Closed deletes the whole folder.
    ''' </summary>
    Private temppath As String = My.Computer.FileSystem.SpecialDirectories.Temp + "\fw_taldavia-m21t-36_v106"

    Private mphidflash_path As String = temppath + "\mphidflash.exe"
    ''' <summary>
    ''' A relative name: FlashFile switches the current directory to temppath, so the flasher finds
    ''' it there. Both flash buttons overwrite it before starting.
    ''' </summary>
    Dim P1_path As String = "TALDAVIA-M21T-3G_v106.HEX"

    ''' <summary>
    ''' Set only after the Ctrl-click password dialog succeeds; it makes myDevice_Inserted accept
    ''' the device whatever its version.
    ''' </summary>
    Dim bypass As Boolean

    WithEvents SerialPortWatcher As ManagementEventWatcher
    Dim port_index As Integer
    ''' <summary>
    ''' The port chosen last, restored whenever the port list is rebuilt.
    ''' </summary>
    Dim last_port As String = ""

    ''' <summary>
    ''' The ARGB integer from the font dialog, stored as text; an empty value means plain black is
    ''' used.
    ''' </summary>
    Dim def_color As String

    Dim general_font As Font

    Private Sub DisconnectTerminal()
        ToolStripComboBox1.Enabled = True

    End Sub
    Public Sub StartDetection()


        ' Win32_DeviceChangeEvent fires for any device plug or unplug, not only serial ports, so
        ' the port list is refreshed on every change.
        Dim query As WqlEventQuery = New WqlEventQuery("SELECT * FROM Win32_DeviceChangeEvent")



        SerialPortWatcher = New ManagementEventWatcher()
        SerialPortWatcher.Query = query
        SerialPortWatcher.Start()


    End Sub
    Private Sub Arrived(sender As Object, e As EventArrivedEventArgs) Handles SerialPortWatcher.EventArrived
        ' EventArrived runs on a WMI thread, so the refresh is run through Me.Invoke on the thread
        ' that owns the combo box.
        Me.Invoke(New SerialPortWatcherAssistDelegate(AddressOf SerialPortWatcherAssist))

    End Sub
    Private Delegate Sub SerialPortWatcherAssistDelegate()

    Private Sub SerialPortWatcherAssist()

        Try
            With ToolStripComboBox1
                ' Clearing sets SelectedIndex to -1, but the SelectedIndexChanged handler ignores
                ' -1, so last_port survives the rebuild.
                .Items.Clear()
                .Items.AddRange(SerialPort.GetPortNames)

                ' Example: ports COM3 and COM5 with last_port COM5 gives index 1. If last_port is
                ' gone, the next line picks index 0. With no ports the index stays -1.
                If .Items.Contains(last_port) Then .SelectedIndex = .Items.IndexOf(last_port)
                If .SelectedIndex = -1 AndAlso .Items.Count > 0 Then .SelectedIndex = 0
                Debug.WriteLine(.SelectedText)
            End With
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Returns True only if the file existed and was removed; a missing file or a logged failure
    ''' both give False.
    ''' </summary>
    Private Function deletefile(filepath As String) As Boolean

        Try

            If (My.Computer.FileSystem.FileExists(filepath)) Then
                My.Computer.FileSystem.DeleteFile(filepath, FileIO.UIOption.OnlyErrorDialogs,
                    FileIO.RecycleOption.DeletePermanently, FileIO.UICancelOption.ThrowException)
                Return True
            End If
        Catch ex As Exception
            printlog(Now.ToString("G") + " ERROR :  " + ex.Message, "Red")
        End Try

        Return False
    End Function

    ' Copy embedded resource To destination On disk
    Private Function copyFile(name As String, destination As String, filehidden As Boolean, folderhidden As Boolean) As Boolean

        Try

            ' An existing copy at the destination is kept as is; otherwise the resource is read
            ' and written out. Any exception is logged and gives False.
            Dim location_with_file_name As String = destination & "\" & name
            If (Not My.Computer.FileSystem.DirectoryExists(destination)) Then
                My.Computer.FileSystem.CreateDirectory(destination)
            End If
            ' Copy file from simple file.
            If My.Computer.FileSystem.FileExists(location_with_file_name) Then
                Return True
            Else

                ' Copy file from Resource (embedded) file.
                Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

                ' Resources are looked up under the "FwUpdate." prefix. An unknown name makes
                ' GetManifestResourceStream return Nothing, so the Length access below throws and
                ' the Catch logs it.
                Dim myStream As System.IO.Stream = myAssembly.GetManifestResourceStream("FwUpdate." + name)

                ' The upper bound is Length - 1, so a 1000-byte resource fills indices 0 through
                ' 999.
                Dim myBytes(CInt(myStream.Length) - 1) As Byte

                For i As Integer = 0 To CInt(myStream.Length - 1)

                    myBytes(i) = CByte(myStream.ReadByte())

                Next

                myStream.Close()

                ' Append is False, so any file of that name is overwritten.
                My.Computer.FileSystem.WriteAllBytes(location_with_file_name, myBytes, False)

                If (filehidden) Then
                    ' SetAttributes replaces every attribute with Hidden alone.
                    System.IO.File.SetAttributes(location_with_file_name, IO.FileAttributes.Hidden)
                End If
                If (folderhidden) Then
                    System.IO.File.SetAttributes(destination, IO.FileAttributes.Hidden)
                End If

                Return True
            End If


        Catch ex As Exception
            printlog(Now.ToString("G") + " ERROR :  " + ex.Message, "Red")
            Return False
        End Try
        End
        Return False
    End Function
    ''' <summary>
    ''' Removes the extracted "inf" folder first, then the whole temp folder with its extracted
    ''' files.
    ''' </summary>
    Private Sub Form1_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Try
            If My.Computer.FileSystem.DirectoryExists(temppath + "\inf") Then _
                My.Computer.FileSystem.DeleteDirectory(temppath + "\inf", FileIO.DeleteDirectoryOption.DeleteAllContents)

            If My.Computer.FileSystem.DirectoryExists(temppath) Then _
                My.Computer.FileSystem.DeleteDirectory(temppath, FileIO.DeleteDirectoryOption.DeleteAllContents)
        Catch ex As Exception
            printlog(Now.ToString("G") + " ERROR :  " + ex.Message, "Red")
        End Try

    End Sub
    ''' <summary>
    ''' Stops the search thread and the WMI watcher so no more events reach the closing form. Close
    ''' and Dispose then release the flasher's Process object; they do not end a flasher that is
    ''' still running.
    ''' </summary>
    Private Sub Form1_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            If HidSearchThread IsNot Nothing Then
                HidSearchThread.Abort()
            End If
            If SerialPortWatcher IsNot Nothing Then SerialPortWatcher.Stop()
        Catch ex As Exception
            printlog(Now.ToString("G") + " ERROR :  " + ex.Message, "Red")
        End Try

        Try
            If mphidflashProcess IsNot Nothing Then
                mphidflashProcess.Close()
                mphidflashProcess.Dispose()
            End If

        Catch ex As Exception
            printlog(Now.ToString("G") + " ERROR :  " + ex.Message, "Red")
        End Try

    End Sub


    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The terminal toolbar stays hidden until the password unlock in
        ' ToolStripStatusLabel1_Click.
        ToolStrip1.Visible = False
        general_font = RichTextBox1.Font

        Try
            ' Fills the repeat-interval list with two-decimal seconds "0.10", "0.20" and up.
            ' Selecting index 0 sets Timer1.Interval to 100 ms through
            ' ToolStripComboBox2_SelectedIndexChanged.
            Dim i = 0.1F
            Do
                ToolStripComboBox2.Items.Add(i.ToString("n2"))
                i += 0.1F
            Loop While i <= 5.0F

            ToolStripComboBox2.SelectedIndex = 0
            ToolStripComboBox2.AutoSize = True
        Catch ex As Exception

        End Try

        ' Reuses the disconnect handler to start in the "not connected" state: Connect enabled,
        ' Disconnect disabled, port closed.
        ToolStripButton2_Click(sender, e)
        ' Fills the port list once before the watcher starts, since the watcher only reacts to
        ' later device changes.
        SerialPortWatcherAssist()

        StartDetection()
        ToolStripStatusLabel1.Text = "USB Detached"
        copyFile("mphidflash.exe", temppath, True, False)
        copyFile(P1_path, temppath, True, False)
        copyFile("SE_TALDAVIA110T.hex", temppath, True, False)
        copyFile("TALDAVIA-M21T-3G_v106.hex", temppath, True, False)

        copyFile("inf.zip", temppath, True, False)
        Try
            ' ExtractToDirectory throws if an extracted file already exists in temppath; the error
            ' is logged and loading continues.
            System.IO.Compression.ZipFile.ExtractToDirectory(temppath + "\inf.zip", temppath)
        Catch ex As Exception
            printlog(Now.ToString("G") + " ERROR :  " + ex.Message, "Red")
        End Try


        deletefile(temppath + "\inf.zip")


        Me.Text = "Firmware update for " + My.Settings.DEVICE + " - version: v" + My.Settings.VERSION
        printlog(My.Settings.RNOTE, "Gray")

        ' Start the thread that looks for a matching USB HID device.
        HidSearchThread = New Thread(AddressOf SearchUsbLoop)
        ' A background thread, so the endless search loop does not hold the process open after the
        ' form closes.
        HidSearchThread.Name = "HidSearchThread"
        HidSearchThread.IsBackground = True ' Don't prevent app exit
        HidSearchThread.Priority = ThreadPriority.BelowNormal
        HidSearchThread.Start()
    End Sub

    ''' <summary>
    ''' This loop runs in its own thread. It searches for a USB HID device.
    ''' Once found, it enables device event monitoring and then exits.
    ''' </summary>
    Private Sub SearchUsbLoop()

        ' Polls every 500 ms and keeps the first matching device. Setting MonitorDeviceEvents
        ' makes HidLibrary raise Inserted and Removed on that object, so later reconnects are
        ' handled by those events and the loop is left. With no device it keeps polling until the
        ' process ends.
        myDevice = Nothing

        While True
            Thread.Sleep(500)
            Debug.WriteLine("no")
            myDevice = HidDevices.Enumerate(VID, PID).FirstOrDefault()
            If myDevice IsNot Nothing Then
                Debug.WriteLine("FOUND")
                myDevice.MonitorDeviceEvents = True
                Exit While
            End If

        End While
    End Sub


    Private Sub FlashFile(ByVal filename As String)

        mphidflashProcess = New Process()


        ' SetCurrentDirectory affects the whole process, not just the flasher.
        Directory.SetCurrentDirectory(temppath)
        With mphidflashProcess
            .StartInfo.FileName = mphidflash_path
            ' The file name is inserted without quotes, so it must not contain spaces.
            .StartInfo.Arguments = "-w " + filename + " -s -r"
            .StartInfo.UseShellExecute = False
            .StartInfo.RedirectStandardOutput = True
            .StartInfo.CreateNoWindow = True
            .EnableRaisingEvents = True
            .Start()
            ' Asynchronous reading raises OutputDataReceived once per line of the flasher's
            ' standard output; the handler passes each line to printlog.
            .BeginOutputReadLine()
        End With


    End Sub
    ''' <summary>
    ''' Runs on the worker task started by the buttons and blocks it until the flasher exits. An
    ''' exit code of 0 counts as success; any other code reports failure.
    ''' </summary>
    Public Function FlashP1() As Boolean
        printlog("Flashing processor....keep calm and be happy...", "DarkOrange")
        printlog("")

        FlashFile(P1_path)
        Call mphidflashProcess.WaitForExit()

        Thread.Sleep(1000)
        printlog("")

        Return (mphidflashProcess.ExitCode = 0)
    End Function


    ''' <summary>
    ''' Flashes only when the last inserted device reported one of these two product strings;
    ''' otherwise it returns without logging anything.
    ''' </summary>
    Private Sub FlashRoutine()
        If (ProductID = "SMSBM21T3G" Or ProductID = "HIDUSBBootloader") Then
            If FlashP1() Then
                printlog("")
                printlog("FIRMWARE UPDATE COMPLETED SUCCESSFULLY!!", "Green")
                printlog("")
            Else
                printlog("")
                printlog("ERROR!!", "Red")
            End If
        Else

        End If

    End Sub

    ''' <summary>
    ''' The button disables itself, and only myDevice_Inserted turns it back on when a matching
    ''' device is inserted again. P1_path is set before the task starts, so the worker reads the new
    ''' value.
    ''' </summary>
    Private Async Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        P1_path = "TALDAVIA-M21T-3G_v106.HEX"
        Button1.Enabled = False
        Await Task.Run(AddressOf FlashRoutine)
    End Sub

    ''' <summary>
    ''' Same flow as Button1 with the second image; this button becomes visible only after the
    ''' password unlock.
    ''' </summary>
    Private Async Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Button2.Enabled = False
        P1_path = "SE_TALDAVIA110T.hex"
        Await Task.Run(AddressOf FlashRoutine)
    End Sub

    ''' <summary>
    ''' HidLibrary raises this off the UI thread, so the status label is changed through
    ''' InvokeControl. Data is reused for both reads, and a failed read leaves the previous
    ''' ManufacturerID or ProductID in place.
    ''' </summary>
    Private Sub myDevice_Inserted() Handles myDevice.Inserted

        FwUpdate.Invoke.InvokeControl(StatusStrip1, Sub(x As StatusStrip) ToolStripStatusLabel1.Text = "USB Attached")
        Thread.Sleep(1000)
        printlog("")

        'Info from keyboard attached
        Dim data() As Byte = Nothing

        If myDevice.ReadManufacturer(data) Then ManufacturerID = GetTextString(data)
        If myDevice.ReadProduct(data) Then ProductID = GetTextString(data)


        ' Hex turns a version value of &H500 into "500", which is the only version accepted
        ' without bypass.
        If Hex(myDevice.Attributes.Version) = "500" Or bypass Then

            If (ProductID = "SMSBM21T3G" Or ProductID = "HIDUSBBootloader") Then
                printlog("Device: TALDAVIA-M21T-3G", "Red")
                FwUpdate.Invoke.InvokeControl(Button1, Sub(x As Button) x.Enabled = True)
            End If
            printlog("")
            printlog("Manufacturer:".PadRight(18, "."c) + ManufacturerID, "Blue")
            printlog("ProductID:".PadRight(18, "."c) + ProductID, "Blue")

            printlog("Version:".PadRight(18, "."c) + Hex(myDevice.Attributes.Version), "Blue")

            printlog("")
        Else
            printlog("")
            printlog("Device not compatible!", "Red")

        End If
    End Sub


    Private Sub myDevice_Removed() Handles myDevice.Removed
        FwUpdate.Invoke.InvokeControl(StatusStrip1, Sub(x As StatusStrip) ToolStripStatusLabel1.Text = "USB Detached")
        Thread.Sleep(1000)
        printlog("")
        printlog("--DEVICE DETACHED--", "Gray")
    End Sub

    ''' <summary>
    ''' Writes one line plus a newline at the end of the log. A Nothing txt is concatenated as empty
    ''' text, so it produces a blank line.
    ''' </summary>
    Private Sub printlog(ByVal txt As String, Optional ByVal pencolor As String = "Black")

        If Not txt Is Nothing Then
            ' Collapses three consecutive newlines into one.
            txt = txt.Replace(vbNewLine & vbNewLine & vbNewLine, vbNewLine)
        End If
        FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.SelectionStart = x.TextLength)


        ' "Black" is the default argument, so the user's colour from the font dialog applies only
        ' to lines logged without an explicit colour.
        If pencolor = "Black" Then
            If def_color <> "" Then
                FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.SelectionColor = Color.FromArgb(def_color))
            Else
                FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.SelectionColor = Color.FromName(pencolor))
            End If
        Else
            FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.SelectionColor = Color.FromName(pencolor))
        End If


        FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.SelectedText = txt + vbNewLine)


        FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.SelectionStart = x.TextLength)
        FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.ScrollToCaret())
    End Sub

    ''' <summary>
    ''' Appends text with no trailing newline and with the user's font and colour, which suits
    ''' serial data arriving in arbitrary chunks.
    ''' </summary>
    Private Sub printlog_noret(ByVal txt As String)

        FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.SelectionStart = x.TextLength)
        If def_color <> "" Then
            FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.SelectionColor = Color.FromArgb(def_color))
        Else
            FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.SelectionColor = Color.FromName("Black"))
        End If
        FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.SelectionFont = general_font)

        FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.SelectedText = txt)

        FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.SelectionStart = x.TextLength)
        FwUpdate.Invoke.InvokeControl(RichTextBox1, Sub(x As RichTextBox) x.ScrollToCaret())

    End Sub

    Private Sub mphidflashProcess_OutputDataReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs) Handles mphidflashProcess.OutputDataReceived
        printlog(e.Data)
    End Sub

    Private Sub mphidflashProcess_ErrorDataReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs) Handles mphidflashProcess.ErrorDataReceived
        printlog("error!!")
    End Sub

    Private Sub mphidflashProcess_Exited(ByVal sender As Object, ByVal e As System.EventArgs) Handles mphidflashProcess.Exited

    End Sub

    ''' <summary>
    ''' Keeps only letter and digit characters. Example: bytes for 'A', 0, '1', 0, ' ', 0 give "A1",
    ''' since the zero bytes and the space are dropped. The product strings are therefore compared
    ''' without spaces or punctuation.
    ''' </summary>
    Private Function GetTextString(ByVal data As Byte()) As String


        Dim result As String = ""

        For Each ch As Byte In data
            If Char.IsLetterOrDigit(ChrW(ch)) Then result &= ChrW(ch)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Moves focus straight to GroupBox1 so TextBox2 can never hold it.
    ''' </summary>
    Private Sub TextBox2_GotFocus(sender As Object, e As EventArgs) Handles TextBox2.GotFocus
        GroupBox1.Focus()

    End Sub

    ''' <summary>
    ''' A Ctrl+click opens the login dialog. The right password sets bypass, clears the log, and
    ''' shows Button2, Label2 and the terminal toolbar.
    ''' </summary>
    Private Sub ToolStripStatusLabel1_Click(sender As Object, e As EventArgs) Handles ToolStripStatusLabel1.Click
        If My.Computer.Keyboard.CtrlKeyDown Then

            Using loginDialog As New LoginForm1
                If loginDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                    If loginDialog.PasswordTextBox.Text() = "<ADMIN_PASSWORD>" Then
                        bypass = True
                        RichTextBox1.Clear()
                        Button2.Visible = True
                        Label2.Visible = True
                        ToolStrip1.Visible = True


                    Else
                        MsgBox("Wrong Password")
                    End If

                End If
            End Using

        End If


    End Sub

    Private Sub ToolStripComboBox1_Click(sender As Object, e As EventArgs) Handles ToolStripComboBox1.Click
    End Sub

    Private Sub ToolStripComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ToolStripComboBox1.SelectedIndexChanged
        With ToolStripComboBox1
            ' Ignores -1 so that a list being cleared does not erase the remembered port.
            If .SelectedIndex > -1 Then last_port = ToolStripComboBox1.Text

        End With
    End Sub

    ''' <summary>
    ''' Opens the selected port at a fixed 115200 baud; a failed Open is logged in red.
    ''' </summary>
    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        RichTextBox1.Clear()


        Try
            ToolStripComboBox1.Enabled = False
            ToolStripButton1.Enabled = False
            ToolStripButton2.Enabled = True
            SerialPort1.PortName = ToolStripComboBox1.Text
            SerialPort1.BaudRate = 115200

            SerialPort1.Open()
            printlog(Now.ToString("G") + ": Connected to port " + SerialPort1.PortName + " " + CStr(SerialPort1.BaudRate), "Green")
            printlog(vbNewLine)

            RichTextBox1.Focus()

        Catch ex As Exception
            printlog(Now.ToString("G") + " ERROR :  " + ex.Message, "Red")
        End Try


    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        ToolStripComboBox1.Enabled = True
        ToolStripButton1.Enabled = True
        ToolStripButton2.Enabled = False
        SerialPort1.Close()
    End Sub

    ''' <summary>
    ''' Every key is kept out of the text box. Only letters, digits, punctuation, symbols, Enter and
    ''' Backspace are sent, and the device's reply reaches the log through SerialPort1_DataReceived.
    ''' </summary>
    Private Sub RichTextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles RichTextBox1.KeyPress
        e.Handled = True
        If (SerialPort1 IsNot Nothing AndAlso SerialPort1.IsOpen) Then
            If Char.IsLetterOrDigit(e.KeyChar) Or Char.IsPunctuation(e.KeyChar) _
                Or Char.IsSymbol(e.KeyChar) Or e.KeyChar = ControlChars.Cr Or e.KeyChar = ControlChars.Back Then
                SerialPort1.Write(CStr(e.KeyChar))

                If e.KeyChar = ControlChars.Back Then
                    Dim lastLine As Integer = RichTextBox1.GetLineFromCharIndex(RichTextBox1.TextLength - 1)
                    Dim caretLine As Integer = RichTextBox1.GetLineFromCharIndex(RichTextBox1.SelectionStart)
                    Debug.WriteLine(CStr(lastLine) + " : " + CStr(caretLine))
                    ' The last character is removed only when the caret is on the last line, which
                    ' matches what the device is told to delete.
                    If (lastLine = caretLine) Then
                        RichTextBox1.Select(RichTextBox1.Text.Length - 1, 1)
                        RichTextBox1.SelectedText = ""
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raised on a serial-port thread. Line feeds and backspace characters are removed before the
    ''' text is appended with no extra newline.
    ''' </summary>
    Private Sub SerialPort1_DataReceived(sender As Object, e As SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        Dim str As String = SerialPort1.ReadExisting()
        str = str.Replace(vbLf, "")
        str = str.Replace(vbBack, "")
        printlog_noret(str)

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If (SerialPort1 IsNot Nothing AndAlso SerialPort1.IsOpen) Then
            If ToolStripButton3.Checked Then
                ' Only text starting with "at" or "AT" is resent each tick, with CR LF added; a
                ' mixed-case start such as "At" is not sent.
                If ToolStripTextBox1.Text.StartsWith("at") Or ToolStripTextBox1.Text.StartsWith("AT") Then
                    SerialPort1.Write(ToolStripTextBox1.Text + vbCrLf)
                End If
            End If
        End If
    End Sub

    Private Sub ToolStripComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ToolStripComboBox2.SelectedIndexChanged
        ' Example: "0.50" becomes 500 ms. The list text and CDbl both use the current culture's
        ' decimal separator.
        If ToolStripComboBox2.SelectedIndex > -1 Then Timer1.Interval = CInt(CDbl(ToolStripComboBox2.Text) * 1000)
    End Sub

    Private Sub ToolStripButton3_CheckedChanged(sender As Object, e As EventArgs) Handles ToolStripButton3.CheckedChanged
        ' Checking the button starts the repeat timer and unchecking it stops the timer.
        Timer1.Enabled = ToolStripButton3.Checked
    End Sub

    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs) Handles ToolStripButton4.Click
        ColorDialog1.AllowFullOpen = True
        ColorDialog1.AnyColor = True
        If ColorDialog1.ShowDialog = DialogResult.OK Then RichTextBox1.BackColor = ColorDialog1.Color
    End Sub

    ''' <summary>
    ''' The chosen font is used only by printlog_noret. The colour is stored as ARGB text for
    ''' printlog's default lines and for printlog_noret.
    ''' </summary>
    Private Sub ToolStripButton5_Click(sender As Object, e As EventArgs) Handles ToolStripButton5.Click
        FontDialog1.Font = RichTextBox1.SelectionFont
        FontDialog1.ShowColor = True
        If FontDialog1.ShowDialog = DialogResult.OK Then
            general_font = FontDialog1.Font
            def_color = CStr(FontDialog1.Color.ToArgb())

        End If
    End Sub
End Class
