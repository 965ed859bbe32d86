' Walks a Solid Edge assembly tree depth-first and reports each component to registered callback
' lists, building a node tree and a per-file document dictionary in the parser summary as it goes.
' TraverseAssembly validates the options, copies some of them into shared flags and hands off to
' StartTraverse. StartTraverse creates the top node and recurses through TraverseOccurrences and
' TraverseSubOccurrences. Each child first passes through AddToDocumentDictionary, where the
' occurrence filter can exclude it and a file key decides whether its document is new. Assemblies
' then get a pre-branch call, a child walk and a post-branch call, while parts get a single leaf
' call. Callback results are merged into the highest value returned, which can skip a branch or
' abort the whole walk, and each COM child object is released before the walk moves on.
Option Explicit On
Option Infer On


Imports System.Runtime.InteropServices

Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeAssembly_VALRETIA

Namespace SolidEdge.Model

    ''' <summary>
    ''' Parser to traverse all components of a selected assembly
    ''' 
    ''' The parser traverses the SE assembly.
    ''' It calls the registered delegates (call back hooks) for 
    ''' each visited part and sub-assembly or when a unique part or sub-assembly is encountered.
    ''' 
    ''' The parse mode parameter defined with the parser options determines whether the
    ''' parser calls the delegate for:
    ''' 1. every component (part or sub-assembly) in the assembly (faster)
    ''' 2. every unique component in the assembly
    ''' 
    ''' Unique components are collected after the traverse process or
    ''' by the delegates listening to the pre/post/leaf events send by the parse operation.
    ''' 
    ''' Occurrences that are excluded by parser options (hidden, flexible or suppressed) will be collected
    ''' in a list of excluded occurrences. 
    ''' The ruleset that is applied is defined in the OccurrenceBaseFilter class.
    ''' </summary>
    Friend Class SEAssemblyBaseParser
        Implements ISEAssemblyParser
        Implements ISEAssemblyParserDelegates

        ''' <summary>
        ''' Outcome of the last traversal: NotParsed before any run, ParseInProgress while walking,
        ''' and ParseComplete or ParseAborted at the end.
        ''' </summary>
        Protected _TraverseResult As ISEAssemblyParser.EAsmParserResult
        ''' <summary>
        ''' Overwritten by validation in TraverseAssembly; during the walk, a message for each
        ''' invalid component document is appended to it.
        ''' </summary>
        Protected _ErrorMessage As String
        ''' <summary>
        ''' Read throughout the walk; the same instance is handed to the occurrence filter so parser
        ''' and filter see identical settings.
        ''' </summary>
        Protected _ParserOptions As AssemblyParserOptions
        ''' <summary>
        ''' Collects the document dictionary, the node tree, the unique assembly nodes, the excluded
        ''' entries and the deepest level reached.
        ''' </summary>
        Protected _ParserSummary As AssemblyParserSummary
        ''' <summary>
        ''' Decides for each occurrence whether it is processed at all and, for sub-assemblies,
        ''' whether its children are visited; it supplies the exclusion text recorded in the
        ''' summary.
        ''' </summary>
        Protected _OccurrenceFilter As IOccurenceFilter

#Region "Event Lists"

        ''' <summary>
        ''' Callbacks that receive only the node info and the new-document flag; for each event
        ''' these lists run before the matching object-callback lists below.
        ''' </summary>
        Private _LeafDelegates As List(Of ISEAssemblyParserDelegates.OccInfoActionDel) = New List(Of ISEAssemblyParserDelegates.OccInfoActionDel)
        Private _PreBranchDelegates As List(Of ISEAssemblyParserDelegates.OccInfoActionDel) = New List(Of ISEAssemblyParserDelegates.OccInfoActionDel)
        Private _PostBranchDelegates As List(Of ISEAssemblyParserDelegates.OccInfoActionDel) = New List(Of ISEAssemblyParserDelegates.OccInfoActionDel)

        ''' <summary>
        ''' Callbacks that also get the live COM Occurrence or SubOccurrence; for a child exactly
        ''' one of the two is set, and both are Nothing for the top document's own pre- and
        ''' post-branch calls.
        ''' </summary>
        Private _LeafOccDelegates As List(Of ISEAssemblyParserDelegates.OccActionDel) = New List(Of ISEAssemblyParserDelegates.OccActionDel)
        Private _PreBranchOccDelegates As List(Of ISEAssemblyParserDelegates.OccActionDel) = New List(Of ISEAssemblyParserDelegates.OccActionDel)
        Private _PostBranchOccDelegates As List(Of ISEAssemblyParserDelegates.OccActionDel) = New List(Of ISEAssemblyParserDelegates.OccActionDel)


#End Region 'Events


        ''' <summary>
        ''' Defaults are fresh options, an empty summary and the base filter wired to those options,
        ''' so the parser is usable without further setup.
        ''' </summary>
        Public Sub New()
            _TraverseResult = ISEAssemblyParser.EAsmParserResult.NotParsed
            _ParserOptions = New AssemblyParserOptions()
            _ParserSummary = New AssemblyParserSummary()
            _OccurrenceFilter = New OccurrenceBaseFilter
            _OccurrenceFilter.SetParserOptions(_ParserOptions)
            _ErrorMessage = ""
        End Sub

        ''' <summary>
        ''' Me.New builds the defaults first; the given options then replace the default ones and
        ''' are pushed into the filter again, so either a caller's filter or the kept base filter
        ''' ends up reading these options. Passing Nothing for the filter keeps the base filter.
        ''' </summary>
        Public Sub New(ByVal options As AssemblyParserOptions,
                       ByVal occFilter As IOccurenceFilter)
            Me.New()
            _ParserOptions = options
            If Not occFilter Is Nothing Then
                _OccurrenceFilter = occFilter
            End If
            _OccurrenceFilter.SetParserOptions(options)
        End Sub

