' Declares an assembly walker: TraverseAssembly starts from the top assembly document and returns
' a success flag, while read-only properties expose the walk state, error text, options and
' summary.
Imports SolidEdgeAssembly_VALRETIA

Namespace SolidEdge.Model
Friend Interface ISEAssemblyParser

  Function TraverseAssembly(TopAsmDoc As AssemblyDocument) As Boolean

  ReadOnly Property TraverseResult As EAsmParserResult

  ReadOnly Property ErrorMessage As String

  ReadOnly Property ParserOptions As AssemblyParserOptions

  ReadOnly Property ParserSummary As AssemblyParserSummary

  Enum EAsmParserResult As Integer
    NotParsed = 0
    ParseInProgress = 1
    ParseAborted = 2
    ParseComplete = 3
  End Enum

End Interface
End Namespace
