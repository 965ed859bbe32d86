Imports System.IO

Class NetworkHelper
    ''' <summary>
    ''' WNetGetConnection takes a local drive name such as "Z:" and writes the remote name into the
    ''' preallocated string buffer; cbRemoteName carries the buffer size in, and a return value of 0
    ''' means success.
    ''' </summary>
    Declare Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" (ByVal lpszLocalName As String, ByVal lpszRemoteName As String, ByRef cbRemoteName As Integer) As Integer

    Public Shared Function IsNetworkPath(pathIn As String) As Boolean
        ' A path that starts with two backslashes is already UNC, so it counts as a network path
        ' without asking DriveInfo.
        If pathIn.StartsWith("\\") Then Return True
        Dim d As New System.IO.DriveInfo(pathIn)
        Return d.DriveType = IO.DriveType.Network
    End Function

    ''' <summary>
    ''' The input comes back unchanged when it is already UNC, is not on a network drive, or the
    ''' lookup fails; otherwise the drive root is replaced by the remote name.
    ''' </summary>
    Public Shared Function GetUNCPath(pathIn As String) As String
        Dim d As New DirectoryInfo(pathIn)
        Dim Root As String = d.Root.FullName.TrimEnd("\")
        If Root.StartsWith("\\") Then Return pathIn
        Dim mappedDrive As New DriveInfo(pathIn)
        If Not mappedDrive.DriveType = DriveType.Network Then Return pathIn

        ' The API fills this 160-space buffer in place, and its length is passed as the capacity.
        Dim buf As String = Space(160)
        Dim Dn = mappedDrive.Name.Substring(0, 2)
        Dim DriveNameLen As Integer = buf.Length
        If WNetGetConnection(Dn, buf, DriveNameLen) = 0 Then
            Root = buf.Trim
            Root = Root.Remove(Root.Length - 1, 1)
        Else
            Return pathIn
        End If
        Return Recombine(Root, d)
    End Function

    Private Shared Function Recombine(ByVal root As String, ByVal d As DirectoryInfo) As String
        ' Names are pushed from the leaf upward and popped from the top folder down, so with root
        ' "\\srv\share" the path Z:\a\b becomes \\srv\share\a\b; a fragment that Path.Combine
        ' rejects is skipped.
        Dim fragments As New Stack
        While d.Parent IsNot Nothing
            fragments.Push(d.Name)
            d = d.Parent
        End While
        While fragments.Count > 0
            Try
                root = Path.Combine(root, fragments.Pop())
            Catch ex As Exception
            End Try
        End While
        Return root
    End Function
End Class
