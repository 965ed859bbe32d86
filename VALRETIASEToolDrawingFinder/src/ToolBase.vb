''' <summary>
''' Constants and small helpers shared by the whole tool.
''' </summary>
Friend Module ToolBase

    Public Const MY_SE_VERSION As Integer = 226
    Public Const MY_TOOL_INDEX As Integer = 9       ' licensed tool index (not used by another tool)
    Public Const MY_SHORT_NAME As String = "DftMgr"
    Public Const MY_NAME As String = "Drawing Finder"
    Public Const MY_DESC As String = "Lists and opens the drawings of a model or an assembly"
    Public Const MY_TOOL_UID As String = "{6F1C2B7A-3D54-4E8B-9A21-5C0D9E4F7B13}"

    ''' <summary>
    ''' Post command actions of the running command: the drafts the dialog queued are opened by
    ''' VALRETIATool.AfterCommandRun.
    ''' </summary>
    Friend Property ToolPostActionInfo As PostActionInfo

    ''' <summary>
    ''' Releases a COM object; managed objects (the Solid Edge stand-in) are left alone.
    ''' </summary>
    Friend Sub ReleaseCOM(ByVal this As Object)
        Global.VALRETIA.ToolsBase.ToolBaseFunctions.ReleaseCOM(this)
    End Sub

    ''' <summary>
    ''' A start folder named "tools" (any case) is replaced by its parent; "\Languages" is appended.
    ''' </summary>
    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        Return Global.VALRETIA.ToolsBase.ToolBaseFunctions.GetLanguageSource(Startpath)
    End Function

End Module

''' <summary>
''' The post actions of this tool: ToolsBase's PostActionInfo plus the list of drafts to open after the
''' command.
''' </summary>
Friend Class PostActionInfo
    Inherits VALRETIA.ToolsBase.PostActionInfo

    Public ReadOnly Property DraftsToOpen As New List(Of String)

    Public Overrides Sub ClearActions()
        MyBase.ClearActions()
        DraftsToOpen.Clear()
    End Sub

End Class
