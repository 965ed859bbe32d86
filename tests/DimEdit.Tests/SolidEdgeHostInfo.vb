Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' Solid Edge is a native program: a tool DLL loaded by its add-in has no managed entry assembly, so
''' VB's My.Application.Info describes the tool's own assembly and the tool finds its Languages folder
''' next to it (ToolBase.GetLanguageSource). Under the test runner the entry assembly is the runner;
''' this sets the tool's My.Application.Info to the tool assembly as inside Solid Edge (per thread, as
''' My.Application is).
''' </summary>
Friend Module SolidEdgeHostInfo
    Friend Sub UseToolAssemblyAsApplication(toolType As Type)
        Dim ToolAsm As Assembly = toolType.Assembly
        Dim MyProject As Type = ToolAsm.GetTypes().First(Function(t) t.Name = "MyProject" AndAlso t.Namespace.EndsWith(".My"))
        Dim App As Object = MyProject.GetProperty("Application", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Nothing, Nothing)
        Dim Field As FieldInfo = GetType(ApplicationBase).GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).First(Function(f) f.FieldType Is GetType(AssemblyInfo))
        Field.SetValue(App, New AssemblyInfo(ToolAsm))
    End Sub
End Module
