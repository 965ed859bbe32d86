' Shared helpers for the Solid Edge application object and the tool folders. They read and write
' the status bar, ignoring any exception, and derive the base and language directories from a
' start path. They also build a registry key path, read an object's late-bound Type property and
' release COM wrappers.
Imports System.Runtime.InteropServices
Imports SolidEdgeFramework_VALRETIA
Imports System.IO


Public Class ToolBaseFunctions

    Public Shared Sub SetStatusBar(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal text As String)
        ' Any exception from the COM property set is swallowed, so a missing or failing
        ' application leaves the status bar unchanged and the caller carries on.
        Try
            SEAppl.StatusBar = text
        Catch ex As Exception
        End Try

    End Sub

    Public Shared Function GetStatusBar(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As String
        ' The empty string is the result whenever reading the status bar fails.
        GetStatusBar = ""
        Try
            GetStatusBar = SEAppl.StatusBar
        Catch ex As Exception
        End Try

    End Function


    Public Shared Function GetLanguageSource(ByVal Startpath As String) As String
        GetLanguageSource = ""
        Dim d As New System.IO.DirectoryInfo(Startpath)
        Dim s As String
        ' The folder name is compared case-insensitively, so a start folder named "tools" means
        ' its parent is the root. Example: C:\X\Tools and C:\X both give C:\X\Languages.
        If d.Name.ToLower = "tools" Then
            s = d.Parent.FullName
        Else
            s = d.FullName
        End If
        s += "\Languages"

        GetLanguageSource = s
        d = Nothing

    End Function


    Public Shared Function GetBaseDirectory(ByVal Startpath As String) As String
        GetBaseDirectory = ""
        Dim d As New System.IO.DirectoryInfo(Startpath)
        If d.Name.ToLower = "tools" Then
            GetBaseDirectory = d.Parent.FullName
        Else
            GetBaseDirectory = d.FullName
        End If
    End Function

    Public Shared Function RegistryPath(ByVal ToolSEVerson As Integer, ByVal ToolShortName As String) As String
        ' Example: 7 and "Abc" give VALRETIA\SE Tools\Version 7\Tools\Abc.
        RegistryPath = "VALRETIA\SE Tools\Version " & ToolSEVerson.ToString & "\Tools\" & ToolShortName
    End Function
    ''-----------------------------------
    Public Shared Function GetSEObjectCOMType(ByVal SEObject As Object) As Integer

        Try
            ' Reflection reads a property named "Type" late-bound. Any failure, such as a null
            ' object or no such property, gives 0.
            GetSEObjectCOMType = SEObject.GetType().InvokeMember("Type", System.Reflection.BindingFlags.GetProperty, Nothing, SEObject, Nothing)

        Catch ex As Exception
            GetSEObjectCOMType = 0
        End Try
    End Function

    Public Shared Sub ReleaseCOM(ByVal this As Object)
        ' Only real COM objects are released; ReleaseComObject drops the wrapper's reference count
        ' by one.
        If this IsNot Nothing AndAlso Marshal.IsComObject(this) Then
            Marshal.ReleaseComObject(this)

        End If
    End Sub
End Class
