' Stand-in for the HidLibrary package (USB HID devices), which no registry here serves: only what
' FwUpdate and the mphidflash stand-in call. The USB bus is the folder that the environment variable
' HID_DEVICES_DIR names; each file in it is one attached device, with the lines VendorId=04D8,
' ProductId=003C, Version=0500 (ids and version in hex), Manufacturer=... and Product=....
Imports System.IO
Imports System.Text
Imports System.Threading

Namespace Global.HidLibrary

    Public Class HidDevices
        Public Shared Function Enumerate(vendorId As Integer, productId As Integer) As IEnumerable(Of HidDevice)
            Dim bus As String = Environment.GetEnvironmentVariable("HID_DEVICES_DIR")
            If String.IsNullOrEmpty(bus) OrElse Not Directory.Exists(bus) Then Return New HidDevice() {}

            Return Directory.GetFiles(bus).Select(Function(path) New HidDevice(path)).
                Where(Function(device) device.Attributes.VendorId = vendorId AndAlso device.Attributes.ProductId = productId).ToArray()
        End Function
    End Class

    Public Class HidDeviceAttributes
        Public Property VendorId As Integer
        Public Property ProductId As Integer
        Public Property Version As Integer
    End Class

    Public Class HidDevice
        Private ReadOnly devicePath As String
        Private monitoring As Boolean

        Public ReadOnly Property Attributes As New HidDeviceAttributes
        Public Event Inserted()
        Public Event Removed()

        Friend Sub New(path As String)
            devicePath = path
            Dim values = ReadValues()
            If values Is Nothing Then Return
            Attributes.VendorId = HexValue(values, "VendorId")
            Attributes.ProductId = HexValue(values, "ProductId")
            Attributes.Version = HexValue(values, "Version")
        End Sub

        ''' <summary>
        ''' The device's lines as name and value, or Nothing once the device is gone.
        ''' </summary>
        Private Function ReadValues() As Dictionary(Of String, String)
            Dim values As New Dictionary(Of String, String)
            Try
                For Each line In File.ReadAllLines(devicePath)
                    Dim pair = line.Split(New Char() {"="c}, 2)
                    If pair.Length = 2 Then values(pair(0).Trim()) = pair(1).Trim()
                Next
            Catch ex As IOException
                Return Nothing
            End Try
            Return values
        End Function

        Private Shared Function HexValue(values As Dictionary(Of String, String), name As String) As Integer
            Dim text As String = Nothing
            If values.TryGetValue(name, text) Then Return Convert.ToInt32(text, 16)
            Return 0
        End Function

        ''' <summary>
        ''' A string descriptor as UTF-16 bytes, as the device gives it; False once the device is gone.
        ''' </summary>
        Private Function ReadString(name As String, ByRef data As Byte()) As Boolean
            Dim values = ReadValues()
            If values Is Nothing OrElse Not values.ContainsKey(name) Then Return False
            data = Encoding.Unicode.GetBytes(values(name))
            Return True
        End Function

        Public Function ReadManufacturer(ByRef data As Byte()) As Boolean
            Return ReadString("Manufacturer", data)
        End Function

        Public Function ReadProduct(ByRef data As Byte()) As Boolean
            Return ReadString("Product", data)
        End Function

        ''' <summary>
        ''' While on, the device's file is looked for about every half second: Inserted when it
        ''' appears (the first look included), Removed when it goes.
        ''' </summary>
        Public Property MonitorDeviceEvents As Boolean
            Get
                Return monitoring
            End Get
            Set(value As Boolean)
                Dim start As Boolean = value AndAlso Not monitoring
                monitoring = value
                If start Then
                    Dim monitor As New Thread(AddressOf MonitorLoop) With {.IsBackground = True}
                    monitor.Start()
                End If
            End Set
        End Property

        Private Sub MonitorLoop()
            Dim attached As Boolean = False
            While monitoring
                If File.Exists(devicePath) <> attached Then
                    attached = Not attached
                    If attached Then RaiseEvent Inserted() Else RaiseEvent Removed()
                End If
                Thread.Sleep(500)
            End While
        End Sub
    End Class

End Namespace
