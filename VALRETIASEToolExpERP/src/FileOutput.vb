Imports System.IO
Imports System.Text

''' <summary>
''' The output files of one export (used by OutputFormatter):
''' every file is written under a temporary name first and renamed to its target name at the end.
''' </summary>
Public Class FileOutput

    Private _OutFiles As New List(Of TargetFile)

    Public ReadOnly Property OutFiles As List(Of TargetFile)
        Get
            Return _OutFiles
        End Get
    End Property

    ''' <summary>The errors of all files ("" when there are none).</summary>
    Public ReadOnly Property LastFileError As String
        Get
            Return String.Join(vbCrLf, _OutFiles.Where(Function(f) f.LastFileError <> "").Select(Function(f) f.LastFileError))
        End Get
    End Property

    ''' <summary>Registers a file under its key; a key that is already registered keeps its file.</summary>
    Public Sub Add(ByVal key As String, ByVal target As String, ByVal temp As String)
        If GetFile(key) IsNot Nothing Then Return
        _OutFiles.Add(New TargetFile(key, target, temp))
    End Sub

    ''' <summary>The file registered under the key, or Nothing.</summary>
    Public Function GetFile(ByVal key As String) As TargetFile
        Return _OutFiles.FirstOrDefault(Function(f) f.Key = key)
    End Function

    ''' <summary>Deletes the temporary files left from an earlier run.</summary>
    Public Function DeleteAllTempFiles() As Boolean
        Dim ok As Boolean = True
        For Each f As TargetFile In _OutFiles
            ok = f.DeleteTemp() And ok
        Next
        Return ok
    End Function

    ''' <summary>Renames every written temporary file to its target name.</summary>
    Public Function RenameAllFiles() As Boolean
        Dim ok As Boolean = True
        For Each f As TargetFile In _OutFiles
            ok = f.RenameToTarget() And ok
        Next
        Return ok
    End Function

End Class

''' <summary>
''' One output file: its target name, the temporary name it is written under, and its writer.
''' </summary>
Public Class TargetFile

    Public ReadOnly Property Key As String
    Public ReadOnly Property Filename As String
    Public ReadOnly Property TempFilename As String
    Public ReadOnly Property TargetWriter As New FileWriter
    Public Property LastFileError As String = ""

    Public Sub New(ByVal key As String, ByVal target As String, ByVal temp As String)
        Me.Key = key
        Filename = target
        TempFilename = temp
    End Sub

    ''' <summary>
    ''' Writes one line into the temporary file; Append False starts the file anew. Nothing writes
    ''' nothing (a line that is switched off).
    ''' </summary>
    Public Function WriteLine(ByVal text As String, ByVal Append As Boolean) As Boolean
        If text Is Nothing Then Return True
        If Not TargetWriter.WriteLine(TempFilename, text, Append) Then
            LastFileError = TargetWriter.LastError
            Return False
        End If
        Return True
    End Function

    Public Sub DeleteTarget()
        LastFileError = ""
        Try
            If File.Exists(Filename) Then File.Delete(Filename)
        Catch ex As Exception
            LastFileError = ex.Message
        End Try
    End Sub

    Friend Function DeleteTemp() As Boolean
        Try
            If File.Exists(TempFilename) Then File.Delete(TempFilename)
            Return True
        Catch ex As Exception
            LastFileError = ex.Message
            Return False
        End Try
    End Function

    Friend Function RenameToTarget() As Boolean
        If Not File.Exists(TempFilename) Then Return True
        Try
            If File.Exists(Filename) Then File.Delete(Filename)
            File.Move(TempFilename, Filename)
            Return True
        Catch ex As Exception
            LastFileError = ex.Message
            Return False
        End Try
    End Function

End Class

''' <summary>
''' Writes text lines in the chosen encoding.
''' </summary>
Public Class FileWriter

    Public Enum EOutEncodings
        UTF8
        CP1252
        UTF8_NoBOM
    End Enum

    Public Property OutEncoding As EOutEncodings = EOutEncodings.UTF8
    Public Property LastError As String = ""

    Public ReadOnly Property TextEncoding As Encoding
        Get
            Select Case OutEncoding
                Case EOutEncodings.CP1252
                    Return Encoding.GetEncoding(1252)
                Case EOutEncodings.UTF8_NoBOM
                    Return New UTF8Encoding(False)
                Case Else
                    Return New UTF8Encoding(True)
            End Select
        End Get
    End Property

    Public Function WriteLine(ByVal path As String, ByVal text As String, ByVal Append As Boolean) As Boolean
        LastError = ""
        Try
            Using w As New StreamWriter(path, Append, TextEncoding)
                w.NewLine = vbCrLf
                w.WriteLine(text)
            End Using
            Return True
        Catch ex As Exception
            LastError = ex.Message
            Return False
        End Try
    End Function

End Class
