''' <summary>
''' Button description of a command (DraftBackground casts its command definitions to it).
''' </summary>
Public Class ToolInterfaceInfo

    ''' <summary>
    ''' Button text
    ''' </summary>
    Public Property CommandText As String

    ''' <summary>
    ''' Button tooltip
    ''' </summary>
    Public Property CommandToolTip As String

    ''' <summary>
    ''' Button status text
    ''' </summary>
    Public Property CommandStatusText As String

    ''' <summary>
    ''' Group of the button
    ''' </summary>
    Public Property CommandGroup As String

    ''' <summary>
    ''' Icon file name of the button
    ''' </summary>
    Public Property CommandIcon As String

    ''' <summary>
    ''' Button style, stored as given
    ''' </summary>
    Public Property CommandStyle As Integer

    Public Overrides Function ToString() As String
        Return CommandText
    End Function

End Class
