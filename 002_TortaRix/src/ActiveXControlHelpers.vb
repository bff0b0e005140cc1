''' <summary>
''' Focus helpers for the control hosted as ActiveX: the host sees only the control, so the
''' children's focus events are handed to it.
''' </summary>
Friend Module ActiveXControlHelpers

    ''' <summary>
    ''' Wires handler to the LostFocus of ctl and of every child it has or gets later.
    ''' </summary>
    Sub WireUpHandlers(ByVal ctl As Control, ByVal handler As EventHandler)
        If ctl Is Nothing Then Return
        AddHandler ctl.LostFocus, handler
        AddHandler ctl.ControlAdded, Sub(sender, e) WireUpHandlers(e.Control, handler)
        For Each child As Control In ctl.Controls
            WireUpHandlers(child, handler)
        Next
    End Sub

    ''' <summary>
    ''' The control lost focus: when a child of it took the focus, that child becomes its active
    ''' control, so the host's focus and the control's agree.
    ''' </summary>
    Sub HandleFocus(ByVal uc As UserControl)
        For Each child As Control In uc.Controls
            If child.ContainsFocus Then
                uc.ActiveControl = child
                Return
            End If
        Next
    End Sub

End Module
