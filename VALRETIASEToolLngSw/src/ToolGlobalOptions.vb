' Holds global preference values and converts them to and from XML, with "ToolProperties0" as the
' root element. FromXmlString rebuilds an instance from stored text, or returns defaults when the
' text is empty, and ToXmlString produces that text from an instance.
Imports System.Xml.Serialization
Imports System.IO
Imports System.ComponentModel
<XmlRoot("ToolProperties0")>
Public Class ToolGlobalOptions
    Private _ToolPrefsVersion As Integer = 0
    Private _FilePrefsVersion As Integer = 0
    ' VALRETIA preferenc options from global preference file 
    <Category("Class"), Description("Version of these preferences = 1, do NOT change"), DisplayName("FilePrefsVersion")>
    Public Property FilePrefsVersion As Integer
        Get
            Return _FilePrefsVersion
        End Get
        Set(ByVal value As Integer)
            _FilePrefsVersion = value
        End Set
    End Property

    ''' <summary>
    ''' As a read-only property it is hidden from property grids and is not written by
    ''' XmlSerializer, so it always stays at 0 after deserialization.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property ToolPrefsVersion As Integer
        Get
            Return _ToolPrefsVersion
        End Get
    End Property

    ''' <summary>
    ''' Both fields are Integers, so the copy is fully independent of the original.
    ''' </summary>
    Friend Function ShallowCopy() As ToolGlobalOptions
        Return CType(Me.MemberwiseClone(), ToolGlobalOptions)
    End Function
    Private Function ToXmlString() As String
        'this will serialize an instance of this class
        Try
            Dim s As New XmlSerializer(GetType(ToolGlobalOptions))
            Dim sw As New StringWriter
            s.Serialize(sw, Me)
            sw.Close()
            Return sw.ToString()
        Catch ex As Exception
            ' On a serialization error the exception message is shown and Nothing is returned
            ' instead of XML.
            MessageBox.Show(ex.Message, "Error xml serializer")
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' ''this will create an instance of this type from the specified xml
    ''' </summary>
    ''' <param name="serialString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function FromXmlString(ByVal serialString As String) As ToolGlobalOptions
        Dim s As New XmlSerializer(GetType(ToolGlobalOptions))
        Dim retObj As ToolGlobalOptions
        ' In VB, comparing a string with Nothing is also True for "", so both empty and missing
        ' text give a default instance.
        If serialString = Nothing Then
            retObj = New ToolGlobalOptions
        Else
            Dim sr As New StringReader(serialString)
            retObj = CType(s.Deserialize(sr), ToolGlobalOptions)
            sr.Close()
        End If
        Return retObj
    End Function
End Class
