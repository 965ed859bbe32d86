Option Explicit On
Option Strict On
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeFrameworkSupport
Imports VALRETIA
Imports VALRETIA.Log

Namespace SolidEdge.Model
    ''' <summary>
    ''' High level API for parsing solid edge assembly document and collecting info
    ''' </summary>
    '''<remarks>Derived from <see cref="SEAssemblyBaseParser"/> class and extends its implementation</remarks>
    Friend Class SEAssemblyInfoParser
        Inherits SEAssemblyBaseParser

        Private _ParserStatistics As AssemblyParserSummaryExtended

        ''' <summary>
        ''' Disable default Constructor from being used.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Initialize the parsing objects with specified ParserOptions and Occurence Filter
        ''' </summary>
        ''' <param name="options">Assembly Parser options for parsing <see cref="AssemblyParserOptions"/></param>
        ''' <param name="occFilter">The filter to be used for <see cref="Occurrence"/> and <see cref="SubOccurrence"/></param>
        ''' <remarks>
        ''' A reference for <see cref="SolidEdgeAssembly_VALRETIA.AssemblyDocument"/> is obtained internally from top assembly component obtained 
        ''' from the <paramref name="options"/>
        ''' <seealso cref="AssemblyParserOptions"/>
        ''' <seealso cref="SolidEdgeAssembly_VALRETIA.AssemblyDocument"/>
        ''' <seealso cref="SolidEdgeAssembly_VALRETIA.Occurrence"/>                                                              
        ''' <seealso cref="SolidEdgeAssembly_VALRETIA.SubOccurrence"/>
        ''' </remarks>
        Public Sub New(ByVal options As AssemblyParserOptions, ByVal occFilter As IOccurenceFilter)
            MyBase.New(options, occFilter)
            ' Each parser instance gets its own statistics object. It is later started in
            ' StartTraverse.
            _ParserStatistics = New AssemblyParserSummaryExtended
        End Sub

        ''' <summary>
        ''' Public Property for getting the ParserStatistics
        ''' </summary>
        Public ReadOnly Property ParserStatistics As AssemblyParserSummaryExtended
            Get
                Return _ParserStatistics
            End Get
        End Property

        '=====================================================================================
        'Parser Validation
        '=====================================================================================
        ''' <summary>
        ''' Validate the current parser options by applying the specific constraints.
        ''' This method is implemented specifically for each parser.
        ''' </summary>
        ''' <param name="options">Assembly Parser options for parsing <see cref="AssemblyParserOptions"/></param>
        ''' <returns>
        ''' Empty or Nothing if validation successful. 
        ''' Any other string is treated as validation failure and used to report error reasons.
        ''' </returns>
        ''' <remarks></remarks>
        Friend Overrides Function ValidateParserOptions(ByVal options As AssemblyParserOptions) As String
            ' The checks run in a fixed order and only the first failure is reported.
            ' options.Validate runs only when both unsupported flags are off.
            If options.EnableInternalComponents Then
                Return "'EnableInternalComponents' is not supported."
            ElseIf options.EnableSpecialComponents Then
                Return "'EnableSpecialComponents' is not supported."
            Else
                Return options.Validate()
            End If
        End Function

        '=====================================================================================
        'Parser Traversal
        '=====================================================================================
        ''' <summary>
        ''' Start the actual assembly parsing.
        ''' Call this method from the derived class to initiate the parsing after the 
        ''' filters and counters have been setup correctly. The returned result enum determines
        ''' the result of the whole parsing operation.
        ''' </summary>
        ''' <param name="topAsmDoc">The document object to use for parsing</param>
        ''' <returns>Result of the parsing operation <see cref="Model.ISEAssemblyParser.EAsmParserResult"/></returns>
        ''' <remarks></remarks>
        Friend Overrides Function StartTraverse(ByVal topAsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument) As ISEAssemblyParser.EAsmParserResult
            ' Statistics start before the Nothing check, so they are set up even when the parse
            ' aborts.
            ParserStatistics.StartStatistics(_ParserOptions.VisitEachNode)
            If topAsmDoc Is Nothing Then
                ' The abort result is stored in _TraverseResult as well, so it matches the
                ' returned value.
                _TraverseResult = ISEAssemblyParser.EAsmParserResult.ParseAborted
                Return _TraverseResult
            End If

            ' Global occurrence property names are read only when occurrence user properties are
            ' enabled and SEVersion is at least 109. Otherwise UserOccNames is left as it is.
            If OccurrenceNodeInfo.ModeEnableOccUserProperties AndAlso ParserOptions.SEVersion >= 109 Then
                ' This is set before the base traversal starts, so every node visited afterwards
                ' can use the names.
                OccurrenceNodeInfo.UserOccNames = GetUserOccNames(topAsmDoc)
            End If

            Return MyBase.StartTraverse(topAsmDoc)
        End Function

        '=====================================================================================
        'Default implementations for Actions 
        '=====================================================================================
        ''' <summary>
        ''' Default implementation for start of assembly branch
        ''' </summary>
        ''' <param name="Occ">Current occurrence</param>
        ''' <param name="SubOcc">Associated suboccurence</param>
        ''' <param name="processThisOcc">extra flag for suppressed condition of the associated <see cref="OccurrenceNodeInfo"/></param>
        ''' <param name="docInfo">Document info about the start of the branch</param>
        ''' <param name="parentInfo">Parent assembly node info</param>
        ''' <param name="nodeInfo">Node info for the complete branch</param>
        ''' <param name="NewDocFound">Flag denoting whether the document is a newly found document</param>
        ''' <param name="DelegatesResult">
        ''' If the derived class wants to opverride this method, then set the appropriate value for 
        ''' each enum value in <see cref="ISEAssemblyParserDelegates.EAsmParserDelegateResult">EAsmParserDelegateResult</see>
        ''' </param>
        ''' <remarks></remarks>
        Friend Overrides Sub DoPreBranch(ByVal Occ As SolidEdgeAssembly_VALRETIA.Occurrence, _
                                   ByVal SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, _
                                   ByVal processThisOcc As Boolean, _
                                   ByVal docInfo As OccurrenceDocumentInfo, _
                                   ByVal parentInfo As OccurrenceNodeInfo, _
                                   ByVal nodeInfo As OccurrenceNodeInfo, _
                                   ByVal NewDocFound As Boolean, _
                                   ByRef DelegatesResult As ISEAssemblyParserDelegates.EAsmParserDelegateResult)

            ' When there is no node info, the node is skipped completely and the base handler is
            ' not called.
            If nodeInfo Is Nothing Then Exit Sub

            'add this assembly node to the parent node and update the child node count
            If parentInfo IsNot Nothing Then
                ' The child is added whether or not processThisOcc is set. The flag is passed on,
                ' so the parent sees suppressed children too.
                parentInfo.AddChildNode(nodeInfo, processThisOcc, ParserOptions)
                parentInfo.UpdateChildNodeCount(nodeInfo, processThisOcc, ParserOptions)
            End If

            'add counting information about the this assembly node and the occurrence quantity of the associated part
            If (parentInfo IsNot Nothing) And processThisOcc Then
                ' True counts this node as an assembly. DoLeaf passes False for parts.
                ParserStatistics.IncrementTotalCount(True)
                ParserStatistics.IncrementAssemblyNodeCount(docInfo, NewDocFound, ParserOptions.VisitEachNode)
                ' Quantity is counted for assembly nodes as well as parts, using the same options.
                ParserStatistics.IncrementQuantityCount(docInfo, nodeInfo, ParserOptions)
            End If

            ' Top-down mode records each assembly before its children are walked, so parents come
            ' before their sub-assemblies in the unique list.
            If ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesTopDown Then
                ParserSummary.AddUniqueAssemblyNode(nodeInfo)
            End If

            ' Passes Nothing as the parent because this node was already linked to parentInfo and
            ' counted above. The base receives only the node itself.
            MyBase.DoPreBranch(Occ, SubOcc, processThisOcc, docInfo, Nothing, nodeInfo, NewDocFound, DelegatesResult)
        End Sub

        ''' <summary>
        ''' Default implementation for end of assembly branch
        ''' </summary>
        ''' <param name="occ">Current occurrence</param>
        ''' <param name="SubOcc">Associated suboccurence</param>
        ''' <param name="processThisOcc">extra flag for suppressed condition of the associated <see cref="OccurrenceNodeInfo"/></param>
        ''' <param name="docInfo">Current document info for the <see cref="Occurrence"/></param>
        ''' <param name="parentInfo">Parent assembly node info</param>
        ''' <param name="nodeInfo">The current <see cref="OccurrenceNodeInfo"/></param>
        ''' <param name="NewDocFound">
        ''' Flag denoting whether the <param name="docInfo"></param> is a newly found document
        ''' or is it already present in <see cref="ParserSummary"></see> collection.
        ''' </param>
        ''' <param name="DelegatesResult">
        ''' If the derived class wants to opverride this method, then set the appropriate value for 
        ''' each enum value in <see cref="ISEAssemblyParserDelegates.EAsmParserDelegateResult">EAsmParserDelegateResult</see>
        ''' </param>
        ''' <remarks></remarks>
        Friend Overrides Sub DoPostBranch(ByVal occ As SolidEdgeAssembly_VALRETIA.Occurrence, _
                                 ByVal SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, _
                                 ByVal processThisOcc As Boolean, _
                                 ByVal docInfo As OccurrenceDocumentInfo, _
                                 ByVal parentInfo As OccurrenceNodeInfo, _
                                 ByVal nodeInfo As OccurrenceNodeInfo, _
                                 ByVal NewDocFound As Boolean, _
                                 ByRef DelegatesResult As ISEAssemblyParserDelegates.EAsmParserDelegateResult)

            ' When there is no node info, the base handler is not called.
            If nodeInfo Is Nothing Then Exit Sub

            ' Bottom-up mode records the assembly only after its whole subtree has been walked, so
            ' sub-assemblies come before their parents. The two modes are exclusive, so a branch
            ' is added in only one of DoPreBranch and DoPostBranch.
            If ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesBottomUp Then
                ParserSummary.AddUniqueAssemblyNode(nodeInfo)
            End If

            ' Nothing replaces parentInfo here too, matching DoPreBranch and DoLeaf.
            MyBase.DoPostBranch(occ, SubOcc, processThisOcc, docInfo, Nothing, nodeInfo, NewDocFound, DelegatesResult)
        End Sub

        ''' <summary>
        ''' Default implementation for processing leaf node
        ''' </summary>
        ''' <param name="occ">Current occurrence</param>
        ''' <param name="subOcc">Associated suboccurence</param>
        ''' <param name="processThisOcc">extra flag for suppressed condition of the associated <see cref="OccurrenceNodeInfo"/></param>
        ''' <param name="docInfo">Current document info for the <see cref="Occurrence"/></param>
        ''' <param name="parentInfo">Parent assembly node info</param>
        ''' <param name="nodeInfo">The current <see cref="OccurrenceNodeInfo"/></param>
        ''' <param name="NewDocFound">
        ''' Flag denoting whether the <param name="docInfo"></param> is a newly found document
        ''' or is it existing in <see cref="ParserSummary"></see> collection.
        ''' </param>
        ''' <param name="delegatesResult">
        ''' If the derived class wants to opverride this method, then set the appropriate value for 
        ''' each enum value in <see cref="ISEAssemblyParserDelegates.EAsmParserDelegateResult">EAsmParserDelegateResult</see>
        ''' </param>
        ''' <remarks></remarks>
        Friend Overrides Sub DoLeaf(ByVal occ As SolidEdgeAssembly_VALRETIA.Occurrence, _
                                 ByVal subOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, _
                                 ByVal processThisOcc As Boolean, _
                                 ByVal docInfo As OccurrenceDocumentInfo, _
                                 ByVal parentInfo As OccurrenceNodeInfo, _
                                 ByVal nodeInfo As OccurrenceNodeInfo, _
                                 ByVal NewDocFound As Boolean, _
                                 ByRef delegatesResult As ISEAssemblyParserDelegates.EAsmParserDelegateResult)

            ' When there is no node info, the leaf is not linked, counted or passed to the base
            ' handler.
            If nodeInfo Is Nothing Then Exit Sub

            'add this part node to the parent node and update the child node count
            If parentInfo IsNot Nothing Then
                parentInfo.AddChildNode(nodeInfo, processThisOcc, ParserOptions)
                parentInfo.UpdateChildNodeCount(nodeInfo, processThisOcc, ParserOptions)
            End If

            'add counting information about the this part node and the occurrence quantity of the associated part            
            If (parentInfo IsNot Nothing) And processThisOcc Then
                ParserStatistics.IncrementTotalCount(False)
                ParserStatistics.IncrementLeafNodeCount(docInfo, NewDocFound, ParserOptions.VisitEachNode)
                ParserStatistics.IncrementQuantityCount(docInfo, nodeInfo, ParserOptions)
            End If

            ' As in DoPreBranch, Nothing replaces parentInfo because the link to the parent and
            ' the counts were already done above.
            MyBase.DoLeaf(occ, subOcc, processThisOcc, docInfo, Nothing, nodeInfo, NewDocFound, delegatesResult)
        End Sub

        ''' <summary>
        ''' Get list of occ attributes with scope = global
        ''' </summary>
        ''' <param name="AsmDoc">Assembly document to read the default occurrence properties from</param>
        ''' <returns>Names of the occurrence properties with global behavior</returns>
        ''' <remarks></remarks>
        Private Function GetUserOccNames(ByVal AsmDoc As AssemblyDocument) As List(Of String)
            ' The method always returns a list and never Nothing. An empty list means no global
            ' properties were found.
            Dim globalList As New List(Of String)

            With AsmDoc.AssemblyProperties.DefaultCustomOccurrenceProperties
                Dim i As Integer = 0
                Dim n As Integer = .Count
                Dim asmProp As AssemblyProperty
                Dim userProp As OccUserProperty
                ' The collection is 1-based, so a count of 3 reads items 1, 2 and 3. A count of 0
                ' skips the loop and returns an empty list.
                For i = 1 To n
                    asmProp = .Item(i)
                    userProp = New OccUserProperty(asmProp)
                    ' The prefix match ignores case, so a behavior of "Global" or "GLOBAL..." both
                    ' qualify.
                    If userProp.Behavior.ToUpper.StartsWith("GLOBAL") Then
                        globalList.Add(userProp.Name)
                    End If
                Next
            End With

            Return globalList
        End Function

    End Class

End Namespace
