' Holds per-user placement of the tool form (floating flag, top and left) and converts it to and
' from an XML string with XmlSerializer. The Category, Description and DisplayName attributes
' control how the properties appear in a property grid.
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Serialization

Imports VALRETIA.Framework.IO

Public Class ToolPrivateOptions

  Public Const FORM_DEF_X = 10
  Public Const FORM_DEF_Y = 120

#Region "Attributes"
  Private _ToolForm1Floating As Boolean
  Private _ToolForm1Top As Integer
  Private _ToolForm1Left As Integer

#End Region

#Region "Properties"
  <Category("Form1"),
  Description("Form floating or bound"),
  DisplayName("FormFloating")>
  Public Property ToolForm1Floating() As Boolean
    Get
      Return _ToolForm1Floating
    End Get
    Set(ByVal value As Boolean)
      _ToolForm1Floating = value
    End Set
  End Property

  <Category("Form1"),
  Description("Form top position"),
  DisplayName("FormTop")>
  Public Property ToolForm1Top() As Integer
    Get
      Return _ToolForm1Top
    End Get
    Set(ByVal value As Integer)
      _ToolForm1Top = value
    End Set
  End Property

  <Category("Form1"),
  Description("Form left position"),
  DisplayName("FormLeft")>
  Public Property ToolForm1Left() As Integer
    Get
      Return _ToolForm1Left
    End Get
    Set(ByVal value As Integer)
      _ToolForm1Left = value
    End Set
  End Property

#End Region

#Region "Copy, Save load routines"
  ''' <summary>
  ''' All fields are value types, so the memberwise copy is fully independent of the original.
  ''' </summary>
  Public Function ShallowCopy() As ToolPrivateOptions

    ' Flat copy
    Return DirectCast(MemberwiseClone(), ToolPrivateOptions)

  End Function

  ''' <summary>
  ''' XmlSerializer writes the public read/write properties. It relies on the implicit parameterless
  ''' constructor.
  ''' </summary>
  Public Function Save() As String

    Dim _xmlSer As XmlSerializer = New XmlSerializer(GetType(ToolPrivateOptions))
    Dim _TextWriter As New StringWriter()

    _xmlSer.Serialize(_TextWriter, Me)
    _TextWriter.Close()

    Return _TextWriter.ToString()

  End Function

  ''' <summary>
  ''' Returns a new object and leaves Me unchanged. An empty string, or Nothing (which VB treats as
  ''' equal to ""), gives defaults: not floating, top 0, left 0.
  ''' </summary>
  Public Function Load(serialString As String) As ToolPrivateOptions

    Dim _xmlSer As XmlSerializer = New XmlSerializer(GetType(ToolPrivateOptions))
    Dim _TextReader As StringReader
    Dim _RetValue As ToolPrivateOptions

    If serialString = "" Then
      _RetValue = New ToolPrivateOptions
    Else
      _TextReader = New StringReader(serialString)
      _RetValue = CType(_xmlSer.Deserialize(_TextReader), ToolPrivateOptions)
      _TextReader.Close()
    End If

    Return _RetValue

  End Function
#End Region

End Class
