' Holds the tool's fixed identity and settings constants, plus two helpers: one finds the
' Languages folder and one releases COM objects.
Option Compare Text

Module ToolBase
#Region " Tool constants "
    Public Const MY_SE_VERSION As Integer = 226
    Public Const MY_SE_VERSION_STR As String = "226"
    Public Const MY_TOOL_INDEX As Integer = 1
    Public Const MY_SHORT_NAME As String = "DimEd"
    Public Const MY_NAME As String = "Dimension Editor"

    Public Const MY_DESC As String = "Easy change of special dimension display"

    Public Const MY_TOOL_UID = "{E4BCB700-2476-40d2-8B57-9B8AB3C25F4E}"

    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"

    'Toolproperties an/aus!
    Public Const MY_TOOL_NEEDS_GLOBAL_PREFS As Boolean = False
    Public Const MY_TOOL_HAS_COMMANDS As Boolean = True

#End Region

#Region " Language "
    ''' <summary>
    ''' If the start folder is named "tools" in any case, the Languages folder sits beside it. For
    ''' example, "Plugin\Tools" gives "Plugin\Languages", while "Plugin" gives "Plugin\Languages".
    ''' </summary>
    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        Dim LangPath As String = ""

        Dim DirInfo = New System.IO.DirectoryInfo(Startpath)
        Dim path As String
        If DirInfo.Name.ToLower = "tools" Then
            path = DirInfo.Parent.FullName
        Else
            path = DirInfo.FullName
        End If
        path = path & "\Languages"
        LangPath = path

        DirInfo = Nothing
        Return LangPath
    End Function
#End Region

#Region " Helper "
    ''' <summary>
    ''' Non-COM objects and Nothing are ignored.
    ''' </summary>
    Friend Sub ReleaseCOM(ByVal this As Object)
        If this IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(this) Then
            Runtime.InteropServices.Marshal.ReleaseComObject(this)
            ' This clears only the local ByVal copy; the caller's variable still refers to the
            ' object.
            this = Nothing
        End If
    End Sub

#End Region

End Module
