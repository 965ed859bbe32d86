' Defines how callers register callbacks that run on occurrences during an assembly walk. There
' are leaf, before-branch and after-branch variants, each in an info-only form and in a form that
' also receives the Occurrence and SubOccurrence objects. Each callback returns a result that
' tells the walk to continue, skip the element or abort.
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeFramework
Imports VALRETIA.SETool.DrawingFinder.SolidEdge.Controllers

Namespace SolidEdge.Model

    Friend Interface ISEAssemblyParserDelegates

        Sub ClearAllDelegates()
        Sub AddLeafDelegate(op As OccInfoActionDel)
        Sub AddPreBranchDelegate(op As OccInfoActionDel)
        Sub AddPostBranchDelegate(op As OccInfoActionDel)
        Sub AddLeafObjDelegate(op As OccActionDel)
        Sub AddPreBranchObjDelegate(op As OccActionDel)
        Sub AddPostBranchObjDelegate(op As OccActionDel)

        ''' <summary>
        ''' ContinueParse is 0, so the enum's default value means continue.
        ''' </summary>
        Enum EAsmParserDelegateResult As Integer
            ContinueParse = 0
            SkipElement
            AbortParse
        End Enum

        Delegate Function OccActionDel(OccInfo As OccurrenceNodeInfo, OccObj As Occurrence, SubOccObj As SubOccurrence, FirstTime As Boolean) As EAsmParserDelegateResult
        Delegate Function OccInfoActionDel(OccInfo As OccurrenceNodeInfo, FirstTime As Boolean) As EAsmParserDelegateResult

    End Interface

End Namespace
