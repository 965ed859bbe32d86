' Collects the model files of the active Solid Edge document into a dictionary keyed by file key,
' finds the draft documents that belong to each one, and turns the result into display rows. It
' can also show or hide assembly occurrences to match a chosen list of node keys. SetTopDocument
' must run first, because it creates ElementDict and TopInfo; ReadAssemblyElements then uses them.
' One assembly parser is shared by the read pass and the visibility pass, and each pass clears the
' parser's callbacks and registers its own before traversing. Progress is reported through the
' three events, and the parser callbacks raise them while the traversal runs.
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports VALRETIA.SETool.DrawingFinder.SolidEdge.Model

Friend Class ElementData

    ''' <summary>
    ''' Passed to the parser as its maximum assembly level in both the read pass and the visibility
    ''' pass.
    ''' </summary>
    Friend MaximalAsmLevelToRead As Integer
    ''' <summary>
    ''' The inverse of this flag is passed to the model info factory for each occurrence.
    ''' CheckPerformanceLimit always sets it to False.
    ''' </summary>
    Friend DoNotActivateOccurences As Boolean = True


    Private _TopDocument As SolidEdgeDocument
    Private _IsAssembly As Boolean
    Private _IsPart As Boolean
    Private _IsSheetmetal As Boolean
    ''' <summary>
    ''' These values are valid only after SetTopDocument resets them; the last two are written only
    ''' by ReadAssemblyElements.
    ''' </summary>
    Private _IsInplaceActivated As Boolean = False
    Private _ParsedAssemblyLevels As Integer
    Private _AllLevelsParsed As Boolean


    Friend TopInfo As BaseModelInfo
    Friend ElementDict As Dictionary(Of String, BaseModelInfo)
    ''' <summary>
    ''' Both localisation values are handed to the factory in SetTopDocument, so they must be set
    ''' before that call.
    ''' </summary>
    Friend StandardElementDisplayName As String = ""
    Friend SEStatusNames As New List(Of String)
    Private MInfoFactory As ModelInfoFactory = Nothing

    ''' <summary>
    ''' Shared by ReadAssemblyElements and ChangeOccurrenceVisibility. Its callbacks are replaced on
    ''' each call, so the two passes cannot run at the same time.
    ''' </summary>
    Private AsmParser As ISEAssemblyParser = New SEAssemblyBaseParser

    ''' <summary>
    ''' Private so that no instance can exist without the model info factory built by the public
    ''' constructor.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Sub New(ByVal myOptions As MyProgramOptions, myNLS As VALRETIA.Framework.Text.NLS)
        MInfoFactory = New ModelInfoFactory(myOptions.GlobalConfig, myNLS)
    End Sub


    Public ReadOnly Property TopDocument As SolidEdgeDocument
        Get
            Return Me._TopDocument
        End Get
    End Property

    Public ReadOnly Property TopIsAssembly As Boolean
        Get
            Return Me._IsAssembly
        End Get
    End Property

    Public ReadOnly Property TopIsPartDoc As Boolean
        Get
            Return Me._IsPart
        End Get
    End Property

    Public ReadOnly Property TopIsSheetMetalDoc As Boolean
        Get
            Return Me._IsSheetmetal
        End Get
    End Property

    Public ReadOnly Property DocumentIsInplaceActivated As Boolean
        Get
            Return Me._IsInplaceActivated
        End Get
    End Property

    Public ReadOnly Property ParsedAssemblyLevels As Integer
        Get
            Return Me._ParsedAssemblyLevels
        End Get
    End Property

    Public ReadOnly Property AllLevelsParsed As Boolean
        Get
            Return Me._AllLevelsParsed
        End Get
    End Property

    Public Event StartProgress(Message As String, UpperLimit As Integer)
    Public Event RestoreProgress(Message As String, UpperLimit As Integer)
    Public Event IncrementProgress(Val As Integer)

    ''' <summary>
    ''' Creates a new dictionary and resets all type flags before checking the active document. An
    ''' assembly only gets TopInfo here; its entries and drafts come later from
    ''' ReadAssemblyElements. A part or sheet metal document is finished here, with its drafts
    ''' searched and its single entry added. TopInfo is not cleared, so if the active document is
    ''' none of the three types, TopInfo keeps its earlier value.
    ''' </summary>
    Friend Sub SetTopDocument(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, SEMainVersion As Integer, MMode As BaseModelInfo.EManagedMode)
        Me.ElementDict = New Dictionary(Of String, BaseModelInfo)
        Me._TopDocument = TryCast(SEAppl.ActiveDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
        Me._IsInplaceActivated = False
        Me._IsAssembly = False
        Me._IsPart = False
        Me._IsSheetmetal = False

        ' The factory must get version, managed mode and strings before any GetModelInfo call
        ' below.
        MInfoFactory.SEMainVersion = SEMainVersion
        MInfoFactory.MgmMode = MMode
        MInfoFactory.SetL10NStrings(Me.StandardElementDisplayName, Me.SEStatusNames)

        Dim ActiveSEDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument = TryCast(SEAppl.ActiveDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
        If ActiveSEDoc IsNot Nothing AndAlso ActiveSEDoc.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument Then
            'Der Dokumenteneintrag ist eine Baugruppe, damit einen Baugruppen-Objekt erstellen
            Me._IsAssembly = True
            Dim SEAsm As SolidEdgeAssembly_VALRETIA.AssemblyDocument = TryCast(SEAppl.ActiveDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument)
            ' InPlaceActivated is read only when the active document casts to an assembly
            ' document.
            If SEAsm IsNot Nothing Then
                Me.TopInfo = MInfoFactory.GetModelInfo(SEAsm)
                Me._IsInplaceActivated = SEAsm.InPlaceActivated
            End If
        ElseIf ActiveSEDoc IsNot Nothing AndAlso ActiveSEDoc.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument Then
            Me._IsPart = True
            Me.TopInfo = MInfoFactory.GetModelInfo(TryCast(SEAppl.ActiveDocument, SolidEdgePart_VALRETIA.PartDocument))
            Me.TopInfo.FindDraftDocuments(SEAppl)
            Me.ElementDict.Add(Me.TopInfo.ModelFile.Key, Me.TopInfo)
        ElseIf ActiveSEDoc IsNot Nothing AndAlso ActiveSEDoc.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument Then
            Me._IsSheetmetal = True
            Me.TopInfo = MInfoFactory.GetModelInfo(TryCast(SEAppl.ActiveDocument, SolidEdgePart_VALRETIA.SheetMetalDocument))
            Me.TopInfo.FindDraftDocuments(SEAppl)
            Me.ElementDict.Add(Me.TopInfo.ModelFile.Key, Me.TopInfo)
        End If
    End Sub

    ''' <summary>
    ''' Returns the number of dictionary entries, the top model included, or 0 when SetTopDocument
    ''' found no model. For example, a top assembly with four distinct accepted components returns
    ''' 5.
    ''' </summary>
    Friend Function ReadAssemblyElements(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer

        ' Clearing first lets the method be called again without duplicate keys. Adding the top
        ' model before the traversal means an occurrence with the same key is treated as a
        ' duplicate by AddLeafToElementDictDelegate.
        Me.ElementDict.Clear()
        If Me.TopInfo IsNot Nothing Then
            Me.ElementDict.Add(Me.TopInfo.ModelFile.Key, Me.TopInfo)

            ' ===========================================================================================================
            ' Variante mit TraverseByOcc und One-Go ( Achtung vor Performance + Visibility TRUE !!!!! )
            ' ===========================================================================================================
            AsmParser.ParserOptions.SEVersion = ToolBase.MY_SE_VERSION

            ' The leaf callback adds parts, the pre-branch callback adds a subassembly and starts
            ' its progress scope, and the post-branch callback restores the progress.
            Dim BaseParser As SEAssemblyBaseParser = TryCast(AsmParser, SEAssemblyBaseParser)
            BaseParser.ParserOptions.MaximumAssemblyLevel = Me.MaximalAsmLevelToRead
            BaseParser.ClearAllDelegates()
            BaseParser.AddLeafObjDelegate(AddressOf AddLeafToElementDictDelegate)
            BaseParser.AddPreBranchObjDelegate(AddressOf AddBranchToElementDictDelegate)
            BaseParser.AddPostBranchObjDelegate(AddressOf EndBranchDelegate)

            AsmParser.TraverseAssembly(TryCast(Me.TopDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument))

            ' Taken from the parser summary, so these reflect the traversal just run, limited by
            ' MaximalAsmLevelToRead.
            _AllLevelsParsed = AsmParser.ParserSummary.AllLevelsParsed
            _ParsedAssemblyLevels = AsmParser.ParserSummary.MaximalLevelCount

            'Es gibt eine Top-Baugruppe, damit das Einlesen aktivieren - wichtig ist vor allem, ob die Parts zweimal in einer Baugruppe vorkommen
            RaiseEvent StartProgress(VALRETIATool.ToolNls.NLTranslate("Cmd1", "SummaryStart"), Me.ElementDict.Count)
            ' The progress upper limit is ElementDict.Count, and each entry raises one increment.
            ' Drafts are searched both by FindDraftDocuments and among the documents already open
            ' in the application.
            For Each ModelData In Me.ElementDict.Values
                RaiseEvent IncrementProgress(1)
                ModelData.FindDraftDocuments(SEAppl)
                ModelData.FindDraftInOpenedDocuments(SEAppl)
            Next

            Return Me.ElementDict.Values.Count
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Builds one row per draft for each model that the filter keeps. A model with three dependent
    ''' files gives rows with indices 0, 1 and 2; a model with none still gives one row with index
    ''' 0.
    ''' </summary>
    Friend Function GenerateDisplayList() As List(Of DisplayModelInfo)
        Dim retList As New List(Of DisplayModelInfo)
        For Each ModelData In Me.ElementDict.Values
            If Not VALRETIA.SETool.DrawingFinder.ModelFilter.FilterThisElement(ModelData) Then
                If ModelData.DependentFiles.Count > 0 Then
                    For DfIndex As Integer = 0 To ModelData.DependentFiles.Count - 1
                        retList.Add(New DisplayModelInfo(ModelData, DfIndex))
                    Next DfIndex
                Else
                    retList.Add(New DisplayModelInfo(ModelData, 0))
                End If
            End If
        Next ModelData
        Return retList
    End Function

    ''' <summary>
    ''' Always sets DoNotActivateOccurences to False first, so occurrences are passed on as to be
    ''' activated afterwards. Returns True only in Unmanaged or BuildIn mode with one level to read,
    ''' an active assembly and more than 50 top-level occurrences (51 gives True, 50 gives False).
    ''' For other modes the function ends without a Return, so Visual Basic returns False.
    ''' </summary>
    Friend Function CheckPerformanceLimit(SEAppl As SolidEdgeFramework_VALRETIA.Application, ManagedMode As BaseModelInfo.EManagedMode, MaxLevelsToRead As Integer) As Boolean
        Me.DoNotActivateOccurences = False
        If ManagedMode = BaseModelInfo.EManagedMode.Unmanaged Or ManagedMode = BaseModelInfo.EManagedMode.BuildIn Then
            If MaxLevelsToRead = 1 AndAlso SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument Then
                ' An exception while reading the occurrence count is ignored, and the method
                ' returns False.
                Try
                    If (CType(SEAppl.ActiveDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument).Occurrences.Count > 50) Then
                        Return True
                    End If
                Catch ex As Exception
                End Try

            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Counts only dependent files. Models without drafts add 0 here, although GenerateDisplayList
    ''' still gives them a row.
    ''' </summary>
    Friend Function GetDraftCount() As Integer
        Dim retVal As Integer = 0
        For Each kvp As KeyValuePair(Of String, BaseModelInfo) In Me.ElementDict
            retVal += kvp.Value.DependentFiles.Count
        Next
        Return retVal
    End Function

    ''' <summary>
    ''' Returns without traversing when the list is Nothing or empty, so current visibility stays as
    ''' it is. The list is stored by reference, and ShowAllParents adds parent keys to it, so the
    ''' caller's list grows during the pass.
    ''' </summary>
    Friend Sub ChangeOccurrenceVisibility(SelectedTags As List(Of String))
        ShowHideElements = SelectedTags
        If ShowHideElements Is Nothing OrElse ShowHideElements.Count <= 0 Then Return

        Dim BaseParser As SEAssemblyBaseParser = TryCast(AsmParser, SEAssemblyBaseParser)
        ' Leaf nodes and the post-branch visit of assemblies both go through DelShowHide, so every
        ' reached node is shown or hidden by its key.
        BaseParser.ClearAllDelegates()
        BaseParser.AddLeafObjDelegate(AddressOf DelShowHide)
        BaseParser.AddPostBranchObjDelegate(AddressOf DelShowHide)
        AsmParser.ParserOptions.VisitEachNode = True
        AsmParser.ParserOptions.MaximumAssemblyLevel = MaximalAsmLevelToRead

        AsmParser.TraverseAssembly(TryCast(TopDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument))
    End Sub

    ''' <summary>
    ''' Returns Nothing when the row's key is not in the dictionary; the lookup exception is
    ''' swallowed.
    ''' </summary>
    Friend Function GetModelByDisplayInfo(ListObject As DisplayModelInfo) As BaseModelInfo
        Dim retModelInfo As BaseModelInfo = Nothing
        Try
            retModelInfo = Me.ElementDict(ListObject.ModelFile.Key)
        Catch ex As Exception
            ' nix anstellen, nur Element nicht löschen ( z.B. kein Teil gefunden)
        End Try
        Return retModelInfo
    End Function

    ''' <summary>
    ''' Returns Nothing when the key is missing, when DraftIndex is negative, or when the index is
    ''' out of range. Rows made for models without drafts carry index 0, so they also return
    ''' Nothing.
    ''' </summary>
    Friend Function GetDependentModelByDisplayInfo(ListObject As DisplayModelInfo) As BaseFileInfo
        Dim retModelInfo As BaseFileInfo = Nothing
        Try
            Dim ThisModel = Me.ElementDict(ListObject.ModelFile.Key)
            If ListObject.DraftIndex >= 0 Then
                retModelInfo = ThisModel.DependentFiles(ListObject.DraftIndex)
            End If
        Catch ex As Exception
            ' nix anstellen, nur Element nicht löschen ( z.B. kein Teil gefunden)
        End Try
        Return retModelInfo
    End Function

    ''' <summary>
    ''' Called with both objects Nothing for the root, which only continues the traversal. Otherwise
    ''' the branch is recorded like a leaf, and a new progress scope opens with the branch's child
    ''' count. This happens even when the leaf logic returns Skip or Abort.
    ''' </summary>
    Private Function AddBranchToElementDictDelegate(OccNodeInfo As OccurrenceNodeInfo, OccObj As SolidEdgeAssembly_VALRETIA.Occurrence, SubOccObj As SolidEdgeAssembly_VALRETIA.SubOccurrence, FirstTime As Boolean) As ISEAssemblyParserDelegates.EAsmParserDelegateResult
        If OccObj Is Nothing And SubOccObj Is Nothing Then
            Return ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse
        Else
            Dim Ret = AddLeafToElementDictDelegate(OccNodeInfo, OccObj, SubOccObj, FirstTime)
            RaiseEvent StartProgress(VALRETIATool.ToolNls.NLTranslate("Cmd1", "SummaryStartAsm", OccNodeInfo.Name, OccNodeInfo.AsmLevel.ToString, OccNodeInfo.ChildrenCount.ToString), OccNodeInfo.ChildrenCount)
            Return Ret
        End If
    End Function

    ''' <summary>
    ''' Raises RestoreProgress with the same message and limit that AddBranchToElementDictDelegate
    ''' used for this node, so the two events come in pairs per branch.
    ''' </summary>
    Private Function EndBranchDelegate(OccNodeInfo As OccurrenceNodeInfo, OccObj As SolidEdgeAssembly_VALRETIA.Occurrence, SubOccObj As SolidEdgeAssembly_VALRETIA.SubOccurrence, FirstTime As Boolean) As ISEAssemblyParserDelegates.EAsmParserDelegateResult
        RaiseEvent RestoreProgress(VALRETIATool.ToolNls.NLTranslate("Cmd1", "SummaryStartAsm", OccNodeInfo.Name, OccNodeInfo.AsmLevel.ToString, OccNodeInfo.ChildrenCount.ToString), OccNodeInfo.ChildrenCount)
        Return ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse
    End Function

    ''' <summary>
    ''' Increments progress for each real node, but builds model info only on a node's first visit.
    ''' Internal components and occurrences with body override are not stored, but traversal
    ''' continues. A key already present returns SkipElement for assembly-family models and
    ''' AbortParse for all others; a new key is added.
    ''' </summary>
    Private Function AddLeafToElementDictDelegate(OccNodeInfo As OccurrenceNodeInfo, OccObj As SolidEdgeAssembly_VALRETIA.Occurrence, SubOccObj As SolidEdgeAssembly_VALRETIA.SubOccurrence, FirstTime As Boolean) As ISEAssemblyParserDelegates.EAsmParserDelegateResult
        Dim NewModelInfo As BaseModelInfo = Nothing
        If OccObj Is Nothing And SubOccObj Is Nothing Then
            Return ISEAssemblyParserDelegates.EAsmParserDelegateResult.SkipElement
        Else
            If OccObj IsNot Nothing Or SubOccObj IsNot Nothing Then
                RaiseEvent IncrementProgress(1)
            End If
            'Modell-Objekt generieren, wenn nötig und bei Aufruf als Delegate mit Ausnahme der Parts, die intern in der Baugruppe erzeugt werden (IsInternalComponent)
            If FirstTime Then
                If OccObj IsNot Nothing Then
                    If Not (OccObj.IsInternalComponent Or OccObj.HasBodyOverride) Then
                        NewModelInfo = Me.MInfoFactory.GetModelInfo(OccObj, OccNodeInfo, Not Me.DoNotActivateOccurences)
                    End If
                ElseIf SubOccObj IsNot Nothing Then
                    If Not (SubOccObj.IsInternalComponent) And Not (SubOccObj.HasBodyOverride) Then
                        NewModelInfo = Me.MInfoFactory.GetModelInfo(SubOccObj, OccNodeInfo, Not Me.DoNotActivateOccurences)
                    End If
                End If
                'Modell in die Liste aufnehmen, wenn möglich
                If NewModelInfo IsNot Nothing Then
                    ' The top model added in ReadAssemblyElements is already in the dictionary, so
                    ' an occurrence of the same file takes this branch.
                    If Me.ElementDict.Keys.Contains(NewModelInfo.ModelFile.Key) Then
                        'Element schon im Dokument vorhanden, nicht doppelt hinzufügen
                        'Und NICHT zusätzlich in der Baumstruktur speichern
                        '23.05.2019: Trotzdem ist das Mehrfacheinlesen einer Baugruppe sinnvoll wegen der Status
                        If NewModelInfo.IsAsmFamiliy Then
                            Return ISEAssemblyParserDelegates.EAsmParserDelegateResult.SkipElement
                        Else
                            Return ISEAssemblyParserDelegates.EAsmParserDelegateResult.AbortParse
                        End If
                    Else
                        Me.ElementDict.Add(NewModelInfo.ModelFile.Key, NewModelInfo)
                    End If
                End If
            End If
            Return ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse
        End If
    End Function

    ''' <summary>
    ''' Set by ChangeOccurrenceVisibility and read by DelShowHide during the traversal.
    ''' ShowAllParents may append to it.
    ''' </summary>
    Private ShowHideElements As List(Of String)
    ''' <summary>
    ''' Passes the node to the matching ShowHide overload, Occurrence first; a node with neither
    ''' object is only counted for progress.
    ''' </summary>
    Private Function DelShowHide(occInfo As OccurrenceNodeInfo, occ As Occurrence, subOcc As SubOccurrence, first As Boolean) As ISEAssemblyParserDelegates.EAsmParserDelegateResult
        RaiseEvent IncrementProgress(1)
        If occ IsNot Nothing Then
            ShowHide(occ, occInfo, ShowHideElements)
        ElseIf subOcc IsNot Nothing Then
            ShowHide(subOcc, occInfo, ShowHideElements)
        End If
        Return ISEAssemblyParserDelegates.EAsmParserDelegateResult.ContinueParse
    End Function

    ''' <summary>
    ''' A key in the list makes the occurrence visible, and a key not in the list hides it. Visible
    ''' is written only when it differs. A listed assembly with no direct child in the list shows
    ''' all of its direct sub-occurrences. No parents are shown here, unlike in the SubOccurrence
    ''' overload.
    ''' </summary>
    Private Sub ShowHide(ThisOccurrence As Occurrence, occInfo As OccurrenceNodeInfo, VisibleList As List(Of String))
        If VisibleList.Contains(occInfo.Key) Then
            If Not ThisOccurrence.Visible Then ThisOccurrence.Visible = True
            If occInfo.IsAssembly AndAlso Not IsAnyChildInVisibleList(occInfo, VisibleList) Then
                ' Level 1 nodes are top-level Occurrence objects and deeper nodes are
                ' SubOccurrence objects, so the cast depends on AsmLevel.
                If occInfo.AsmLevel = 1 Then
                    ShowAllChildrenParts(DirectCast(occInfo.GetOccObject(ThisOccurrence.TopLevelDocument), SolidEdgeAssembly_VALRETIA.Occurrence))
                Else
                    ShowAllChildrenParts(DirectCast(occInfo.GetOccObject(ThisOccurrence.TopLevelDocument), SolidEdgeAssembly_VALRETIA.SubOccurrence))
                End If
            End If
        ElseIf ThisOccurrence.Visible Then
            ThisOccurrence.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Same rules as the Occurrence overload, but a listed sub-occurrence also makes its whole
    ''' parent chain visible.
    ''' </summary>
    Private Sub ShowHide(ThisOccurrence As SubOccurrence, occInfo As OccurrenceNodeInfo, VisibleList As List(Of String))
        If VisibleList.Contains(occInfo.Key) Then
            If Not ThisOccurrence.Visible Then ThisOccurrence.Visible = True
            ShowAllParents(ThisOccurrence.TopLevelDocument, occInfo, VisibleList)
            If occInfo.IsAssembly AndAlso Not IsAnyChildInVisibleList(occInfo, VisibleList) Then
                If occInfo.AsmLevel = 1 Then
                    ShowAllChildrenParts(DirectCast(occInfo.GetOccObject(ThisOccurrence.TopLevelDocument), SolidEdgeAssembly_VALRETIA.Occurrence))
                Else
                    ShowAllChildrenParts(DirectCast(occInfo.GetOccObject(ThisOccurrence.TopLevelDocument), SolidEdgeAssembly_VALRETIA.SubOccurrence))
                End If
            End If
        ElseIf ThisOccurrence.Visible Then
            ThisOccurrence.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Checks only direct children; a listed grandchild does not count.
    ''' </summary>
    Private Function IsAnyChildInVisibleList(occInfo As OccurrenceNodeInfo, VisibleList As List(Of String)) As Boolean
        For Each ocChild In occInfo.ChildList
            If VisibleList.Contains(ocChild.Key) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Makes visible only the direct sub-occurrences, not deeper levels.
    ''' </summary>
    Private Sub ShowAllChildrenParts(Occ As Occurrence)
        For Each SubOccurrence As SubOccurrence In Occ.SubOccurrences
            SubOccurrence.Visible = True
        Next
    End Sub

    Private Sub ShowAllChildrenParts(Occ As SubOccurrence)
        For Each SubOccurrence As SubOccurrence In Occ.SubOccurrences
            SubOccurrence.Visible = True
        Next
    End Sub

    ''' <summary>
    ''' Walks up the parent chain, making each parent visible and adding its key to the list so that
    ''' later visits keep it shown. For a node at level 3, its level 2 parent is shown as a
    ''' SubOccurrence; the recursion then shows the level 1 parent as an Occurrence and stops. A
    ''' parent already in the list is not changed again, but the walk still continues above it.
    ''' </summary>
    Private Sub ShowAllParents(ByVal AsmDoc As AssemblyDocument, occInfo As OccurrenceNodeInfo, ByVal VisibleList As List(Of String))
        If Not VisibleList.Contains(occInfo.Parent.Key) Then
            VisibleList.Add(occInfo.Parent.Key)
            Dim NewSubOccurrence = occInfo.Parent.GetOccObject(AsmDoc)
            If occInfo.Parent.AsmLevel = 1 Then
                DirectCast(NewSubOccurrence, SolidEdgeAssembly_VALRETIA.Occurrence).Visible = True
            Else
                DirectCast(NewSubOccurrence, SolidEdgeAssembly_VALRETIA.SubOccurrence).Visible = True
            End If
        End If
        If occInfo.Parent.AsmLevel > 1 Then
            ShowAllParents(AsmDoc, occInfo.Parent, VisibleList)
        End If
    End Sub


End Class
