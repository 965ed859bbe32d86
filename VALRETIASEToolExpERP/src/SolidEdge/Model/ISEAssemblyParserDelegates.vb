' Declares how callbacks are registered on an assembly walker. Leaf, pre-branch and post-branch
' hooks come in two forms: one receives only the node info, and the other also receives the
' Occurrence or SubOccurrence object. Each callback returns ContinueParse, SkipElement or
' AbortParse.
Imports SolidEdgeAssembly_VALRETIA

Namespace SolidEdge.Model
Friend Interface ISEAssemblyParserDelegates

  Sub ClearAllDelegates()

  Sub AddLeafDelegate(op As OccInfoActionDel)

  Sub AddPreBranchDelegate(op As OccInfoActionDel)

  Sub AddPostBranchDelegate(op As OccInfoActionDel)

  Sub AddLeafObjDelegate(op As OccActionDel)

  Sub AddPreBranchObjDelegate(op As OccActionDel)

  Sub AddPostBranchObjDelegate(op As OccActionDel)

  Enum EAsmParserDelegateResult As Integer
    ContinueParse = 0
    SkipElement = 1
    AbortParse = 2
  End Enum

  Delegate Function OccActionDel(OccInfo As OccurrenceNodeInfo, OccObj As Occurrence, SubOccObj As SubOccurrence,
                                 FirstTime As Boolean) As EAsmParserDelegateResult

  Delegate Function OccInfoActionDel(OccInfo As OccurrenceNodeInfo, FirstTime As Boolean) As EAsmParserDelegateResult

End Interface
End Namespace
