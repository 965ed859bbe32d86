Option Strict On
Option Explicit On

''' <summary>
''' Helpers of the macro tool, written for this build from their callers in ToolClass.vb.
''' </summary>
Module ToolBase
    Public Const MY_SHORT_NAME As String = "MacRun"
    Public Const MY_NAME As String = "Macro Tool"
    Public Const MY_DESC As String = "Starts configured programs and links from the ribbon"
    Public Const MY_TOOL_INDEX As Integer = 23
    Public Const MY_SE_VERSION As Integer = 0
    Public Const MY_TOOL_UID As String = "{B3E1D7A2-5C4F-4F0B-9E86-71A2C4D3F5E8}"

    ''' <summary>
    ''' "...\App\Tools" gives "...\App\Languages"; any other folder gets "\Languages" appended.
    ''' </summary>
    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        Dim DirInfo As New System.IO.DirectoryInfo(Startpath)
        Dim path As String = DirInfo.FullName
        If DirInfo.Name.ToLower = "tools" AndAlso DirInfo.Parent IsNot Nothing Then path = DirInfo.Parent.FullName
        Return System.IO.Path.Combine(path, "Languages")
    End Function

    ''' <summary>
    ''' The language folder of the tool. The commands are configured per site in the global
    ''' preferences, so their texts may lie there too: GlobalPath\Languages or GlobalPath when one
    ''' of them holds a MacRun language file, else the add-in's Languages folder.
    ''' </summary>
    Friend Function GetLanguageSourceGlobal(ByVal Startpath As String, ByVal GlobalPath As String) As String
        If GlobalPath <> "" Then
            For Each folder As String In {System.IO.Path.Combine(GlobalPath, "Languages"), GlobalPath}
                If System.IO.Directory.Exists(folder) AndAlso
                   System.IO.Directory.GetFiles(folder, MY_SHORT_NAME & "_lan_*.txt").Length > 0 Then Return folder
            Next
        End If
        Return GetLanguageSource(Startpath)
    End Function

    ''' <summary>True when the language file of the NLS's culture exists (NLS sets LastError when it does not).</summary>
    Friend Function LanguageFileExists(ByVal Nls As VALRETIA.Framework.Text.NLS) As Boolean
        Dim FileName As String = System.IO.Path.Combine(Nls.LangFilePath, Nls.LangFileName)
        Return System.IO.File.Exists(FileName.Replace("\"c, System.IO.Path.DirectorySeparatorChar))
    End Function
End Module
