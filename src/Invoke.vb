''' <summary>
''' Runs code on a control's UI thread, so that worker threads can update the form.
''' </summary>
Public Module Invoke

    Public Sub InvokeControl(Of T As Control)(ByVal control As T, ByVal action As Action(Of T))
        If control.InvokeRequired Then
            control.Invoke(action, control)
        Else
            action(control)
        End If
    End Sub

End Module
