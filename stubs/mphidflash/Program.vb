' Stand-in for the mphidflash.exe flasher of the USB HID bootloader, whose Windows tool isn't
' available here: it takes the arguments that FwUpdate passes (-w FILE -s -r), finds the board on
' the HidLibrary stand-in's bus, reads FILE as Intel HEX and prints what it writes.
Imports System.IO
Imports HidLibrary

Module Program

    Function Main(args As String()) As Integer
        Dim fileName As String = Nothing
        For i = 0 To args.Length - 2
            If args(i) = "-w" Then fileName = args(i + 1)
        Next
        If fileName Is Nothing Then
            Console.WriteLine("Usage: mphidflash -w FILE [-s] [-r]")
            Return 1
        End If
        If HidDevices.Enumerate(&H4D8, &H3C).FirstOrDefault() Is Nothing Then
            Console.WriteLine("USB HID device not found")
            Return 2
        End If
        If Not File.Exists(fileName) Then
            Console.WriteLine("Could not open file " + fileName)
            Return 3
        End If

        Console.WriteLine("Writing hex file '" + fileName + "':")
        Dim records, bytes, baseAddress As Integer
        Dim low As Integer = Integer.MaxValue, high As Integer = -1
        Dim lines = File.ReadAllLines(fileName)
        For n = 0 To lines.Length - 1
            Dim record = ParseRecord(lines(n).Trim())
            If record Is Nothing Then
                Console.WriteLine("Bad record at line " & (n + 1))
                Return 4
            End If
            Dim address As Integer = baseAddress + record(1) * 256 + record(2)
            Select Case record(3)
                Case 0
                    records += 1
                    bytes += record(0)
                    low = Math.Min(low, address)
                    high = Math.Max(high, address + record(0) - 1)
                Case 1
                    Exit For
                Case 2
                    baseAddress = (record(4) * 256 + record(5)) << 4
                Case 4
                    baseAddress = (record(4) * 256 + record(5)) << 16
            End Select
        Next
        Console.WriteLine(String.Format("{0} data records, {1} bytes written, 0x{2:X8}-0x{3:X8}", records, bytes, low, high))
        If args.Contains("-r") Then Console.WriteLine("Resetting device")
        Return 0
    End Function

    ''' <summary>
    ''' The bytes of one ":LLAAAATT...CC" record, or Nothing when it is malformed or its checksum
    ''' is wrong.
    ''' </summary>
    Private Function ParseRecord(line As String) As Byte()
        If Not line.StartsWith(":") OrElse line.Length < 11 OrElse line.Length Mod 2 = 0 Then Return Nothing
        Dim record(line.Length \ 2 - 1) As Byte
        Try
            For i = 0 To record.Length - 1
                record(i) = Convert.ToByte(line.Substring(1 + 2 * i, 2), 16)
            Next
        Catch ex As FormatException
            Return Nothing
        End Try
        If record(0) + 5 <> record.Length OrElse record.Sum(Function(b) CInt(b)) Mod 256 <> 0 Then Return Nothing
        Return record
    End Function

End Module
