' Holds tool settings as public auto-properties and converts them to and from XML text with
' XmlSerializer. The Category, Description and DisplayName attributes group and label each setting
' for a property-grid style editor. Save writes the current instance to a string, and Load returns
' a new instance read from such a string rather than filling the current one.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Private option object, to create a new setting add a new property in the class
''' </summary>
''' <remarks></remarks>
Public Class ToolPrivateOptions

    ' Template variables

#Region "VALRETIA FORM 1"

    <Category("CmdBar"), _
     Description("Form floating or bound"), _
     DisplayName("FormFloating")> _
    Public Property ToolForm1Floating As Boolean

    <Category("CmdBar"), _
     Description("Form top position"), _
     DisplayName("FormTop")> _
    Public Property ToolForm1Top As Integer

    <Category("CmdBar"), _
     Description("Form left position"), _
     DisplayName("FormLeft")> _
    Public Property ToolForm1Left As Integer

    <Category("CmdBar"), _
     Description("Auto apply selected list element"), _
     DisplayName("AutoApply")> _
    Public Property AutoApply As Boolean

#End Region

    ''' <summary>
    ''' MemberwiseClone copies each field, and all current settings are value types, so the copy
    ''' does not share state with the original.
    ''' </summary>
    Public Function ShallowCopy() As ToolPrivateOptions
        Return DirectCast(Me.MemberwiseClone(), ToolPrivateOptions)
    End Function

    Public Function Save() As String
        Dim serialization As XmlSerializer
        Dim writer As StringWriter
        serialization = New XmlSerializer(GetType(ToolPrivateOptions))
        writer = New StringWriter()
        serialization.Serialize(writer, Me)
        ' Closing a StringWriter keeps its buffer, so ToString still returns the written XML.
        writer.Close()
        Save = writer.ToString()
    End Function

    Public Function Load(ByVal serialString As String) As ToolPrivateOptions
        Dim serialization As XmlSerializer
        Dim reader As StringReader
        serialization = New XmlSerializer(GetType(ToolPrivateOptions))
        ' An empty string returns a new instance with default values, since there is no XML to
        ' deserialize.
        If serialString = "" Then
            Load = New ToolPrivateOptions
        Else
            reader = New StringReader(serialString)
            Load = DirectCast(serialization.Deserialize(reader), ToolPrivateOptions)
            reader.Close()
        End If
    End Function


End Class
