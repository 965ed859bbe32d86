' Test fixtures (not product parts): small tool DLLs made for the tests and the registry places the
' tests use and remove again (the web server for BaseURLs is in LocalServer.vb).
Imports System.CodeDom.Compiler
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds tool DLLs as the loader finds them (exported classes VALRETIAToolInfo and VALRETIATool,
''' tool interface version 0). Index 0 is a free tool; any other index needs a licence.
''' </summary>
Friend Module TestTools

    Private Const TOOL_SOURCE As String =
"using System.Collections.ObjectModel;
using VALRETIATool.VALRETIAToolInterfaces;
namespace TestTool_{SHORT} {
  public class VALRETIAToolInfo : IPBUToolInfo {
    string lang = ""en-US"";
    public string GetLanguage() { return lang; }
    public void SetLanguage(string l) { lang = l; }
    public string GetToolShortName() { return ""{SHORT}""; }
    public string GetToolName() { return ""Test tool {SHORT}""; }
    public string GetToolDescription() { return ""Tool for the licence tests""; }
    public string GetToolKey() { return ""{KEY}""; }
    public int GetToolIndex() { return {INDEX}; }
    public int GetToolSEVersion() { return 0; }
  }
  public class VALRETIATool : IPBUTool {
    public bool InitializeTool(string l, ref object app) { return true; }
    public bool TerminateTool() { return true; }
    public int GetCommandCount() { return 1; }
    public string GetCommandText(short i) { return ""{SHORT} command""; }
    public string GetCommandDescription(short i) { return ""{SHORT} description""; }
    public string GetCommandGroup(short i) { return ""Test""; }
    public string GetCommandIconFile(short i) { return ""{SHORT}.png""; }
    public int GetCommandStyle(short i) { return 5; }
    public void StartCommand(short i, ref object doc) { }
    public int GetUpdatedUICommand(short i) { return 1; }
    public Collection<int> GetEnvironmentCommands(string env) { return new Collection<int>(); }
  }
}"

    Private Const REGSET_SOURCE As String =
"class RegSet { static void Main(string[] a) { Microsoft.Win32.Registry.SetValue(a[0], a[1], a[2]); } }"

    Friend Sub BuildTool(folder As String, shortName As String, index As Integer, key As String)
        Directory.CreateDirectory(folder)
        Dim Source As String = TOOL_SOURCE.Replace("{SHORT}", shortName).Replace("{KEY}", key).Replace("{INDEX}", index.ToString)
        Compile(Source, Path.Combine(folder, "TestTool" & shortName & ".dll"), False,
                GetType(VALRETIATool.VALRETIAToolInterfaces.IPBUTool).Assembly.Location)
    End Sub

    ''' <summary>The two tools of the test places: TstLic (LoaderPlace.LICENSED_INDEX, needs a licence) and the free TstFree.</summary>
    Friend Sub BuildTestTools(folder As String)
        BuildTool(folder, "TstLic", LoaderPlace.LICENSED_INDEX, LoaderPlace.LICENSED_KEY)
        BuildTool(folder, "TstFree", 0, "{7A1B2C3D-0000-4E5F-8A9B-0C1D2E3F4A50}")
    End Sub

    ''' <summary>A small program that writes one registry value: RegSet.exe key name value</summary>
    Friend Sub BuildRegSet(exeFile As String)
        Compile(REGSET_SOURCE, exeFile, True)
    End Sub

    Private Sub Compile(source As String, outFile As String, isExe As Boolean, ParamArray references() As String)
        Using Provider As New Microsoft.CSharp.CSharpCodeProvider()
            Dim Params As New CompilerParameters With {.GenerateExecutable = isExe, .OutputAssembly = outFile}
            Params.ReferencedAssemblies.Add("System.dll")
            Params.ReferencedAssemblies.AddRange(references)
            Dim Result As CompilerResults = Provider.CompileAssemblyFromSource(Params, source)
            If Result.Errors.HasErrors Then
                Throw New InvalidOperationException("test tool does not compile: " & String.Join(" ", Result.Errors.Cast(Of CompilerError).Select(Function(e) e.ErrorText)))
            End If
        End Using
    End Sub

End Module

''' <summary>
''' The in-process place of the loader tests: the Solid Edge stand-in answers major 251 (a version no
''' one else uses), the registry keys "Version 251" (HKLM and HKCU) are removed before and after,
''' BaseURLs and DefaultCulture are set back to what they were, and the tools lie in a temporary
''' folder: tool 7 (needs a licence) and a free tool.
''' </summary>
Friend Class LoaderPlace
    Implements IDisposable

    Public Const SE_MAJOR As Integer = 251
    Public Const LICENSED_INDEX As Integer = 7
    Public Const LICENSED_KEY As String = "{7A1B2C3D-0007-4E5F-8A9B-0C1D2E3F4A57}"
    Private Const BASE As String = "Software\TeldaVio\SE Tools"

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "lictest_" & Guid.NewGuid.ToString("N"))
    Public ReadOnly ToolsPath As String
    Private ReadOnly _Server As New LocalServer
    Private ReadOnly _OldVersion As String
    Private ReadOnly _OldBaseURLs As Object
    Private ReadOnly _OldCulture As Object

    Public Sub New()
        ToolsPath = Path.Combine(Root, "Tools")
        BuildTestTools(ToolsPath)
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

    Private Shared Sub RestoreValue(hive As RegistryKey, name As String, oldValue As Object)
        Using Key As RegistryKey = hive.CreateSubKey(BASE)
            If oldValue Is Nothing Then
                Key.DeleteValue(name, False)
            Else
                Key.SetValue(name, oldValue)
            End If
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveVersionKeys()
        RestoreValue(Registry.LocalMachine, "BaseURLs", _OldBaseURLs)
        RestoreValue(Registry.CurrentUser, "DefaultCulture", _OldCulture)
        Environment.SetEnvironmentVariable("SE_STANDIN_VERSION", _OldVersion)
        _Server.Dispose()
        Try
            Directory.Delete(Root, True)
        Catch ex As Exception
        End Try
    End Sub
End Class
