''' <summary>
''' Assembly-level attribute, which may be applied several times, that pairs a non-negative integer
''' id with a non-blank path. A negative id or a null, empty or whitespace-only path throws
''' ArgumentException.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly, AllowMultiple := True)>
Public Class NativeResourceAttribute
    Inherits Attribute 

    Private _id As Integer
    Private _path As String

    Public Sub New(ByVal id As Integer, ByVal path As String)
        If id < 0 Then
            Throw New ArgumentException("id must be zero or greater.")
        End If
        If String.IsNullOrWhiteSpace(path) Then
            Throw New ArgumentException("path must not be empty.")
        End If
        _id = id
        _path = path
     End Sub 

    Public ReadOnly  Property Id() As Integer
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property  Path() As String
        Get
            Return _path
        End Get
    End Property

    Public Overrides Function ToString () As String
        ' Example: id 3 and path "a.res" give "3 | a.res".
        Return String.Format("{0} | {1}", Id, Path)
    End Function
End Class
