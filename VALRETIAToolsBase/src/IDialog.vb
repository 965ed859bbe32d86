''' <summary>
''' Lets a dialog save and restore its position, size, floating state and on-top setting for a given
''' command handler, and refresh its display on request.
''' </summary>
Public Interface IDialog
    Sub SetDialogInfo(ByVal CHandler As CommandHandler, ByVal DInfo As DialogDisplayInformation)
    Function GetDialogInfo(ByVal CHandler As CommandHandler) As DialogDisplayInformation
    Sub UpdateFormDisplay()
    Class DialogDisplayInformation
        Property Left As Integer
        Property Top As Integer
        Property Width As Integer
        Property Height As Integer
        Property DialogFloating As Boolean = False
        Property DisableFormToTop As Boolean = False
    End Class
End Interface
