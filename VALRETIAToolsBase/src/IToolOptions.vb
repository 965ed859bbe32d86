''' <summary>
''' Contract for options objects that copy themselves and round-trip through XML strings.
''' </summary>
Public Interface IToolOptions(Of T)
  Function ShallowCopy() As T
  Function ToXML() As String
  Function FromXML(ByVal serialString As String) As T
End Interface
