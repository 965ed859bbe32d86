' Test fixtures (not product parts): the registry places the loader tests use and remove again (the
' add-in folder with the built tools and the registry values are tests/ToolsAddin.Tests/TestPlaces.vb,
' the web server for BaseURLs is LocalServer.vb).
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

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

    Public ReadOnly Root As String = MakeAddinFolder(FREE_TOOL_DLL, LICENSED_TOOL_DLL)
    Public ReadOnly ToolsPath As String = Path.Combine(Root, "Tools")
    Private ReadOnly _Server As New LocalServer
    Private ReadOnly _Registry As New RegistryPlaces
    Private ReadOnly _OldVersion As String = Environment.GetEnvironmentVariable("SE_STANDIN_VERSION")
    Private ReadOnly _OldConfigHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "config"))
        Environment.SetEnvironmentVariable("SE_STANDIN_VERSION", SE_MAJOR & ".00.00.000")
        RemoveVersionKeys()
        _Registry.Remember("HKEY_CURRENT_USER\" & BASE, "DefaultCulture")
        _Registry.SetValue("HKEY_LOCAL_MACHINE\" & BASE, "BaseURLs", _Server.BaseURL)
    End Sub

    Private Sub RemoveVersionKeys()
        For Each Hive As RegistryKey In {Registry.LocalMachine, Registry.CurrentUser}
            Hive.DeleteSubKeyTree(BASE & "\Version " & SE_MAJOR, False)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveVersionKeys()
        _Registry.Dispose()
        Environment.SetEnvironmentVariable("SE_STANDIN_VERSION", _OldVersion)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _OldConfigHome)
        _Server.Dispose()
        RemoveFolder(Root)
    End Sub
End Class
