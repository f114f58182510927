Imports System.IO
Imports System.IO.Ports
Imports System.Reflection
Imports System.Text
Imports System.Threading

''' <summary>
''' A serial device on a pty pair that socat makes: the port's end linked as /dev/ttyUSB&lt;n&gt;,
''' which SerialPort.GetPortNames lists, and the device's end on socat's standard input and output.
''' </summary>
Public Class SerialDevice
    Implements IDisposable

    Public ReadOnly Port As String
    Private ReadOnly socat As Process
    Private ReadOnly receivedText As New StringBuilder()

    Public Sub New(number As Integer)
        Port = "/dev/ttyUSB" & number
        socat = Process.Start(New ProcessStartInfo("socat", "pty,link=" + Port + ",raw,echo=0 stdio") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        Dim reader As New Thread(Sub()
                                     Dim buffer(255) As Byte
                                     Dim count As Integer = socat.StandardOutput.BaseStream.Read(buffer, 0, buffer.Length)
                                     While count > 0
                                         SyncLock receivedText
                                             receivedText.Append(Encoding.ASCII.GetString(buffer, 0, count))
                                         End SyncLock
                                         count = socat.StandardOutput.BaseStream.Read(buffer, 0, buffer.Length)
                                     End While
                                 End Sub) With {.IsBackground = True}
        reader.Start()
        Board.WaitFor(Function() File.Exists(Port))
    End Sub

    ''' <summary>
    ''' All that the device has received from the port so far.
    ''' </summary>
    Public ReadOnly Property Received As String
        Get
            SyncLock receivedText
                Return receivedText.ToString()
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Sends the text to the port and, once it waits there, raises DataReceived through Mono's
    ''' SerialPort itself, which never raises it on its own.
    ''' </summary>
    Public Sub Send(text As String, port As SerialPort)
        socat.StandardInput.Write(text)
        socat.StandardInput.Flush()
        Board.WaitFor(Function() port.BytesToRead = text.Length)
        Dim args = Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), BindingFlags.NonPublic Or BindingFlags.Instance,
                                            Nothing, New Object() {SerialData.Chars}, Nothing)
        GetType(SerialPort).GetMethod("OnDataReceived", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing,
                                      {GetType(SerialDataReceivedEventArgs)}, Nothing).Invoke(port, {args})
    End Sub

    ''' <summary>
    ''' Ends socat through the end of its input, so that it removes the port's link.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        socat.StandardInput.Close()
        socat.WaitForExit()
    End Sub
End Class
