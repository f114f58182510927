Imports System.Reflection

''' <summary>
''' Tests the form's serial terminal against pty devices made by SerialDevice. Each test first goes
''' through Connect, which logs in as admin, picks the device's port and opens it. The tests then
''' check the port list, disconnecting, typed keys, auto-repeated commands and how received text is
''' shown. Received data reaches the form only through SerialDevice.Send, which raises DataReceived
''' itself. Typed keys reach it through the X server, so they depend on the form having focus, which
''' Login gives it.
''' </summary>
Public Class SerialTerminalTests

    <Fact>
    Public Sub PortListFollowsDeviceChangesAndKeepsTheChosenPort()
        ' Devices 40 and 41 make at least two entries in the list, so the last entry can be
        ' chosen.
        Using board As New Board(), first As New SerialDevice(40), second As New SerialDevice(41)
            Dim ports = board.Form.ToolStripComboBox1
            Board.WaitFor(Function() ports.Items.Contains(first.Port) AndAlso ports.Items.Contains(second.Port))
            Dim chosen = CStr(ports.Items(ports.Items.Count - 1))
            ports.SelectedItem = chosen
            ' A third port appears while one is chosen, and the combo's text must still name the
            ' chosen port once the list includes the new one.
            Using third As New SerialDevice(42)
                Board.WaitFor(Function() ports.Items.Contains(third.Port))
                Assert.Equal(chosen, ports.Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ConnectOpensTheChosenPortAndDisconnectClosesIt()
        Using board As New Board(), device As New SerialDevice(40)
            Connect(board, device)
            ' The log line must carry both the port and the baud rate 115200.
            Assert.Contains(": Connected to port " + device.Port + " 115200", board.Log)
            Assert.True(board.Form.SerialPort1.IsOpen)
            ' Disconnect must close the port and leave the port list enabled for choosing again.
            board.Form.ToolStripButton2.PerformClick()
            Assert.False(board.Form.SerialPort1.IsOpen)
            Assert.True(board.Form.ToolStripComboBox1.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub TypedKeysGoToTheDeviceWithoutEcho()
        Using board As New Board(), device As New SerialDevice(40)
            Connect(board, device)
            ' The log is kept here so the later comparison can prove that typed keys are not
            ' echoed into it.
            Dim log = board.Log
            ' Only "aT9,+x" may arrive, so the space is expected to be dropped, and Return must
            ' arrive as a carriage return.
            Board.Xdotool("type --delay 50 ""aT9,+ x""")
            Board.Xdotool("key Return")
            Board.WaitFor(Function() device.Received.EndsWith(vbCr))
            Assert.Equal("aT9,+x" + vbCr, device.Received)
            Board.Pump(200)
            Assert.Equal(log, board.Log)
        End Using
    End Sub

    <Fact>
    Public Sub BackspaceSendsCtrlHAndErasesTheLastCharacter()
        Using board As New Board(), device As New SerialDevice(40)
            Connect(board, device)
            ' Send waits until both bytes are readable and then raises DataReceived on this
            ' thread, so "OK" is already in the log when the next check runs.
            device.Send("OK", board.Form.SerialPort1)
            Assert.EndsWith("OK", board.Log)
            Board.Xdotool("key BackSpace")
            ' Backspace must reach the device as Ctrl+H (byte 8) and nothing else.
            Board.WaitFor(Function() device.Received = vbBack)
            Board.Pump(200)
            ' The log must end with a line feed followed by "O", which shows that only the K of
            ' the received "OK" was erased.
            Assert.EndsWith(vbLf + "O", board.Log)
        End Using
    End Sub

    <Fact>
    Public Sub AutoRepeatSendsAtCommandsOnEveryTickOnly()
        Using board As New Board(), device As New SerialDevice(40)
            Connect(board, device)
            ' Choosing 0.50, formatted with the current culture's n2, must give 0.5 × 1000 = 500
            ' ms as the timer interval.
            board.Form.ToolStripComboBox2.SelectedItem = 0.5F.ToString("n2")
            Assert.Equal(500, board.Form.Timer1.Interval)
            board.Form.ToolStripComboBox2.SelectedIndex = 0
            board.Form.ToolStripTextBox1.Text = "hello"
            ' With text that is not an AT command, starting the repeat must send nothing for half
            ' a second.
            board.Form.ToolStripButton3.PerformClick()
            Board.Pump(500)
            Assert.Equal("", device.Received)

            ' Once the text is an AT command, each tick sends it followed by CR LF, and two copies
            ' show that it repeats.
            board.Form.ToolStripTextBox1.Text = "AT+CSQ"
            Board.WaitFor(Function() device.Received.StartsWith("AT+CSQ" + vbCrLf + "AT+CSQ" + vbCrLf))
            ' The second click stops the repeat. After a 200 ms settle, nothing more may arrive in
            ' the next 500 ms.
            board.Form.ToolStripButton3.PerformClick()
            Board.Pump(200)
            Dim sent = device.Received
            Board.Pump(500)
            Assert.Equal(sent, device.Received)
        End Using
    End Sub

    <Fact>
    Public Sub ReceivedTextDropsLineFeedsAndBackspacesInTheTerminalLook()
        Using board As New Board(), device As New SerialDevice(40)
            Connect(board, device)
            ' What the font dialog would have set.
            Dim font As New Drawing.Font(Drawing.FontFamily.GenericMonospace, 12)
            ' general_font and def_color are private fields of the form, and the colour is stored
            ' as its ARGB number in text.
            SetField(board.Form, "general_font", font)
            SetField(board.Form, "def_color", CStr(Drawing.Color.Blue.ToArgb()))
            Dim start = board.Log.Length
            ' CR LF must show as CR alone. The backspace byte is dropped rather than acted on, so
            ' B stays and the new text reads OK, CR, ABC.
            device.Send("OK" + vbCrLf + "AB" + vbBack + "C", board.Form.SerialPort1)
            Assert.Equal("OK" + vbCr + "ABC", board.Log.Substring(start))
            ' The first two new characters must carry the font size and the blue colour set above.
            board.Form.RichTextBox1.Select(start, 2)
            Assert.Equal(font.Size, board.Form.RichTextBox1.SelectionFont.Size)
            Assert.Equal(Drawing.Color.Blue.ToArgb(), board.Form.RichTextBox1.SelectionColor.ToArgb())
        End Using
    End Sub

    ''' <summary>
    ''' In admin mode, chooses the device's port and connects.
    ''' </summary>
    Private Sub Connect(board As Board, device As SerialDevice)
        ' Admin login makes the terminal toolbar visible, and the device's port must appear in the
        ' list before it can be chosen.
        board.Login("<ADMIN_PASSWORD>")
        Board.WaitFor(Function() board.Form.ToolStripComboBox1.Items.Contains(device.Port))
        board.Form.ToolStripComboBox1.SelectedItem = device.Port
        ' Waiting on IsOpen lets the open finish before a test sends or types anything.
        board.Form.ToolStripButton1.PerformClick()
        Board.WaitFor(Function() board.Form.SerialPort1.IsOpen)
    End Sub

    Private Sub SetField(form As FwUpdate.Form1, name As String, value As Object)
        ' If the name matches no non-public instance field, GetField returns Nothing and SetValue
        ' throws NullReferenceException.
        GetType(FwUpdate.Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, value)
    End Sub

End Class
