' Test fixtures (not product parts): the built tools put into a test's Tools folder and the registry
' places the tests use and remove again (the web server for BaseURLs is in LocalServer.vb).
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The built tools of out/Tools as the loader finds them: the free Language Switch and the Macro
''' Tool, which needs a licence (index 23).
''' </summary>
Friend Module TestTools

    Friend Const FREE_TOOL_DLL As String = "VALRETIASEToolLngSw.dll"
    Friend Const LICENSED_TOOL_DLL As String = "VALRETIASEToolMacroTool.dll"

    ''' <summary>The two tools into baseFolder\Tools and the language files of out/ into baseFolder\Languages.</summary>
    Friend Sub CopyBuiltTools(baseFolder As String)
        Dim OutDir As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(TestTools).Assembly.Location), "..", "..", "..", "..", "out"))
        Directory.CreateDirectory(Path.Combine(baseFolder, "Tools"))
        For Each ToolDll As String In {FREE_TOOL_DLL, LICENSED_TOOL_DLL}
            File.Copy(Path.Combine(OutDir, "Tools", ToolDll), Path.Combine(baseFolder, "Tools", ToolDll))
        Next
        Directory.CreateDirectory(Path.Combine(baseFolder, "Languages"))
        For Each LanFile As String In Directory.GetFiles(Path.Combine(OutDir, "Languages"))
            File.Copy(LanFile, Path.Combine(baseFolder, "Languages", Path.GetFileName(LanFile)))
        Next
    End Sub

End Module

''' <summary>
''' The in-process place of the loader tests: the Solid Edge stand-in answers major 251 (a version no
''' one else uses), the registry keys "Version 251" (HKLM and HKCU) are removed before and after,
''' BaseURLs and DefaultCulture are set back to what they were, and the built tools lie in a
''' temporary folder: the Macro Tool (index 23, needs a licence) and the free Language Switch, which
''' keeps its private options there too (XDG_CONFIG_HOME).
''' </summary>
Public Class LoaderPlace
    Implements IDisposable

    Public Const SE_MAJOR As Integer = 251
    Public Const LICENSED_INDEX As Integer = 23
    Friend Const BASE As String = "Software\TeldaVio\SE Tools"

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "lictest_" & Guid.NewGuid.ToString("N"))
    Public ReadOnly ToolsPath As String
    Private ReadOnly _Server As New LocalServer
    Private ReadOnly _OldVersion As String
    Private ReadOnly _OldBaseURLs As Object
    Private ReadOnly _OldCulture As Object
    Private ReadOnly _OldConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New()
        ToolsPath = Path.Combine(Root, "Tools")
        CopyBuiltTools(Root)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "config"))
        _OldVersion = Environment.GetEnvironmentVariable("SE_STANDIN_VERSION")
        Environment.SetEnvironmentVariable("SE_STANDIN_VERSION", SE_MAJOR & ".00.00.000")
        RemoveVersionKeys()
        _OldBaseURLs = Registry.GetValue("HKEY_LOCAL_MACHINE\" & BASE, "BaseURLs", Nothing)
        _OldCulture = Registry.GetValue("HKEY_CURRENT_USER\" & BASE, "DefaultCulture", Nothing)
        Registry.SetValue("HKEY_LOCAL_MACHINE\" & BASE, "BaseURLs", _Server.BaseURL)
    End Sub

    Private Sub RemoveVersionKeys()
        For Each Hive As RegistryKey In {Registry.LocalMachine, Registry.CurrentUser}
            Hive.DeleteSubKeyTree(BASE & "\Version " & SE_MAJOR, False)
        Next
    End Sub

    ''' <summary>
    ''' Writes the value (Nothing deletes it) and flushes it: Mono writes registry changes to disk a
    ''' few seconds later, and a program started at once must see them.
    ''' </summary>
    Friend Shared Sub WriteValue(hive As RegistryKey, name As String, value As Object)
        Using Key As RegistryKey = hive.CreateSubKey(BASE)
            If value Is Nothing Then
                Key.DeleteValue(name, False)
            Else
                Key.SetValue(name, value)
            End If
            Key.Flush()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveVersionKeys()
        WriteValue(Registry.LocalMachine, "BaseURLs", _OldBaseURLs)
        WriteValue(Registry.CurrentUser, "DefaultCulture", _OldCulture)
        Environment.SetEnvironmentVariable("SE_STANDIN_VERSION", _OldVersion)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _OldConfigHome)
        _Server.Dispose()
        Try
            Directory.Delete(Root, True)
        Catch ex As Exception
        End Try
    End Sub
End Class
