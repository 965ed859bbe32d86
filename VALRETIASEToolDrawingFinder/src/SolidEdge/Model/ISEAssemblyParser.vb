' Defines the contract for walking a top-level assembly document. A walk returns a success flag,
' and the parser exposes its result state, error message, options and summary.
Imports VALRETIA.SETool.DrawingFinder.SolidEdge.Controllers

Namespace SolidEdge.Model

    Friend Interface ISEAssemblyParser

        Function TraverseAssembly(TopAsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument) As Boolean
        ReadOnly Property TraverseResult As EAsmParserResult
        ReadOnly Property ErrorMessage As String
        ReadOnly Property ParserOptions As AssemblyParserOptions
        ReadOnly Property ParserSummary As AssemblyParserSummary

        ''' <summary>
        ''' NotParsed is 0, so an unset result reads as NotParsed; the later members implicitly take
        ''' 1, 2 and 3.
        ''' </summary>
        Enum EAsmParserResult As Integer
            NotParsed = 0
            ParseInProgress
            ParseAborted
            ParseComplete
        End Enum

    End Interface
End Namespace
