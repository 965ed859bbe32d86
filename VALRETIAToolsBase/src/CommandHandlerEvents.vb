Imports SolidEdgeFramework_VALRETIA

''' <summary>
''' The other half of the partial CommandHandler: wires the
''' events of the Solid Edge command and its mouse to the private handlers in CommandHandler.vb and
''' unwires them again.
''' </summary>
Partial Public Class CommandHandler

    ''' <summary>
    ''' Activate, Deactivate, Terminate and Idle are always observed; KeyPress only with DoKeyboard;
    ''' MouseClick, MouseDown and MouseDrag only with DoMouse (which also sets SEMouse). The dialog
    ''' flag needs no event of its own.
    ''' </summary>
    Public Sub AddAllHandlers(ByVal DoDialog As Boolean, ByVal DoMouse As Boolean, ByVal DoKeyboard As Boolean)
        If _SECommand Is Nothing Then Return
        AddHandler _SECommand.Activate, AddressOf CmdActivateHandler
        AddHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        AddHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        AddHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If DoKeyboard Then
            AddHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        End If
        If DoMouse Then
            _SEMouse = _SECommand.Mouse
            If _SEMouse IsNot Nothing Then
                AddHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
                AddHandler _SEMouse.MouseDown, AddressOf MouseDownHandler
                AddHandler _SEMouse.MouseDrag, AddressOf MouseDragHandler
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes what AddAllHandlers added (same flags).
    ''' </summary>
    Public Sub RemoveAllHandlers(ByVal DoDialog As Boolean, ByVal DoMouse As Boolean, ByVal DoKeyboard As Boolean)
        If _SECommand Is Nothing Then Return
        RemoveHandler _SECommand.Activate, AddressOf CmdActivateHandler
        RemoveHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        RemoveHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        RemoveHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If DoKeyboard Then
            RemoveHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        End If
        If DoMouse AndAlso _SEMouse IsNot Nothing Then
            RemoveHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
            RemoveHandler _SEMouse.MouseDown, AddressOf MouseDownHandler
            RemoveHandler _SEMouse.MouseDrag, AddressOf MouseDragHandler
            _SEMouse = Nothing
        End If
    End Sub

End Class
