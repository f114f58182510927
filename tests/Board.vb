Imports System.IO
Imports System.Threading

''' <summary>
''' Shows a Form1 as the program does, with the stand-in USB bus of its own (HID_DEVICES_DIR), and
''' pumps its messages while a test waits. The bus folder is left behind, since the device that
''' Form1 found keeps watching its file after the form closes.
''' </summary>
Public Class Board
    Implements IDisposable

    Public Shared ReadOnly TempPath As String = Path.Combine(Path.GetTempPath(), "fw_taldavia-m21t-36_v106")
    Public ReadOnly Bus As String = Path.Combine(Path.GetTempPath(), "hid-bus-" + Guid.NewGuid().ToString("N"))
    Public ReadOnly Form As FwUpdate.Form1

    Public Sub New()
        Directory.CreateDirectory(Bus)
        Environment.SetEnvironmentVariable("HID_DEVICES_DIR", Bus)
        Form = New FwUpdate.Form1()
        Form.Show()
        WaitFor(Function() Form.RichTextBox1.Text.Contains(FwUpdate.My.Settings.RNOTE))
    End Sub

    Public Sub Attach(Optional version As String = "0500")
        File.WriteAllLines(Path.Combine(Bus, "board"), {"VendorId=04D8", "ProductId=003C", "Version=" + version,
                                                        "Manufacturer=Microchip Technology Inc.", "Product=HID USB Bootloader"})
    End Sub

    Public Sub Detach()
        File.Delete(Path.Combine(Bus, "board"))
    End Sub

    Public ReadOnly Property Log As String
        Get
            Return Form.RichTextBox1.Text
        End Get
    End Property

    ''' <summary>
    ''' Pumps messages until the condition holds; fails after the timeout.
    ''' </summary>
    Public Shared Sub WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 20)
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        While Not condition()
            If DateTime.Now > deadline Then Throw New TimeoutException("condition not met in time")
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Pumps messages for a while, for checking that something does not happen.
    ''' </summary>
    Public Shared Sub Pump(milliseconds As Integer)
        Dim deadline = DateTime.Now.AddMilliseconds(milliseconds)
        While DateTime.Now < deadline
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Ctrl+clicks the status label, with Ctrl held through the X server as a user holds it, and
    ''' answers the login dialog. Returns the text of the message box that follows, if any.
    ''' </summary>
    Public Function Login(password As String, Optional cancel As Boolean = False) As String
        Dim message As String = Nothing
        Using answer = WhenShown(Function(f) TypeOf f Is FwUpdate.LoginForm1,
                                 Sub(f)
                                     Dim dialog = DirectCast(f, FwUpdate.LoginForm1)
                                     dialog.PasswordTextBox.Text = password
                                     If cancel Then dialog.Cancel.PerformClick() Else dialog.OK.PerformClick()
                                 End Sub),
              close = WhenShown(Function(f) f.GetType().Name = "MessageBoxForm",
                                Sub(box)
                                    ' Mono's message box draws its text itself, from this field.
                                    message = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                                    box.Close()
                                End Sub)
            Xdotool("windowfocus --sync " & Form.Handle.ToInt64())
            Xdotool("keydown ctrl")
            Try
                WaitFor(Function() (Control.ModifierKeys And Keys.Control) = Keys.Control)
                Form.ToolStripStatusLabel1.PerformClick()
            Finally
                Xdotool("keyup ctrl")
            End Try
        End Using
        Return message
    End Function

    ''' <summary>
    ''' Acts once on the first visible form that fits, while a modal dialog's loop runs.
    ''' </summary>
    Private Shared Function WhenShown(fits As Func(Of Form, Boolean), action As Action(Of Form)) As System.Windows.Forms.Timer
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim shown = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso fits(f))
                                   If shown Is Nothing Then Return
                                   timer.Stop()
                                   action(shown)
                               End Sub
        timer.Start()
        Return timer
    End Function

    Public Shared Sub Xdotool(arguments As String)
        Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False}).WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.Close()
    End Sub
End Class
