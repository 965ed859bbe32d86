''' <summary>
''' Translates paths on mapped network drives into UNC form. IsNetworkPath reports whether a path is
''' UNC or lies on a network drive. GetUNCPath asks WNetGetConnection for the share behind the drive
''' letter, then Recombine appends the original path's folder names to that share root. Paths that
''' are already UNC, that are on local drives, or whose lookup fails come back unchanged.
''' </summary>
Friend Class NetworkHelper

    Declare Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" _
        (ByVal lpszLocalName As String, ByVal lpszRemoteName As String, ByRef cbRemoteName As Integer) As Integer

    Public Shared Function IsNetworkPath(ByVal pathIn As String) As Boolean
        If pathIn.StartsWith("\\") Then
            Return True

        Else
            Dim d As New System.IO.DriveInfo(pathIn)
            Return d.DriveType = System.IO.DriveType.Network

        End If
    End Function

    Public Shared Function GetUNCPath(ByVal pathIn As String) As String

        ' Root
        Dim di As New System.IO.DirectoryInfo(pathIn)
        Dim root As String = di.Root.FullName.TrimEnd("\"c)

        ' Check if network drive and replace with UNC path
        If Not root.StartsWith("\\") Then
            Dim d As New System.IO.DriveInfo(pathIn)
            If d.DriveType = System.IO.DriveType.Network Then
                ' A space-filled buffer of 160 characters receives the share name, size passes its
                ' capacity, and a zero return means success.
                Dim uncpath As String = Space(160)
                ' Takes the drive letter with its colon, e.g. "Z:" from "Z:\".
                Dim drive As String = d.Name.Substring(0, 2)
                Dim size As Integer = uncpath.Length
                If WNetGetConnection(drive, uncpath, size) = 0 Then
                    root = uncpath.Trim
                    root = root.Remove(root.Length - 1, 1) '## remove null char
                Else
                    Return pathIn
                End If

                Return NetworkHelper.Recombine(root, di)

            Else
                Return pathIn

            End If

        Else
            Return pathIn

        End If
    End Function

    Private Shared Function Recombine(root As String, di As System.IO.DirectoryInfo) As String
        ' Pushing from the deepest folder upward makes pops come out top-down: for Z:\a\b the pops
        ' are "a" then "b", giving the share root followed by \a\b.
        Dim stack As System.Collections.Stack = New System.Collections.Stack
        Do While di.Parent IsNot Nothing
            '## Store the current folder name
            stack.Push(di.Name)
            '## Next iteration, taking us closer to the root
            di = di.Parent
        Loop
        '## Now reconstruct the path
        '## The root folder contains the correct UNC share name
        Do While stack.Count > 0
            Try
                root = System.IO.Path.Combine(root, CType(stack.Pop(), String))
            Catch ex As Exception

            End Try
        Loop
        Return root
    End Function
End Class
