' Test fixture (not a product part): a tool with tool index 42, which needs a licence. With no
' licence on the machine the add-in must leave it off and give it no button.
Imports System.Collections.ObjectModel
Imports VALRETIATool.VALRETIAToolInterfaces1

Public Class VALRETIAToolInfo
    Implements IPBUToolInfo
    Private _Language As String = "en-US"
    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        Return _Language
    End Function
    Public Sub SetLanguage(Language As String) Implements IPBUToolInfo.SetLanguage
        _Language = Language
    End Sub
    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        Return "TstLic"
    End Function
    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        Return "Licensed test tool"
    End Function
    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        Return "A tool that needs a licence (test fixture)"
    End Function
    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        Return "{6E0C3B51-7A55-4C4B-9B7E-1D2C3F4A5B42}"
    End Function
    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        Return 42
    End Function
    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        Return 0
    End Function
End Class

Public Class VALRETIATool
    Implements IPBUTool
    Public Function InitializeTool(Language As String, ByRef SEApplication As Object) As Boolean Implements IPBUTool.InitializeTool
        Return True
    End Function
    Public Function InitializeToolEx(Language As String, ByRef SEApplication As Object, GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx
        Return True
    End Function
    Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool
        Return True
    End Function
    Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount
        Return 1
    End Function
    Public Function GetCommandText(i As Short) As String Implements IPBUTool.GetCommandText
        Return "Licensed"
    End Function
    Public Function GetCommandDescription(i As Short) As String Implements IPBUTool.GetCommandDescription
        Return "Licensed test command"
    End Function
    Public Function GetCommandStatusBar(i As Short) As String Implements IPBUTool.GetCommandStatusBar
        Return "Licensed test command"
    End Function
    Public Function GetCommandGroup(i As Short) As String Implements IPBUTool.GetCommandGroup
        Return "Test:2:1"
    End Function
    Public Function GetCommandIconFile(i As Short) As String Implements IPBUTool.GetCommandIconFile
        Return ""
    End Function
    Public Function GetCommandStyle(i As Short) As Integer Implements IPBUTool.GetCommandStyle
        Return 1
    End Function
    Public Function GetHelpContext(i As Short) As Integer Implements IPBUTool.GetHelpContext
        Return 0
    End Function
    Public Function GetHelpFile(i As Short) As String Implements IPBUTool.GetHelpFile
        Return ""
    End Function
    Public Sub SetHelpFile(HelpFile As String) Implements IPBUTool.SetHelpFile
    End Sub
    Public Sub StartCommand(CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand
    End Sub
    Public Function GetUpdatedUICommand(i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand
        Return 1
    End Function
    Public Function GetEnvironmentCommands(EnvCatid As String) As Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands
        ' draft, part and assembly
        Select Case EnvCatid.ToLower
            Case "{08244193-b78d-11d2-9216-00c04f79be98}", "{26618396-09d6-11d1-ba07-080036230602}", "{26618395-09d6-11d1-ba07-080036230602}"
                Return New Collection(Of Integer) From {0}
        End Select
        Return Nothing
    End Function
End Class
