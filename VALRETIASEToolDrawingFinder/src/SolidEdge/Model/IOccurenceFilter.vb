' Declares the filter contract used while an assembly is parsed. Each check has two overloads, one
' for a top-level Occurrence and one for a SubOccurrence. Each receives the nesting level, the
' file key and the parent node info, and answers with a Boolean. The ByRef ExcludeMessage lets the
' filter report why an item was excluded.
Imports log4net

Namespace SolidEdge.Model
    Interface IOccurenceFilter
        Sub SetParserOptions(parserOptions As AssemblyParserOptions)
        Function DoProcessOccurrence(occ As SolidEdgeAssembly_VALRETIA.Occurrence, level As Integer, fileKey As String,
                                     parentInfo As OccurrenceNodeInfo, ByRef ExcludeMessage As String) As Boolean
        Function DoProcessOccurrence(subOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, level As Integer, fileKey As String,
                                     parentInfo As OccurrenceNodeInfo, ByRef ExcludeMessage As String) As Boolean
        ''' <summary>
        ''' Kept separate from DoProcessOccurrence, so a filter can decide about an item and about
        ''' its children independently.
        ''' </summary>
        Function DoProcessChildren(occ As SolidEdgeAssembly_VALRETIA.Occurrence, level As Integer, fileKey As String,
                                     parentInfo As OccurrenceNodeInfo, ByRef ExcludeMessage As String) As Boolean
        Function DoProcessChildren(subOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, level As Integer, fileKey As String,
                                     parentInfo As OccurrenceNodeInfo, ByRef ExcludeMessage As String) As Boolean
    End Interface
End Namespace
