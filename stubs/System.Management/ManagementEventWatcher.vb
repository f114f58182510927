' Stand-in for WMI's System.Management, which under Mono throws NotImplementedException (from its
' finalizer too, which ends the process): only what FwUpdate calls. Win32_DeviceChangeEvent is
' watched through the machine's device nodes in /dev.
Imports System.IO
Imports System.Threading

Namespace Global.System.Management

    Public Class WqlEventQuery
        Friend ReadOnly QueryString As String

        Public Sub New(query As String)
            QueryString = query
        End Sub
    End Class

    Public Class EventArrivedEventArgs
        Inherits EventArgs
    End Class

    Public Class ManagementEventWatcher
        Public Property Query As WqlEventQuery
        Public Event EventArrived(sender As Object, e As EventArrivedEventArgs)
        Private watching As Boolean

        Public Sub Start()
            If Query.QueryString.IndexOf("Win32_DeviceChangeEvent", StringComparison.OrdinalIgnoreCase) < 0 Then Return
            watching = True
            Dim watcher As New Thread(AddressOf WatchDevices) With {.IsBackground = True}
            watcher.Start()
        End Sub

        ''' <summary>
        ''' Ends the watch at its next look.
        ''' </summary>
        Public Sub [Stop]()
            watching = False
        End Sub

        ''' <summary>
        ''' Raises EventArrived on this worker thread whenever a device node appears or goes, until Stop.
        ''' </summary>
        Private Sub WatchDevices()
            Dim nodes As New HashSet(Of String)(Directory.GetFileSystemEntries("/dev"))
            Do
                Thread.Sleep(500)
                If Not watching Then Return
                Dim current As New HashSet(Of String)(Directory.GetFileSystemEntries("/dev"))
                If Not current.SetEquals(nodes) Then
                    nodes = current
                    Try
                        RaiseEvent EventArrived(Me, New EventArrivedEventArgs())
                    Catch ex As Exception
                        ' A failing handler doesn't end the watch (nor, from this thread, the process).
                    End Try
                End If
            Loop
        End Sub
    End Class

End Namespace
