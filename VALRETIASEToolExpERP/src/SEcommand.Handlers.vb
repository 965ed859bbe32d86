''' <summary>
''' The other half of SECommand (called from SEcommand.vb): connects
''' and disconnects the handlers of the Solid Edge command and its mouse.
''' </summary>
Partial Friend Class SECommand

    ''' <summary>
    ''' Each flag should match the one later passed to RemoveAllHandlers, because removal detaches
    ''' only the handlers its own flags name.
    ''' </summary>
    Private Sub AddAllHandlers(ByVal hasDialog As Boolean, ByVal doMouse As Boolean, ByVal doKeyboard As Boolean)
        AddHandler _SECommand.Activate, AddressOf CmdActivateHandler
        AddHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        AddHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        If hasDialog Then AddHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If doKeyboard Then AddHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        If doMouse Then
            ' The mouse is kept in _SEMouse so that RemoveAllHandlers can detach MouseClick from
            ' the same object it was attached to.
            _SEMouse = _SECommand.Mouse
            AddHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
        End If
    End Sub

    Private Sub RemoveAllHandlers(ByVal hasDialog As Boolean, ByVal doMouse As Boolean, ByVal doKeyboard As Boolean)
        ' With no command held there is nothing to detach, so the call returns at once.
        If _SECommand Is Nothing Then Return
        RemoveHandler _SECommand.Activate, AddressOf CmdActivateHandler
        RemoveHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        RemoveHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        If hasDialog Then RemoveHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If doKeyboard Then RemoveHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        If doMouse AndAlso _SEMouse IsNot Nothing Then
            RemoveHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
            ' Clearing _SEMouse makes a later removal skip the mouse block.
            _SEMouse = Nothing
        End If
    End Sub

End Class
