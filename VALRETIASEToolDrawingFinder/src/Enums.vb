' Defines the contracts the tool's dialogs and file records share. IDialog lets a form store and
' read back its position, size and floating state through a command handler, and redraw itself.
' IFileInfo describes one file as the list shows it: its names, whether it exists, its key, its
' dataset and status, and its open and check-out flags.
Imports System.ComponentModel
Interface IDialog
    ' ----------------------------------------------------------------------------------------
    ' Store or read dialog information from dialog
    ' Dialog dimensions
    ' First value Dialog is floating
    ' ---------------------------------------------------------------------------------------- 
    Sub SetDialogInfo(CHandler As CommandHandler, DInfo As DialogDisplayInformation)
    Function GetDialogInfo(CHandler As CommandHandler) As DialogDisplayInformation
    Sub UpdateFormDisplay()

    Class DialogDisplayInformation
        Friend Property Left As Integer
        Friend Property Top As Integer
        Friend Property Width As Integer
        Friend Property Height As Integer
        ''' <summary>
        ''' Both flags start as False, and the four size fields start at 0 until a caller sets them.
        ''' </summary>
        Friend Property DialogFloating As Boolean = False
        Friend Property DisableFormToTop As Boolean = False

    End Class
End Interface

Public Interface IFileInfo
    ReadOnly Property Name As String
    ReadOnly Property FullFileName As String
    ReadOnly Property FileName As String
    ReadOnly Property Extension As String
    Property OrigFileName As String
    ReadOnly Property FileExists As Boolean
    ReadOnly Property Key As String
    Property DatasetName As String
    Property Status As String
    Property IsOpened As Boolean
    Property IsCheckedOut As Boolean
    Property IsCheckedOutOther As Boolean
    Property CheckedOutByUser As String
End Interface