#Region "ISEAssemblyParser"   '' Top level methods calls.

        Public ReadOnly Property TraverseResult() As ISEAssemblyParser.EAsmParserResult Implements ISEAssemblyParser.TraverseResult
            Get
                Return _TraverseResult
            End Get
        End Property

        Public ReadOnly Property ErrorMessage() As String Implements ISEAssemblyParser.ErrorMessage
            Get
                Return _ErrorMessage
            End Get
        End Property

        Public ReadOnly Property ParserOptions As AssemblyParserOptions Implements ISEAssemblyParser.ParserOptions
            Get
                Return _ParserOptions
            End Get
        End Property

        Public ReadOnly Property ParserSummary As AssemblyParserSummary Implements ISEAssemblyParser.ParserSummary
            Get
                Return _ParserSummary
            End Get
        End Property

        ''' <summary>
        ''' Start point
        ''' </summary>
        Public Function TraverseAssembly(ByVal TopAsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument) As Boolean Implements ISEAssemblyParser.TraverseAssembly

            ' A missing document aborts before anything else, so the caller gets False with a
            ' reason while the summary of an earlier run is left untouched.
            If TopAsmDoc Is Nothing Then
                _TraverseResult = ISEAssemblyParser.EAsmParserResult.ParseAborted
                _ErrorMessage = "SE assembly document is missing."
                Return False
            End If

            ' An empty or null string means the options are accepted; any text aborts the run and
            ' becomes ErrorMessage.
            _ErrorMessage = ValidateParserOptions(ParserOptions)
            If Not String.IsNullOrEmpty(_ErrorMessage) Then
                _TraverseResult = ISEAssemblyParser.EAsmParserResult.ParseAborted
                Return False
            End If

            ' These are shared settings on the info classes, so they must be set before
            ' StartTraverse builds the first info object. They apply to every info object created
            ' afterwards, including those of other parser instances.
            OccurrenceDocumentInfo.CollectSEOccDocuments = ParserOptions.CollectSEDocuments
            OccurrenceDocumentInfo.FollowOccurrences = ParserOptions.FollowOccurrences

            ' The base validation rejects position numbers and occurrence user properties, so both
            ' flags reach these lines as False here; only an overriding ValidateParserOptions lets
            ' them become True.
            OccurrenceNodeInfo.ModeEnablePositionNumbers = ParserOptions.EnablePositionNumbers
            OccurrenceNodeInfo.ModeEnableOccUserProperties = ParserOptions.EnableOccurrenceUserProperties
            OccurrenceNodeInfo.ModeEnableOccUserQuantity = ParserOptions.EnableUserDefinedQuantity

            '' Do the recursion from here
            Dim tResult As ISEAssemblyParser.EAsmParserResult = StartTraverse(TopAsmDoc)
            ' Only ParseComplete counts as success; the detailed outcome stays available through
            ' TraverseResult.
            Return (tResult = ISEAssemblyParser.EAsmParserResult.ParseComplete)

        End Function

        ''' <summary>
        ''' Method returns a error message if there is a not supported setting or value.
        ''' The exit on the first error and therefore the order of test determines the error message.
        ''' </summary>
        ''' <returns>string, empty or error message</returns>
        Friend Overridable Function ValidateParserOptions(ByVal options As AssemblyParserOptions) As String

            ' Each unsupported feature flag is checked in turn and the first one set wins. For
            ' example, with both EnableBomExclusions and EnablePositionNumbers on, only the
            ' BomExclusions message is returned. When none is set, the options' own Validate
            ' result decides.
            If options.EnableBomExclusions Then
                Return "'EnableBomExclusions' is not supported."
            End If

            If options.AllowOccurrenceOverrides Then
                Return "'AllowOccurrenceOverrides' is not supported."
            End If

            If options.EnableOccurrenceUserProperties Then
                Return "'EnableOccurrenceUserProperties' is not supported."
            End If

            If options.EnableInternalComponents Then
                Return "'EnableInternalComponents' is not supported."
            End If

            If options.EnableSpecialComponents Then
                Return "'EnableSpecialComponents' is not supported."
            End If

            If options.EnablePositionNumbers Then
                Return "'EnablePositionNumbers' is not supported."
            End If

            Return options.Validate()

        End Function

        ''' <summary>
        ''' Runs the walk proper: sets up the top document and node, brackets the recursive child
        ''' walk with the top-level pre-branch call (top-down mode) or post-branch call (bottom-up
        ''' mode), and maps the outcome to the final result.
        ''' </summary>
        Friend Overridable Function StartTraverse(ByVal topAsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument) As ISEAssemblyParser.EAsmParserResult

            _TraverseResult = ISEAssemblyParser.EAsmParserResult.ParseInProgress

            ' The top node gets level 0 and an empty name argument; the children found below it
            ' are numbered from level 1 by TraverseOccurrences.
            Dim docInfo As OccurrenceDocumentInfo = New OccurrenceDocumentInfo(topAsmDoc)
            ParserSummary.StartSummary(docInfo,
                                       New OccurrenceNodeInfo(docInfo, 0, ""))

            '' The top document is added to the doc dictionary
            ParserSummary.DocumentInfos.Add(docInfo.FileKey, docInfo)


            ' Shared by the top-level pre- and post-branch calls; the Do methods raise it to the
            ' highest result any callback returns.
            Dim delegateResult As ISEAssemblyParserDelegates.EAsmParserDelegateResult

            '' First call PreBranch for the top document
            If ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesTopDown Then

                ' In top-down mode the top assembly is reported before any child. It has no parent
                ' node, so it is not added as anyone's child, and DoPreBranch records it as the
                ' first unique assembly node. Any result other than ContinueParse, SkipElement
                ' included, stops the run before the children are visited.
                DoPreBranch(Nothing, Nothing, True, docInfo, Nothing, ParserSummary.TopNode, True, delegateResult)
                If delegateResult <> ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse Then
                    _TraverseResult = ISEAssemblyParser.EAsmParserResult.ParseAborted
                    Return _TraverseResult
                End If

            End If

            ' The Occurrences collection is a COM object obtained here, so it is released right
            ' after the child walk.
            Dim topOccs As SolidEdgeAssembly_VALRETIA.Occurrences = topAsmDoc.Occurrences

            ' Level 0 is passed in and incremented inside, so direct children of the top assembly
            ' are level 1.
            _TraverseResult = TraverseOccurrences(topOccs, 0, ParserSummary.TopNode, ParserSummary.TopDocument)

            ToolBase.ReleaseCOM(topOccs)

            ' The walk returns ParseInProgress when it ran to the end. Any other value is reported
            ' to the caller as ParseAborted, while _TraverseResult keeps the value the walk
            ' returned.
            If _TraverseResult <> ISEAssemblyParser.EAsmParserResult.ParseInProgress Then
                Return ISEAssemblyParser.EAsmParserResult.ParseAborted
            End If

            '' Do for bottom up as last
            If ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesBottomUp Then

                ' In bottom-up mode the top assembly is reported after all its descendants, so
                ' DoPostBranch records it as the last unique assembly node. A callback result
                ' other than ContinueParse turns the run into ParseAborted.
                DoPostBranch(Nothing, Nothing, True, docInfo, Nothing, ParserSummary.TopNode, True, delegateResult)
                If delegateResult <> ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse Then
                    _TraverseResult = ISEAssemblyParser.EAsmParserResult.ParseAborted
                End If

            End If

            ' Only a run still in progress becomes complete; an abort set above is kept.
            If _TraverseResult = ISEAssemblyParser.EAsmParserResult.ParseInProgress Then
                _TraverseResult = ISEAssemblyParser.EAsmParserResult.ParseComplete
            End If

            Return _TraverseResult

        End Function

        ''' <summary>
        ''' Method provides a clear way of removing event handlers. 
        ''' </summary>
        Public Sub ClearAllDelegates() Implements ISEAssemblyParserDelegates.ClearAllDelegates

            ' Both callback families are emptied; the options, the filter and the summary of
            ' earlier runs are left as they are.
            _LeafDelegates.Clear()
            _PreBranchDelegates.Clear()
            _PostBranchDelegates.Clear()

            _LeafOccDelegates.Clear()
            _PreBranchOccDelegates.Clear()
            _PostBranchOccDelegates.Clear()

        End Sub

        ''' <summary>
        ''' Callbacks are kept in registration order and run in that order; adding the same delegate
        ''' twice makes it run twice.
        ''' </summary>
        Public Sub AddLeafDelegate(ByVal op As ISEAssemblyParserDelegates.OccInfoActionDel) Implements ISEAssemblyParserDelegates.AddLeafDelegate
            _LeafDelegates.Add(op)
        End Sub

        Public Sub AddPreBranchDelegate(ByVal op As ISEAssemblyParserDelegates.OccInfoActionDel) Implements ISEAssemblyParserDelegates.AddPreBranchDelegate
            _PreBranchDelegates.Add(op)
        End Sub

        Public Sub AddPostBranchDelegate(ByVal op As ISEAssemblyParserDelegates.OccInfoActionDel) Implements ISEAssemblyParserDelegates.AddPostBranchDelegate
            _PostBranchDelegates.Add(op)
        End Sub


        ''' <summary>
        ''' Object variants also receive the COM Occurrence or SubOccurrence. The parser releases
        ''' that object once the child is done, so a reference kept by a callback outlives the
        ''' object's release.
        ''' </summary>
        Public Sub AddLeafObjDelegate(ByVal op As ISEAssemblyParserDelegates.OccActionDel) Implements ISEAssemblyParserDelegates.AddLeafObjDelegate
            _LeafOccDelegates.Add(op)
        End Sub

        Public Sub AddPreBranchObjDelegate(ByVal op As ISEAssemblyParserDelegates.OccActionDel) Implements ISEAssemblyParserDelegates.AddPreBranchObjDelegate
            _PreBranchOccDelegates.Add(op)
        End Sub

        Public Sub AddPostBranchObjDelegate(ByVal op As ISEAssemblyParserDelegates.OccActionDel) Implements ISEAssemblyParserDelegates.AddPostBranchObjDelegate
            _PostBranchOccDelegates.Add(op)
        End Sub


        ''' <summary>
        ''' Reports a sub-assembly before its children. It links the node into its parent's child
        ''' tree even if callbacks later skip it, and records the node as a unique assembly in
        ''' top-down mode. It then runs the info callbacks and, unless they asked to skip or abort,
        ''' the object callbacks. DelegatesResult is in-out and only ever rises to the highest value
        ''' returned, so a later callback cannot lower a skip set by an earlier one.
        ''' </summary>
        Friend Overridable Sub DoPreBranch(ByVal Occ As SolidEdgeAssembly_VALRETIA.Occurrence,
                                           ByVal SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence,
                                           ByVal processThisOcc As Boolean,
                                           ByVal docInfo As OccurrenceDocumentInfo,
                                           ByVal parentInfo As OccurrenceNodeInfo,
                                           ByVal nodeInfo As OccurrenceNodeInfo,
                                           ByVal NewDocFound As Boolean,
                                           ByRef DelegatesResult As ISEAssemblyParserDelegates.EAsmParserDelegateResult)

            ' result starts from the incoming value, so a skip or abort already requested by the
            ' caller suppresses every callback below.
            Dim result As ISEAssemblyParserDelegates.EAsmParserDelegateResult
            result = DelegatesResult

            ' Without a node there is nothing to link or report, and DelegatesResult is left
            ' unchanged.
            If nodeInfo Is Nothing Then Return

            ' The top document has no parent node, so it is never added as a child.
            If Not parentInfo Is Nothing Then
                '' build child tree, operation will be skipped when processThisOcc = false 
                parentInfo.AddChildNode(nodeInfo, processThisOcc, ParserOptions)
            End If

            If _ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesTopDown Then
                _ParserSummary.AddUniqueAssemblyNode(nodeInfo)
            End If

            If result >= ISEAssemblyParserDelegates.EAsmParserDelegateResult.SkipElement Then Return

            ' Within one list an AbortParse stops the remaining callbacks, while a SkipElement
            ' lets the rest of that list still run. The object list that follows is skipped once
            ' DelegatesResult is at or above SkipElement. Example: results ContinueParse,
            ' SkipElement, ContinueParse leave DelegatesResult at SkipElement after all three have
            ' run.
            For Each op As ISEAssemblyParserDelegates.OccInfoActionDel In _PreBranchDelegates
                result = op(nodeInfo, NewDocFound)
                If result > DelegatesResult Then
                    DelegatesResult = result
                End If
                If result = ISEAssemblyParserDelegates.EAsmParserDelegateResult.AbortParse Then Exit For
            Next

            If DelegatesResult >= ISEAssemblyParserDelegates.EAsmParserDelegateResult.SkipElement Then
                Return
            End If

            For Each op As ISEAssemblyParserDelegates.OccActionDel In _PreBranchOccDelegates
                result = op(nodeInfo, Occ, SubOcc, NewDocFound)
                If result > DelegatesResult Then
                    DelegatesResult = result
                End If
                If result = ISEAssemblyParserDelegates.EAsmParserDelegateResult.AbortParse Then Exit For
            Next

        End Sub

        ''' <summary>
        ''' Reports a sub-assembly after all its children were walked. It leaves the child tree
        ''' alone, since DoPreBranch already linked the node, and in bottom-up mode records the node
        ''' as a unique assembly here, so children are recorded before their parents. Callback
        ''' handling matches DoPreBranch.
        ''' </summary>
        Friend Overridable Sub DoPostBranch(ByVal Occ As SolidEdgeAssembly_VALRETIA.Occurrence,
                                            ByVal SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence,
                                            ByVal processThisOcc As Boolean,
                                            ByVal docInfo As OccurrenceDocumentInfo,
                                            ByVal parentInfo As OccurrenceNodeInfo,
                                            ByVal nodeInfo As OccurrenceNodeInfo,
                                            ByVal NewDocFound As Boolean,
                                            ByRef DelegatesResult As ISEAssemblyParserDelegates.EAsmParserDelegateResult)

            Dim result As ISEAssemblyParserDelegates.EAsmParserDelegateResult
            result = DelegatesResult

            If nodeInfo Is Nothing Then Return

            If ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesBottomUp Then
                _ParserSummary.AddUniqueAssemblyNode(nodeInfo)
            End If

            If result >= ISEAssemblyParserDelegates.EAsmParserDelegateResult.SkipElement Then Return

            For Each op As ISEAssemblyParserDelegates.OccInfoActionDel In _PostBranchDelegates
                result = op(nodeInfo, NewDocFound)
                If result > DelegatesResult Then
                    DelegatesResult = result
                End If
                If result = ISEAssemblyParserDelegates.EAsmParserDelegateResult.AbortParse Then Exit For
            Next

            If DelegatesResult >= ISEAssemblyParserDelegates.EAsmParserDelegateResult.SkipElement Then
                Return
            End If

            For Each op As ISEAssemblyParserDelegates.OccActionDel In _PostBranchOccDelegates
                result = op(nodeInfo, Occ, SubOcc, NewDocFound)
                If result > DelegatesResult Then
                    DelegatesResult = result
                End If
                If result = ISEAssemblyParserDelegates.EAsmParserDelegateResult.AbortParse Then Exit For
            Next

        End Sub

        ''' <summary>
        ''' Reports a part. It links the node under its parent and runs the leaf callbacks the same
        ''' way DoPreBranch does, but records no unique assembly node, so parts reach the summary
        ''' only through the child tree and the document dictionary.
        ''' </summary>
        Friend Overridable Sub DoLeaf(ByVal occ As SolidEdgeAssembly_VALRETIA.Occurrence,
                                      ByVal subOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence,
                                      ByVal processThisOcc As Boolean,
                                      ByVal docInfo As OccurrenceDocumentInfo,
                                      ByVal parentInfo As OccurrenceNodeInfo,
                                      ByVal nodeInfo As OccurrenceNodeInfo,
                                      ByVal NewDocFound As Boolean,
                                      ByRef DelegatesResult As ISEAssemblyParserDelegates.EAsmParserDelegateResult)

            Dim result As ISEAssemblyParserDelegates.EAsmParserDelegateResult
            result = DelegatesResult

            If nodeInfo Is Nothing Then Return

            If Not parentInfo Is Nothing Then
                '' build child tree, operation will be skipped when processThisOcc = false 
                parentInfo.AddChildNode(nodeInfo, processThisOcc, ParserOptions)
            End If

            If result >= ISEAssemblyParserDelegates.EAsmParserDelegateResult.SkipElement Then Return

            For Each op As ISEAssemblyParserDelegates.OccInfoActionDel In _LeafDelegates
                result = op(nodeInfo, NewDocFound)
                If result > DelegatesResult Then
                    DelegatesResult = result
                End If
                If result = ISEAssemblyParserDelegates.EAsmParserDelegateResult.AbortParse Then Exit For
            Next

            If DelegatesResult >= ISEAssemblyParserDelegates.EAsmParserDelegateResult.SkipElement Then
                Return
            End If

            For Each op As ISEAssemblyParserDelegates.OccActionDel In _LeafOccDelegates
                result = op(nodeInfo, occ, subOcc, NewDocFound)
                If result > DelegatesResult Then
                    DelegatesResult = result
                End If
                If result = ISEAssemblyParserDelegates.EAsmParserDelegateResult.AbortParse Then Exit For
            Next

        End Sub


#End Region '' Traverse start methods

#Region "Recursive traverse methods"

        ''' <summary>
        ''' Walks one Occurrences collection, the children of an assembly at level+1. For each child
        ''' it resolves the document, decides whether to process it, reports it through the Do
        ''' methods and recurses into sub-assemblies. It returns ParseInProgress when all children
        ''' were handled, and ParseAborted on a callback abort, an aborted child walk or an
        ''' exception while resolving a child.
        ''' </summary>
        Private Function TraverseOccurrences(ByVal occs As SolidEdgeAssembly_VALRETIA.Occurrences,
                                             ByVal level As Integer,
                                             ByVal parentInfo As OccurrenceNodeInfo,
                                             ByVal parentDoc As OccurrenceDocumentInfo) As ISEAssemblyParser.EAsmParserResult


            ' A missing collection counts as an abort, which StartTraverse reports as
            ' ParseAborted.
            If occs Is Nothing Then
                Return ISEAssemblyParser.EAsmParserResult.ParseAborted
            End If

            ' level is passed by value, so the increment only affects this call and its recursion;
            ' siblings share the same level.
            level += 1
            ParserSummary.UpdateMaxLevel(level)

            '' Here the recursion is started
            Dim result As ISEAssemblyParser.EAsmParserResult = ISEAssemblyParser.EAsmParserResult.ParseInProgress

            ' The loop variable is a COM object per child, and each exit path below releases it
            ' before leaving the iteration.
            For Each occ As SolidEdgeAssembly_VALRETIA.Occurrence In occs
                Dim thisDoc As OccurrenceDocumentInfo = Nothing
                Dim thisNode As OccurrenceNodeInfo = Nothing
                Dim newDocumentFound As Boolean = False
                Dim processThisOcc As Boolean
                Dim excludeMessage As String = ""

                Try

                    ' Returns Nothing when the filter rejects the child or its document is
                    ' invalid, and otherwise the dictionary entry; newDocumentFound is True only
                    ' the first time a file key is seen.
                    thisDoc = AddToDocumentDictionary(occ, level,
                                                      parentInfo, parentDoc,
                                                      newDocumentFound, excludeMessage)
                    ' Example with VisitEachNode off: a part used twice is processed at its first
                    ' occurrence (new document) and goes to the excluded branch at its second
                    ' (known document). With VisitEachNode on, both are processed, and the second
                    ' reaches the callbacks with NewDocFound False.
                    processThisOcc = (Not (thisDoc Is Nothing)) And (newDocumentFound Or ParserOptions.VisitEachNode)

                    ' The parent document's statistics are updated once per processed child,
                    ' before the node for it is created.
                    If processThisOcc Then
                        parentDoc.UpdateStatistics(thisDoc)
                        thisNode = New OccurrenceNodeInfo(occ, thisDoc, level, parentInfo)
                    Else
                        '' Collect all children that are suppressed, hidden or flexible
                        '' Continue processing with next SubOcc
                        parentInfo.ExcludedChildren.Add(New OccurrenceNodeInfo(occ, Nothing, level, parentInfo))
                        ' Besides filter rejections and invalid documents, this branch also takes
                        ' repeated documents when VisitEachNode is off; in that case the recorded
                        ' text is whatever excludeMessage holds at that point.
                        _ParserSummary.AddExcludedOccurrence(occ.Name, parentInfo, excludeMessage)

                    End If

                Catch ex As Exception
                    ' Any exception while resolving a child aborts the whole walk after showing a
                    ' message box with the parent's level and name; the child is released first.
                    result = ISEAssemblyParser.EAsmParserResult.ParseAborted
                    MsgBox($"Error process components of ({level}){parentInfo.Name}")
                    ToolBase.ReleaseCOM(occ)
                    Return result
                End Try

                ' Reset for each child, so a skip requested for one sibling does not carry over to
                ' the next.
                Dim delegateResult As ISEAssemblyParserDelegates.EAsmParserDelegateResult = ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse

                ' Subassembly is read after the Try, so excluded children are checked too, but
                ' only processed ones get callbacks or recursion.
                If occ.Subassembly Then
                    ''
                    '' Assembly child
                    ''
                    If processThisOcc Then
                        ' A SkipElement here bypasses the child walk and the post-branch call for
                        ' this assembly, and an AbortParse ends the walk at once; in both cases
                        ' the occurrence is released first.
                        DoPreBranch(occ, Nothing, processThisOcc, thisDoc, parentInfo, thisNode, newDocumentFound, delegateResult)
                        If delegateResult <> ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse Then
                            ToolBase.ReleaseCOM(occ)
                            If delegateResult = ISEAssemblyParserDelegates.EAsmParserDelegateResult.AbortParse Then Return ISEAssemblyParser.EAsmParserResult.ParseAborted
                            If delegateResult = ISEAssemblyParserDelegates.EAsmParserDelegateResult.SkipElement Then Continue For
                        End If
                    End If


                    If processThisOcc Then
                        ' The filter can keep an assembly itself but stop descent below it. That
                        ' case is recorded as an excluded sub-structure and marks the summary as
                        ' not fully parsed, while the post-branch call still runs because result
                        ' is still ParseInProgress.
                        If _OccurrenceFilter.DoProcessChildren(occ, level,
                                                               thisDoc.FileKey,
                                                               parentInfo,
                                                               excludeMessage) Then

                            ' With FollowOccurrences on, a non-internal sub-assembly is walked
                            ' through its own document's Occurrences; otherwise, and for internal
                            ' components, it is walked through the SubOccurrences of this
                            ' occurrence. When the document cast yields Nothing, the document path
                            ' visits no children and reports ParseInProgress.
                            If Not thisDoc.IsInternal And ParserOptions.FollowOccurrences Then
                                '' next level is doc traverse
                                result = TraverseDocSubOccurrences(TryCast(occ.OccurrenceDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument), level, thisNode, thisDoc)
                            Else
                                '' next level is occ traverse
                                result = TraverseOccSubOccurrences(occ, level, thisNode, thisDoc)
                            End If
                        Else
                            ParserSummary.AddExcludedSubStructure(thisNode.Name, parentInfo, excludeMessage)
                            ParserSummary.AllLevelsParsed = False
                        End If

                        ' The post-branch call is made only when the child walk did not abort, so
                        ' an aborted branch never receives its closing callback.
                        If result = ISEAssemblyParser.EAsmParserResult.ParseInProgress Then
                            DoPostBranch(occ, Nothing, processThisOcc, thisDoc, parentInfo, thisNode, newDocumentFound, delegateResult)
                        End If

                    End If
                    ''
                    '' Leaf child, part
                    ''
                Else
                    If processThisOcc Then
                        ' Parts have no children, so a single leaf call replaces the pre/post
                        ' pair.
                        DoLeaf(occ, Nothing, processThisOcc, thisDoc, parentInfo, thisNode, newDocumentFound, delegateResult)
                    End If

                End If

                ' After a leaf or post-branch call, SkipElement only moves on to the next sibling,
                ' since the children are already done. AbortParse ends this level and, through the
                ' returned value, every level above.
                If delegateResult <> ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse Then
                    ToolBase.ReleaseCOM(occ)
                    If delegateResult = ISEAssemblyParserDelegates.EAsmParserDelegateResult.AbortParse Then Return ISEAssemblyParser.EAsmParserResult.ParseAborted
                    If delegateResult = ISEAssemblyParserDelegates.EAsmParserDelegateResult.SkipElement Then Continue For
                End If

                ' Normal release for the child; an aborted child walk is passed upward only after
                ' this release.
                ToolBase.ReleaseCOM(occ)
                If result = ISEAssemblyParser.EAsmParserResult.ParseAborted Then
                    Return result
                End If

            Next occ
            ' Returns ParseInProgress for a fully walked or empty collection, which StartTraverse
            ' turns into ParseComplete.
            Return result

        End Function

        ''' <summary>
        ''' Walks the occurrences of a sub-assembly document at the next level. A Nothing document,
        ''' as produced when the occurrence document is not an assembly document, yields
        ''' ParseInProgress with no children rather than an abort.
        ''' </summary>
        Private Function TraverseDocSubOccurrences(ByVal startAsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument,
                                                   ByVal Level As Integer,
                                                   ByVal ParentInfo As OccurrenceNodeInfo,
                                                   ByVal ParentDoc As OccurrenceDocumentInfo) As ISEAssemblyParser.EAsmParserResult


            Dim result As ISEAssemblyParser.EAsmParserResult = ISEAssemblyParser.EAsmParserResult.ParseInProgress

            If startAsmDoc Is Nothing Then
                Return result
            End If

            Dim occs As SolidEdgeAssembly_VALRETIA.Occurrences = Nothing
            occs = startAsmDoc.Occurrences

            result = TraverseOccurrences(occs, Level, ParentInfo, ParentDoc)

            ' The collection obtained above is released once the walk below returns.
            ToolBase.ReleaseCOM(occs)

            Return result

        End Function

        ''' <summary>
        ''' Walks the sub-occurrences of an occurrence, used when documents are not followed or the
        ''' component is internal. If SubOccurrences is Nothing, it requests write access on the
        ''' assembly document, lets the application idle, waits 50 ms and reads SubOccurrences once
        ''' more. If it is still Nothing, no children are visited and ParseInProgress is returned.
        ''' </summary>
        Private Function TraverseOccSubOccurrences(ByVal StartOccurrence As SolidEdgeAssembly_VALRETIA.Occurrence,
                                                   ByVal Level As Integer,
                                                   ByVal ParentInfo As OccurrenceNodeInfo,
                                                   ByVal ParentDoc As OccurrenceDocumentInfo) As ISEAssemblyParser.EAsmParserResult

            Dim result As ISEAssemblyParser.EAsmParserResult = ISEAssemblyParser.EAsmParserResult.ParseInProgress
            Dim subOccs As SolidEdgeAssembly_VALRETIA.SubOccurrences = StartOccurrence.SubOccurrences

            If subOccs Is Nothing Then
                Dim haswriteaccess As Boolean = False
                CType(StartOccurrence.OccurrenceDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument).SeekWriteAccess(haswriteaccess)
                CType(StartOccurrence.Application, SolidEdgeFramework_VALRETIA.Application).DoIdle()
                Threading.Thread.Sleep(50)
                subOccs = StartOccurrence.SubOccurrences
            End If

            If subOccs IsNot Nothing Then
                Try
                    ' Any exception while counting or walking the sub-occurrences leads to a
                    ' second walk over the occurrence document's own Occurrences, with the same
                    ' level and parent node; that walk starts again from the document's first
                    ' child.
                    If subOccs.Count > 0 Then
                        result = TraverseSubOccurrences(subOccs, Level, ParentInfo, ParentDoc)
                    End If
                Catch ex As Exception
                    result = TraverseDocSubOccurrences(TryCast(StartOccurrence.OccurrenceDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument), Level, ParentInfo, ParentDoc)
                End Try
                ' Released after either path, including the fallback walk.
                ToolBase.ReleaseCOM(subOccs)
            End If

            Return result

        End Function

        ''' <summary>
        ''' Same retry and fallback as TraverseOccSubOccurrences, for a SubOccurrence: it reads
        ''' SubOccurrences, retries once after write access, idle and a 50 ms wait, and on an
        ''' exception falls back to the sub-occurrence document's Occurrences.
        ''' </summary>
        Private Function TraverseOccSubOccurrence(ByVal StartOccurrence As SolidEdgeAssembly_VALRETIA.SubOccurrence,
                                                  ByVal Level As Integer,
                                                  ByVal ParentInfo As OccurrenceNodeInfo,
                                                  ByVal ParentDoc As OccurrenceDocumentInfo) As ISEAssemblyParser.EAsmParserResult

            Dim result As ISEAssemblyParser.EAsmParserResult = ISEAssemblyParser.EAsmParserResult.ParseInProgress
            Dim subOccs As SolidEdgeAssembly_VALRETIA.SubOccurrences = StartOccurrence.SubOccurrences

            If subOccs Is Nothing Then
                Dim haswriteaccess As Boolean = False
                CType(StartOccurrence.SubOccurrenceDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument).SeekWriteAccess(haswriteaccess)
                StartOccurrence.Application.DoIdle()
                Threading.Thread.Sleep(50)
                subOccs = StartOccurrence.SubOccurrences
            End If

            If subOccs IsNot Nothing Then
                Try
                    If subOccs.Count > 0 Then
                        result = TraverseSubOccurrences(subOccs, Level, ParentInfo, ParentDoc)
                    End If
                Catch ex As Exception
                    result = TraverseDocSubOccurrences(TryCast(StartOccurrence.SubOccurrenceDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument), Level, ParentInfo, ParentDoc)
                End Try
                ToolBase.ReleaseCOM(subOccs)
            End If

            Return result

        End Function


        ''' <summary>
        ''' Sub-occurrence counterpart of TraverseOccurrences, with the same per-child steps,
        ''' results and release rules. Below a sub-occurrence the walk continues only through
        ''' TraverseOccSubOccurrence, since FollowOccurrences is not consulted here. A branch walked
        ''' by sub-occurrences therefore stays on that path, apart from the document fallback on
        ''' exceptions.
        ''' </summary>
        Private Function TraverseSubOccurrences(ByVal subOccs As SolidEdgeAssembly_VALRETIA.SubOccurrences,
                                                ByVal level As Integer,
                                                ByVal parentInfo As OccurrenceNodeInfo,
                                                ByVal parentDoc As OccurrenceDocumentInfo) As ISEAssemblyParser.EAsmParserResult

            If subOccs Is Nothing Then
                Return ISEAssemblyParser.EAsmParserResult.ParseAborted
            End If

            ' level rises by one per nesting, matching the levels given by TraverseOccurrences.
            level += 1
            ParserSummary.UpdateMaxLevel(level)

            '' Here the recursion is started
            Dim result As ISEAssemblyParser.EAsmParserResult = ISEAssemblyParser.EAsmParserResult.ParseInProgress

            For Each subOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence In subOccs
                Dim thisDoc As OccurrenceDocumentInfo = Nothing
                Dim thisNode As OccurrenceNodeInfo = Nothing
                Dim newDocumentFound As Boolean = False
                Dim processThisOcc As Boolean
                Dim excludeMessage As String = ""

                Try

                    ' The sub-occurrence overload uses the same dictionary as the occurrence path,
                    ' so a file key seen anywhere earlier in the walk is not new here.
                    thisDoc = AddToDocumentDictionary(subOcc, level,
                                                      parentInfo, parentDoc,
                                                      newDocumentFound, excludeMessage)
                    ' Same rule as for occurrences: a known document is processed again only with
                    ' VisitEachNode on.
                    processThisOcc = (Not (thisDoc Is Nothing)) And (newDocumentFound Or ParserOptions.VisitEachNode)

                    If processThisOcc Then
                        parentDoc.UpdateStatistics(thisDoc)
                        thisNode = New OccurrenceNodeInfo(subOcc, thisDoc, level, parentInfo)
                    Else
                        '' Collect all children that are suppressed, hidden or flexible
                        '' Continue processing with next SubOcc
                        parentInfo.ExcludedChildren.Add(New OccurrenceNodeInfo(subOcc, Nothing, level, parentInfo))
                        _ParserSummary.AddExcludedOccurrence(subOcc.Name, parentInfo, excludeMessage)

                    End If

                Catch ex As Exception
                    ' As in TraverseOccurrences, any exception here aborts the whole walk after a
                    ' message box; the sub-occurrence is released first.
                    result = ISEAssemblyParser.EAsmParserResult.ParseAborted
                    MsgBox($"Error process components of ({level}){parentInfo.Name}")
                    ToolBase.ReleaseCOM(subOcc)
                    Return result
                End Try

                Dim delegateResult As ISEAssemblyParserDelegates.EAsmParserDelegateResult = ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse

                If subOcc.Subassembly Then

                    If processThisOcc Then
                        ' Occ is passed as Nothing and the SubOccurrence in its place, so object
                        ' callbacks can tell the two kinds apart.
                        DoPreBranch(Nothing, subOcc, processThisOcc, thisDoc, parentInfo, thisNode, newDocumentFound, delegateResult)
                        If delegateResult <> ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse Then
                            ToolBase.ReleaseCOM(subOcc)
                            If delegateResult = ISEAssemblyParserDelegates.EAsmParserDelegateResult.AbortParse Then Return ISEAssemblyParser.EAsmParserResult.ParseAborted
                            If delegateResult = ISEAssemblyParserDelegates.EAsmParserDelegateResult.SkipElement Then Continue For
                        End If
                    End If

                    If processThisOcc Then
                        ' When the filter stops descent, the node stays in the tree without
                        ' children and AllLevelsParsed turns False.
                        If _OccurrenceFilter.DoProcessChildren(subOcc, level,
                                                               thisDoc.FileKey,
                                                               parentInfo,
                                                               excludeMessage) Then
                            result = TraverseOccSubOccurrence(subOcc, level, thisNode, thisDoc)
                        Else
                            ParserSummary.AddExcludedSubStructure(thisNode.Name, parentInfo, excludeMessage)
                            ParserSummary.AllLevelsParsed = False
                        End If

                        If result = ISEAssemblyParser.EAsmParserResult.ParseInProgress Then
                            DoPostBranch(Nothing, subOcc, processThisOcc, thisDoc, parentInfo, thisNode, newDocumentFound, delegateResult)
                        End If

                    End If

                Else
                    If processThisOcc Then
                        DoLeaf(Nothing, subOcc, processThisOcc, thisDoc, parentInfo, thisNode, newDocumentFound, delegateResult)
                    End If

                End If

                ' Same handling as for occurrences: skip moves on to the next sibling, and abort
                ' returns ParseAborted through every level.
                If delegateResult <> ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse Then
                    ToolBase.ReleaseCOM(subOcc)
                    If delegateResult = ISEAssemblyParserDelegates.EAsmParserDelegateResult.AbortParse Then Return ISEAssemblyParser.EAsmParserResult.ParseAborted
                    If delegateResult = ISEAssemblyParserDelegates.EAsmParserDelegateResult.SkipElement Then Continue For
                End If

                ToolBase.ReleaseCOM(subOcc)
                If result = ISEAssemblyParser.EAsmParserResult.ParseAborted Then
                    Return result
                End If

            Next subOcc
            Return result

        End Function

#End Region '' Recursive traverse methods

#Region "Document Info Dictionary"

        ''' <summary>
        ''' File keys index ParserSummary.DocumentInfos and so decide which occurrences count as the
        ''' same document; the key is computed from the occurrence, its parent node and the
        ''' configured SEVersion.
        ''' </summary>
        Private Function GetFileKey(ByVal thisOcc As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal parentInfo As OccurrenceNodeInfo) As String
            Return OccurrenceDocumentInfo.GetFileKey(thisOcc, parentInfo, ParserOptions.SEVersion)
        End Function

        ''' <summary>
        ''' Sub-occurrence overload with the same inputs.
        ''' </summary>
        Private Function GetFileKey(ByVal thisOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal parentInfo As OccurrenceNodeInfo) As String
            Return OccurrenceDocumentInfo.GetFileKey(thisOcc, parentInfo, ParserOptions.SEVersion)
        End Function


        ''' <summary>
        ''' Resolves the document info for an Occurrence. It returns Nothing with newDocumentFound
        ''' False when the filter rejects the child (the filter fills excludeMessage) or the
        ''' document is invalid. A known file key returns the existing entry with newDocumentFound
        ''' False; otherwise a new entry is stored and newDocumentFound is set True.
        ''' </summary>
        Private Function AddToDocumentDictionary(ByVal thisOcc As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal level As Integer,
                                                 ByVal parentInfo As OccurrenceNodeInfo,
                                                 ByVal parent As OccurrenceDocumentInfo,
                                                 ByRef newDocumentFound As Boolean,
                                                 ByRef excludeMessage As String) As OccurrenceDocumentInfo

            ' Assigning the function name sets the value returned by the early exit below.
            AddToDocumentDictionary = Nothing
            newDocumentFound = False

            Dim thisFileKey As String = GetFileKey(thisOcc, parentInfo)

            If Not _OccurrenceFilter.DoProcessOccurrence(thisOcc, level, thisFileKey, parentInfo, excludeMessage) Then
                Return AddToDocumentDictionary
            End If

            ' The filter runs before the dictionary lookup, so a known document can still be
            ' excluded for one particular occurrence.
            If ParserSummary.DocumentInfos.ContainsKey(thisFileKey) Then
                newDocumentFound = False
                Return ParserSummary.DocumentInfos(thisFileKey)
            End If

            ' The key computed above is passed in, so the stored entry and its dictionary key
            ' agree.
            Dim thisDoc As OccurrenceDocumentInfo = New OccurrenceDocumentInfo(thisOcc, level, thisFileKey, ParserOptions.SEVersion)

            ' Invalid documents are not added to the dictionary, so each later occurrence of the
            ' same file builds a new info object, fails again and appends another message to
            ' _ErrorMessage.
            If Not thisDoc.IsValid Then
                '' If the document is not valid, no other info can be derived.
                _ErrorMessage &= $"Component {thisDoc.FullFileName} is not valid"

                Return Nothing
            End If

            ' Only valid, filter-approved documents are stored; from here on the file key counts
            ' as known for all later occurrences and sub-occurrences.
            ParserSummary.DocumentInfos.Add(thisFileKey, thisDoc)
            newDocumentFound = True

            Return thisDoc

        End Function

        ''' <summary>
        ''' Sub-occurrence overload with identical rules, working on the same dictionary.
        ''' </summary>
        Private Function AddToDocumentDictionary(ByVal thisSubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal level As Integer,
                                                 ByVal parentInfo As OccurrenceNodeInfo,
                                                 ByVal parent As OccurrenceDocumentInfo,
                                                 ByRef newDocumentFound As Boolean,
                                                 ByRef excludeMessage As String) As OccurrenceDocumentInfo

            AddToDocumentDictionary = Nothing
            newDocumentFound = False

            Dim thisFileKey As String = GetFileKey(thisSubOcc, parentInfo)

            If Not _OccurrenceFilter.DoProcessOccurrence(thisSubOcc, level, thisFileKey, parentInfo, excludeMessage) Then
                Return AddToDocumentDictionary
            End If

            If ParserSummary.DocumentInfos.ContainsKey(thisFileKey) Then
                newDocumentFound = False
                Return ParserSummary.DocumentInfos(thisFileKey)
            End If

            Dim thisDoc As OccurrenceDocumentInfo = New OccurrenceDocumentInfo(thisSubOcc, level, thisFileKey, ParserOptions.SEVersion)

            If Not thisDoc.IsValid Then
                '' If the document is not valid, no other info can be derived.
                _ErrorMessage &= $"Component {thisDoc.FullFileName} is not valid"

                Return Nothing
            End If

            ParserSummary.DocumentInfos.Add(thisFileKey, thisDoc)
            newDocumentFound = True

            Return thisDoc

        End Function

#End Region '' Document Info Dictionary

    End Class

End Namespace
