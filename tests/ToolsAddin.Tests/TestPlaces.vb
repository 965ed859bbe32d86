Imports System.Windows.Forms
Imports Microsoft.Win32

''' <summary>
''' Places the tests set up and remove again: an add-in folder (a copy of out/ with a Tools folder of
''' the test's choice), the registry values the add-in reads (the web server on this machine for the
''' base URLs is tests/Licensing.Tests/LocalServer.vb), and message boxes read and closed.
''' </summary>
Friend Module TestPlaces

    Friend Const LICENSED_TOOL_DLL As String = "VALRETIASEToolMacroTool.dll"
    Friend Const FREE_TOOL_DLL As String = "VALRETIASEToolLngSw.dll"

    ''' <summary>The repository root (the folder holding Directory.Build.props).</summary>
    Friend Function RepoRoot() As String
        Dim d As New DirectoryInfo(Path.GetDirectoryName(GetType(TestPlaces).Assembly.Location))
        While d IsNot Nothing AndAlso Not File.Exists(Path.Combine(d.FullName, "Directory.Build.props"))
            d = d.Parent
        End While
        Return d.FullName
    End Function

    Friend Function OutDir() As String
        Return Path.Combine(RepoRoot(), "out")
    End Function

    ''' <summary>
    ''' A new folder laid out like out/ (programs, libraries, Languages, Images, Preferences) with a
    ''' Tools folder holding only the given tool DLLs.
    ''' </summary>
    Friend Function MakeAddinFolder(ParamArray toolDlls() As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "ToolsAddinTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        For Each f In Directory.GetFiles(OutDir())
            File.Copy(f, Path.Combine(dir, Path.GetFileName(f)))
        Next
        For Each sub1 In {"Languages", "Images", "Preferences"}
            Dim src As String = Path.Combine(OutDir(), sub1)
            Directory.CreateDirectory(Path.Combine(dir, sub1))
            If Directory.Exists(src) Then
                For Each f In Directory.GetFiles(src)
                    File.Copy(f, Path.Combine(dir, sub1, Path.GetFileName(f)))
                Next
            End If
        Next
        Directory.CreateDirectory(Path.Combine(dir, "Tools"))
        For Each t In toolDlls
            File.Copy(Path.Combine(OutDir(), "Tools", t), Path.Combine(dir, "Tools", t))
        Next
        Return dir
    End Function

    Friend Sub RemoveFolder(dir As String)
        Try
            If Directory.Exists(dir) AndAlso Environment.GetEnvironmentVariable("KEEP_TEST_FOLDERS") Is Nothing Then Directory.Delete(dir, True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs action and reads and closes every message box it opens; returns their texts.
    ''' </summary>
    Friend Function CaptureMessageBoxes(action As Action) As List(Of String)
        Using boxes As New MessageBoxWatcher
            action()
            Return boxes.Messages
        End Using
    End Function

End Module

''' <summary>
''' Registry values a test sets, with what was there before put back at the end.
''' </summary>
Friend Class RegistryPlaces
    Implements IDisposable

    Private ReadOnly _Saved As New List(Of Tuple(Of String, String, Object))
    Private ReadOnly _CreatedKeys As New List(Of Tuple(Of RegistryKey, String))

    Friend Sub SetValue(keyName As String, valueName As String, value As Object)
        Remember(keyName, valueName)
        Registry.SetValue(keyName, valueName, value)
        Flush(keyName)
    End Sub

    ''' <summary>Mono writes registry changes to disk a few seconds later; a host started at once must see them.</summary>
    Friend Shared Sub Flush(keyName As String)
        Dim root As RegistryKey = If(keyName.StartsWith("HKEY_LOCAL_MACHINE"), Registry.LocalMachine, Registry.CurrentUser)
        Using k = root.OpenSubKey(keyName.Substring(keyName.IndexOf("\"c) + 1), True)
            If k IsNot Nothing Then k.Flush()
        End Using
    End Sub

    ''' <summary>Points HKLM BaseURLs of both registry bases (SE majors up to 225 and above) at baseUrl (a LocalServer).</summary>
    Friend Sub PointBaseUrlsAt(baseUrl As String)
        For Each base In {"VALRETIA", "TeldaVio"}
            SetValue("HKEY_LOCAL_MACHINE\Software\" & base & "\SE Tools", "BaseURLs", baseUrl)
        Next
    End Sub

    ''' <summary>Puts the value back as it is now at the end (for values the code under test writes).</summary>
    Friend Sub Remember(keyName As String, valueName As String)
        _Saved.Add(Tuple.Create(keyName, valueName, Registry.GetValue(keyName, valueName, Nothing)))
    End Sub

    ''' <summary>
    ''' Deletes the value at the end, without reading it first: Mono keeps a key it has read in
    ''' memory, so a value another process (the host) writes later would not be seen here.
    ''' </summary>
    Friend Sub DeleteAtEnd(keyName As String, valueName As String)
        _Saved.Add(Tuple.Create(keyName, valueName, CObj(Nothing)))
    End Sub

    ''' <summary>Creates HKCU\subKey when missing and deletes it (with what is below) at the end.</summary>
    Friend Sub EnsureUserKey(subKey As String)
        Using k = Registry.CurrentUser.OpenSubKey(subKey)
            If k IsNot Nothing Then Return
        End Using
        Using k = Registry.CurrentUser.CreateSubKey(subKey)
            k.Flush()
        End Using
        _CreatedKeys.Add(Tuple.Create(Registry.CurrentUser, subKey))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For i As Integer = _Saved.Count - 1 To 0 Step -1
            Dim s = _Saved(i)
            If s.Item3 Is Nothing Then
                Dim root As RegistryKey = If(s.Item1.StartsWith("HKEY_LOCAL_MACHINE"), Registry.LocalMachine, Registry.CurrentUser)
                Using k = root.OpenSubKey(s.Item1.Substring(s.Item1.IndexOf("\"c) + 1), True)
                    If k IsNot Nothing Then k.DeleteValue(s.Item2, False)
                End Using
            Else
                Registry.SetValue(s.Item1, s.Item2, s.Item3)
            End If
            Flush(s.Item1)
        Next
        For Each c In _CreatedKeys
            Try
                c.Item1.DeleteSubKeyTree(c.Item2)
            Catch ex As Exception
            End Try
        Next
    End Sub
End Class
