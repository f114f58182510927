Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests the USB side of the form against the HID bus folder. Each test makes a Board, attaches or
''' detaches the device file, and waits for text that the form writes to its log. Together they
''' cover the start-up text and extracted files, the version check that enables flashing, the detach
''' report, flashing, admin login, and removal of the temp folder on close. The assembly attribute
''' makes the tests run one at a time, since Board sets a process-wide environment variable and
''' every test uses the same TempPath.
''' </summary>
Public Class UsbJobsTests

    <Fact>
    Public Sub StartShowsTheReleaseNoteAndLaysOutTheFlasher()
        Using board As New Board()
            Assert.Equal("Firmware update for TALDAVIA-M21T-3G - version: v106", board.Form.Text)
            ' The bus is empty at start, so the status must begin as detached.
            Assert.Equal("USB Detached", board.Form.ToolStripStatusLabel1.Text)
            ' The release note is selected in the log to check that it was written in gray.
            board.Form.RichTextBox1.Select(board.Log.IndexOf(FwUpdate.My.Settings.RNOTE), FwUpdate.My.Settings.RNOTE.Length)
            Assert.Equal(Drawing.Color.Gray.ToArgb(), board.Form.RichTextBox1.SelectionColor.ToArgb())
            ' On a case-sensitive file system, the .HEX and .hex names are two separate files, and
            ' both must exist.
            For Each name In {"mphidflash.exe", "TALDAVIA-M21T-3G_v106.HEX", "TALDAVIA-M21T-3G_v106.hex", "SE_TALDAVIA110T.hex"}
                Assert.True(File.Exists(Path.Combine(Board.TempPath, name)), name)
            Next
            ' The inf archive must be unpacked into a folder and the zip itself deleted.
            Assert.True(Directory.Exists(Path.Combine(Board.TempPath, "inf")))
            Assert.False(File.Exists(Path.Combine(Board.TempPath, "inf.zip")))
        End Using
    End Sub

    <Fact>
    Public Sub AttachedBoardIsShownAndEnablesFlash()
        Using board As New Board()
            board.Attach()
            ' The tests treat the "Version:" line as the sign that the device report is complete.
            Board.WaitFor(Function() board.Log.Contains("Version:"))
            Assert.Equal("USB Attached", board.Form.ToolStripStatusLabel1.Text)
            ' Compared with the string that Attach writes, the spaces and the final dot are
            ' missing in the log.
            Assert.Contains("Manufacturer:.....MicrochipTechnologyInc", board.Log)
            Assert.Contains("ProductID:........HIDUSBBootloader", board.Log)
            ' Attach gives the version as hex 0500, which parses to 1280, so the log's "500" means
            ' the form prints it in hex.
            Assert.Contains("Version:..........500", board.Log)
            Assert.True(board.Form.Button1.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub BoardOfAnotherVersionIsNotCompatible()
        Using board As New Board()
            ' Version 0400 makes the board incompatible, so no details are printed and Flash stays
            ' disabled.
            board.Attach(version:="0400")
            Board.WaitFor(Function() board.Log.Contains("Device not compatible!"))
            Assert.DoesNotContain("ProductID:", board.Log)
            Assert.False(board.Form.Button1.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub DetachedBoardIsReported()
        Using board As New Board()
            Dim statusThreads As New List(Of Integer)
            ' Records the thread of each status change, because HidDevice raises Inserted and
            ' Removed on its monitor thread.
            AddHandler board.Form.ToolStripStatusLabel1.TextChanged, Sub() statusThreads.Add(Threading.Thread.CurrentThread.ManagedThreadId)
            board.Attach()
            Board.WaitFor(Function() board.Log.Contains("Version:"))
            board.Detach()
            Board.WaitFor(Function() board.Log.Contains("--DEVICE DETACHED--"))
            Assert.Equal("USB Detached", board.Form.ToolStripStatusLabel1.Text)
            ' Both changes of the status are made on the form's own thread.
            Dim formThread = Threading.Thread.CurrentThread.ManagedThreadId
            ' There must be exactly two changes, attached and then detached, and both must run on
            ' the test's thread, which owns the form.
            Assert.Equal({formThread, formThread}, statusThreads.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub FlashWritesTheFirmwareToTheAttachedBoard()
        Using board As New Board()
            board.Attach()
            Board.WaitFor(Function() board.Log.Contains("Version:"))
            board.Form.Button1.PerformClick()
            Board.WaitFor(Function() board.Log.Contains("FIRMWARE UPDATE COMPLETED SUCCESSFULLY!!"))
            ' The log must name the upper-case .HEX file as the one written.
            Assert.Contains("'TALDAVIA-M21T-3G_v106.HEX'", board.Log)
        End Using
    End Sub

    <Fact>
    Public Sub FlashFailsOnceTheBoardIsGone()
        Using board As New Board()
            board.Attach()
            Board.WaitFor(Function() board.Log.Contains("Version:"))
            ' The board is gone before Flash is pressed, so the flasher finds no device and the
            ' form must log an error instead of success.
            board.Detach()
            Board.WaitFor(Function() board.Log.Contains("--DEVICE DETACHED--"))
            board.Form.Button1.PerformClick()
            Board.WaitFor(Function() board.Log.Contains("ERROR!!"))
            Assert.DoesNotContain("COMPLETED SUCCESSFULLY", board.Log)
        End Using
    End Sub

    <Fact>
    Public Sub AdminLoginShowsTheTerminalAndTheSerialEmulatorButton()
        Using board As New Board()
            ' The right password brings no message box, so Login returns Nothing.
            Assert.Null(board.Login("<ADMIN_PASSWORD>"))
            Assert.True(board.Form.ToolStrip1.Visible)
            Assert.True(board.Form.Button2.Visible)
            Assert.True(board.Form.Label2.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefusedAndCancelSaysNothing()
        Using board As New Board()
            Assert.Equal("Wrong Password", board.Login("guess"))
            ' Cancelling, even with the right password, shows no message and leaves the admin
            ' controls hidden.
            Assert.Null(board.Login("<ADMIN_PASSWORD>", cancel:=True))
            Assert.False(board.Form.ToolStrip1.Visible)
            Assert.False(board.Form.Button2.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub SerialEmulatorFlashesAnyVersionInAdminMode()
        Using board As New Board()
            board.Login("<ADMIN_PASSWORD>")
            ' After admin login, the 0400 board that normal mode refuses is still reported and can
            ' be flashed.
            board.Attach(version:="0400")
            Board.WaitFor(Function() board.Log.Contains("Version:"))
            Assert.True(board.Form.Button1.Enabled)
            ' Button2 must flash the serial emulator file rather than the firmware.
            board.Form.Button2.PerformClick()
            Board.WaitFor(Function() board.Log.Contains("FIRMWARE UPDATE COMPLETED SUCCESSFULLY!!"))
            Assert.Contains("'SE_TALDAVIA110T.hex'", board.Log)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingRemovesTheTempFolder()
        Using board As New Board()
            ' Close disposes the shown form, so Board's Dispose skips closing it again.
            board.Form.Close()
            Assert.False(Directory.Exists(Board.TempPath))
        End Using
    End Sub

End Class
