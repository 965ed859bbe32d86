''' <summary>
''' Tells whether a path lies on a network share and rewrites paths on mapped drives into UNC form.
''' IsNetworkPath treats a leading double backslash as network and otherwise asks DriveInfo for the
''' drive type. GetUNCPath asks the Windows networking API for the remote name behind the drive
''' letter, then rebuilds the full path below it. Paths that are already UNC or on non-network
''' drives come back unchanged.
''' </summary>
Class NetworkHelper
    Public Declare Ansi Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" (
        ByVal lpszLocalName As String,
        ByVal lpszRemoteName As String,
        ByRef cbRemoteName As Integer) As Integer

    Public Shared Function IsNetworkPath(ByVal pathIn As String) As Boolean
        Dim isNetwork As Boolean
        If pathIn.StartsWith("\\") Then
            'When we have the UNC Path
            isNetwork = True
        Else
            'Check if it is mapped
            Dim d As New IO.DriveInfo(pathIn)
            isNetwork = (d.DriveType = IO.DriveType.Network)
        End If
        Return isNetwork
    End Function


    Public Shared Function GetUNCPath(ByVal pathIn As String) As String
        Dim physDir = New IO.DirectoryInfo(pathIn)
        Dim root = physDir.Root.FullName.TrimEnd("\"c)
        'Only map drives that not already UNC
        If Not root.StartsWith("\\") Then
            'Check if it is mapped
            Dim d As New IO.DriveInfo(pathIn)
            If d.DriveType = IO.DriveType.Network Then
                'retrieve the UNC for the mapped drive
                Dim UNCLen As Integer = 160
                Dim UNCBuffer As String = Space(UNCLen)
                Dim driveLetter = d.Name.Substring(0, 2)
                Dim result As Integer = WNetGetConnection(driveLetter, UNCBuffer, UNCLen)
                ' A result of 0 means success; the trimmed buffer then has its last character, the
                ' terminating NUL, removed. Any other result keeps the drive's own root, so the
                ' path comes back in its mapped form.
                If result = 0 Then
                    root = UNCBuffer.Trim
                    'Cut last char (NUL)
                    root = root.Remove(root.Length - 1, 1)
                Else
                    root = physDir.Root.FullName
                End If
                'Recombine the UNC to the original mapped path
                Return Recombine(root, physDir)
            Else
                Return pathIn
            End If
        Else
            Return pathIn
        End If
    End Function

    ''' <summary>
    ''' Pushes each folder name while walking up to the root, then pops them so they are appended
    ''' top-down. Example: root \\srv\share with M:\a\b gives \\srv\share\a\b.
    ''' </summary>
    Private Shared Function Recombine(ByVal root As String, ByVal d As IO.DirectoryInfo) As String
        Dim s As New Stack()
        While d.Parent IsNot Nothing
            s.Push(d.Name)
            d = d.Parent
        End While
        While s.Count > 0
            Try
                root = IO.Path.Combine(root, CStr(s.Pop()))
            Catch e As Exception

            End Try
        End While
        Return root
    End Function

End Class
