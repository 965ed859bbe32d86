Imports SolidEdgeAssembly_VALRETIA

Namespace SolidEdge.Model
''' <summary>
''' Filter asked during assembly traversal, with overloads for components and inner sub occurrences.
''' Each method returns False to skip and may set ExcludeMessage with the reason. DoProcessChildren
''' decides separately whether the subtree below a node is visited.
''' </summary>
Friend Interface IOccurenceFilter
  ''' <summary>Set attributes, which controls the output of version and document numbers.</summary>
  Sub SetParserOptions(parserOptions As AssemblyParserOptions)

  ''' <summary>Check if an object from the type occurrence (the component) should be used
  ''' or to be ignored.</summary>
  Function DoProcessOccurrence(occ As Occurrence,
                               level As Integer, fileKey As String, parentInfo As OccurrenceNodeInfo,
                               ByRef ExcludeMessage As String) As Boolean

  ''' <summary>Check if an object from the type subOccurrence (the inner node under a
  ''' component) should be used or to be ignored.</summary>
  Function DoProcessOccurrence(subOcc As SubOccurrence,
                               level As Integer, fileKey As String, parentInfo As OccurrenceNodeInfo,
                               ByRef ExcludeMessage As String) As Boolean

  ''' <summary>Sollen die Unterbäume einer Zeichnungen akzeptiert werden oder
  ''' soll darauf verzichtet werden.</summary>
  Function DoProcessChildren(occ As Occurrence,
                             level As Integer, fileKey As String, parentInfo As OccurrenceNodeInfo,
                             ByRef ExcludeMessage As String) As Boolean

  ''' <summary>Sollen die Unterbäume einer Zeichnungen akzeptiert werden oder
  ''' soll darauf verzichtet werden.</summary>
  Function DoProcessChildren(subOcc As SubOccurrence,
                             level As Integer, fileKey As String, parentInfo As OccurrenceNodeInfo,
                             ByRef ExcludeMessage As String) As Boolean

End Interface
End Namespace
