Option Strict On
Option Explicit On

''' <summary>
''' Helpers of the macro tool.
''' </summary>
Module ToolBase
    Public Const MY_SHORT_NAME As String = "MacRun"
    Public Const MY_NAME As String = "Macro Tool"
    Public Const MY_DESC As String = "Starts configured programs and links from the ribbon"
    Public Const MY_TOOL_INDEX As Integer = 23
    Public Const MY_SE_VERSION As Integer = 0
    Public Const MY_TOOL_UID As String = "{B3E1D7A2-5C4F-4F0B-9E86-71A2C4D3F5E8}"

    ''' <summary>
    ''' The language folder of the tool. The commands are configured per site in the global
    ''' preferences, so their texts may lie there too: GlobalPath\Languages or GlobalPath when one
    ''' of them holds a MacRun language file, else the add-in's Languages folder (ToolsBase's ToolBaseFunctions).
    ''' </summary>
    Friend Function GetLanguageSourceGlobal(ByVal Startpath As String, ByVal GlobalPath As String) As String
        If GlobalPath <> "" Then
            For Each folder As String In {System.IO.Path.Combine(GlobalPath, "Languages"), GlobalPath}
                If System.IO.Directory.Exists(folder) AndAlso
                   System.IO.Directory.GetFiles(folder, MY_SHORT_NAME & "_lan_*.txt").Length > 0 Then Return folder
            Next
        End If
        Return VALRETIA.ToolsBase.ToolBaseFunctions.GetLanguageSource(Startpath)
    End Function

    ''' <summary>True when the NLS loaded the language file of its culture (NLS sets LastError when the file is missing).</summary>
    Friend Function LanguageFileExists(ByVal Nls As VALRETIA.Framework.Text.NLS) As Boolean
        Return Nls.LastError = ""
    End Function
End Module
