Imports SolidEdgeFramework_VALRETIA

''' <summary>
''' The other half of the partial CommandHandler: wires the
''' events of the Solid Edge command (and its mouse) to the handlers in CommandHandler.vb and
''' unwires them again.
''' </summary>
Partial Class CommandHandler

    ''' <summary>
    ''' Activate, Deactivate, Terminate and Idle are always observed; KeyPress only with
    ''' doKeyboard, the mouse click only with doMouse. doDialog needs no extra event.
    ''' </summary>
    Friend Sub AddAllHandlers(doDialog As Boolean, doMouse As Boolean, doKeyboard As Boolean)
        If _SECommand Is Nothing Then Return
        AddHandler _SECommand.Activate, AddressOf CmdActivateHandler
        AddHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        AddHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        AddHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If doKeyboard Then
            AddHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        End If
        If doMouse Then
            _SEMouse = _SECommand.Mouse
            If _SEMouse IsNot Nothing Then
                AddHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the same flags as AddAllHandlers and removes what it added.
    ''' </summary>
    Friend Sub RemoveAllHandlers(doDialog As Boolean, doMouse As Boolean, doKeyboard As Boolean)
        If _SECommand Is Nothing Then Return
        RemoveHandler _SECommand.Activate, AddressOf CmdActivateHandler
        RemoveHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        RemoveHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        RemoveHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If doKeyboard Then
            RemoveHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        End If
        If doMouse AndAlso _SEMouse IsNot Nothing Then
            RemoveHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
            _SEMouse = Nothing
        End If
    End Sub

End Class
