' Holds the settings and the results of one assembly parse. The option setters keep the occurrence
' flags consistent: turning on overrides, occurrence user properties or user-defined quantity
' switches following occurrences off and forces every node to be visited. Validate then reports,
' as a message, the first conflicting combination that the setters did not prevent. The summary is
' reset by StartSummary with the top document and node, filled during traversal, and read back
' through its properties.
Namespace SolidEdge.Model


    Friend Class AssemblyParserOptions


#Region "Properties"

        ''' <summary>
        ''' An Integer initialised with Nothing is 0. Validate treats 0 as unknown, because its
        ''' version checks only fire for values 1 to 108.
        ''' </summary>
        Public Property SEVersion As Integer = Nothing

        Public Property ParseMode As EParseMode = EParseMode.ParseUniqueAssembliesTopDown

        Private _FollowOccurrences As Boolean = False
        ''' <summary>
        ''' Setting True also clears AllowOccurrenceOverrides, but it leaves
        ''' EnableOccurrenceUserProperties and EnableUserDefinedQuantity as they are. For example,
        ''' setting EnableUserDefinedQuantity and then FollowOccurrences leaves both True, and
        ''' Validate returns its user-defined quantity message.
        ''' </summary>
        Public Property FollowOccurrences As Boolean
            Get
                Return _FollowOccurrences
            End Get
            Set(value As Boolean)
                If value = True Then
                    _AllowOccurrenceOverrides = False
                End If
                _FollowOccurrences = value
            End Set
        End Property

        Private _VisitEachNode As Boolean = False
        ''' <summary>
        ''' The new value is taken only when neither AllowOccurrenceOverrides nor
        ''' EnableBomExclusions is on; otherwise the field stays True, so assigning False cannot
        ''' switch visiting off under those options. The other occurrence options are not checked
        ''' here, so assigning False after them is left for Validate to report.
        ''' </summary>
        Public Property VisitEachNode() As Boolean
            Get
                Return _VisitEachNode
            End Get
            Set(ByVal value As Boolean)
                If AllowOccurrenceOverrides Or EnableBomExclusions Then
                    _VisitEachNode = True
                Else
                    _VisitEachNode = value
                End If
            End Set
        End Property

        Private _EnableBOMExclusions As Boolean = False
        ''' <summary>
        ''' Turning this on forces VisitEachNode True. Turning it off leaves VisitEachNode
        ''' unchanged.
        ''' </summary>
        Public Property EnableBomExclusions() As Boolean
            Get
                Return _EnableBOMExclusions
            End Get
            Set(ByVal value As Boolean)
                _EnableBOMExclusions = value
                If _EnableBOMExclusions Then _VisitEachNode = True
            End Set
        End Property

        Public Property OverrideHigherLevelExclusion() As Boolean = False

        Public Property SkipWeldmends As Boolean = False
        Public Property EnableInternalComponents As Boolean = False
        Public Property EnableSpecialComponents As Boolean = False

        Private _EnablePositionNumbers As Boolean = False
        Public Property EnablePositionNumbers() As Boolean
            Get
                Return _EnablePositionNumbers
            End Get
            Set(value As Boolean)
                _EnablePositionNumbers = value
            End Set
        End Property

        Private _AllowOccurrenceOverrides As Boolean = False
        ''' <summary>
        ''' Setting True switches FollowOccurrences off and forces node visiting, writing the
        ''' backing fields directly. Setting False leaves both of them untouched.
        ''' </summary>
        Public Property AllowOccurrenceOverrides() As Boolean
            Get
                Return _AllowOccurrenceOverrides
            End Get
            Set(ByVal value As Boolean)
                _AllowOccurrenceOverrides = value
                If _AllowOccurrenceOverrides Then
                    _FollowOccurrences = False
                    _VisitEachNode = True
                End If
            End Set
        End Property

        Private _EnableOccurrenceUserProperties As Boolean = False
        ''' <summary>
        ''' Turning this on has the same side effects as AllowOccurrenceOverrides: following
        ''' occurrences off and every node visited.
        ''' </summary>
        Public Property EnableOccurrenceUserProperties() As Boolean
            Get
                Return _EnableOccurrenceUserProperties
            End Get
            Set(ByVal value As Boolean)
                _EnableOccurrenceUserProperties = value
                If _EnableOccurrenceUserProperties Then
                    _FollowOccurrences = False
                    _VisitEachNode = True
                End If
            End Set
        End Property

        Private _EnableUserDefinedQuantity As Boolean = False
        ''' <summary>
        ''' Turning this on also switches FollowOccurrences off and forces VisitEachNode True, since
        ''' the backing fields are written directly.
        ''' </summary>
        Public Property EnableUserDefinedQuantity() As Boolean
            Get
                Return _EnableUserDefinedQuantity
            End Get
            Set(value As Boolean)
                _EnableUserDefinedQuantity = value
                If _EnableUserDefinedQuantity Then
                    _FollowOccurrences = False
                    _VisitEachNode = True
                End If
            End Set
        End Property

        Private _CollectSEDocuments As Boolean = False
        Public Property CollectSEDocuments() As Boolean
            Get
                Return _CollectSEDocuments
            End Get
            Set(value As Boolean)
                _CollectSEDocuments = value
            End Set
        End Property

        Private _MaximumAssemblyLevel As Integer = 0
        Public Property MaximumAssemblyLevel As Integer
            Get
                Return _MaximumAssemblyLevel
            End Get
            Set(value As Integer)
                _MaximumAssemblyLevel = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Tests the conditions in a fixed order and returns the message of the first one hit, or
        ''' an empty string when all pass. Example: AllowOccurrenceOverrides with SEVersion 105
        ''' returns the version message, even when VisitEachNode is also False.
        ''' </summary>
        Friend Function Validate() As String
            Dim result As String = ""

            If Me.FollowOccurrences And Me.AllowOccurrenceOverrides Then
                Return "'FollowOccurrences' must be false if 'AllowOccurrenceOverrides' are demanded."
            ElseIf Me.FollowOccurrences And Me.EnableOccurrenceUserProperties Then
                Return "'FollowOccurrences' must be false if 'EnableOccurrenceUserProperties' are demanded."
            ElseIf Me.FollowOccurrences And Me.EnableUserDefinedQuantity Then
                Return "'FollowOccurrences' must be false if 'EnableUserDefinedQuantity' are demanded."
            ElseIf Me.AllowOccurrenceOverrides And (Me.SEVersion > 0 And Me.SEVersion < 109) Then
                Return String.Format("'AllowOccurrenceOverrides' not supported in SE Version {0}.", Me.SEVersion)
            ElseIf Me.AllowOccurrenceOverrides And Not Me.VisitEachNode Then
                Return "'VisitEachNode' must be true if 'AllowOccurrenceOverrides' are demanded."
            ElseIf Me.EnableOccurrenceUserProperties And (Me.SEVersion > 0 And Me.SEVersion < 109) Then
                Return String.Format("'EnableOccurrenceUserProperties' not supported in SE Version {0}.", Me.SEVersion)
            ElseIf Me.EnableOccurrenceUserProperties And Not Me.VisitEachNode Then
                Return "'VisitEachNode' must be true if 'EnableOccurrenceUserProperties' are demanded."
            ElseIf Me.EnableBomExclusions And Not Me.VisitEachNode Then
                Return "'VisitEachNode' must be true if 'EnableBomExclusions' are demanded."
            ElseIf Me.EnableUserDefinedQuantity And Not Me.VisitEachNode Then
                Return "'VisitEachNode' must be true if 'EnableUserDefinedQuantity' are demanded."
            End If
            Return result
        End Function

        Public Enum EParseMode
            ParseUniqueAssembliesTopDown
            ParseUniqueAssembliesBottomUp
        End Enum
    End Class

    ''' <summary>
    ''' Collects the results of one parse; StartSummary has to run first so that the counters, top
    ''' references and unique lists start empty.
    ''' </summary>
    Friend Class AssemblyParserSummary

#Region "Properties"

        ''' <summary>
        ''' Starts True and is set back to True by StartSummary; nothing in this class sets it
        ''' False.
        ''' </summary>
        Private _AllLevelsParsed As Boolean = True
        Public Property AllLevelsParsed As Boolean
            Get
                Return _AllLevelsParsed
            End Get
            Set(value As Boolean)
                _AllLevelsParsed = value
            End Set
        End Property

        Public ReadOnly Property MaximalLevelCount As Integer
            Get
                Return _MaxLevelCount
            End Get
        End Property

        Public ReadOnly Property TopDocument As OccurrenceDocumentInfo
            Get
                Return _TopDocument
            End Get
        End Property

        Public ReadOnly Property TopNode As OccurrenceNodeInfo
            Get
                Return _TopNode
            End Get
        End Property

        ''' <summary>
        ''' Keyed by string and cleared by StartSummary.
        ''' </summary>
        Public Property DocumentInfos As Dictionary(Of String, OccurrenceDocumentInfo) = New Dictionary(Of String, OccurrenceDocumentInfo)

        ''' <summary>
        ''' UniqueAsmFileNames and UniqueAsmNodes are appended together by AddUniqueAssemblyNode, so
        ''' index n of one matches index n of the other.
        ''' </summary>
        Public Property UniqueAsmFileNames As List(Of String) = New List(Of String)

        Public Property UniqueAsmNodes As List(Of OccurrenceNodeInfo) = New List(Of OccurrenceNodeInfo)

        ''' <summary>
        ''' The two exclusion logs are not cleared by StartSummary, so they keep entries from
        ''' earlier parses on the same instance.
        ''' </summary>
        Public Property ExcludedOccurrences As List(Of String) = New List(Of String)

        Public Property ExcludedSubStructures As List(Of String) = New List(Of String)

#End Region

        Private _MaxLevelCount As Integer = 0
        Private _TopDocument As OccurrenceDocumentInfo = Nothing
        Private _TopNode As OccurrenceNodeInfo = Nothing

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Also resets the top document's statistics when one is given; a Nothing top document is
        ''' simply stored.
        ''' </summary>
        Public Sub StartSummary(topDocument As OccurrenceDocumentInfo, topNode As OccurrenceNodeInfo)
            _TopDocument = topDocument
            _TopNode = topNode
            _MaxLevelCount = 0
            _AllLevelsParsed = True
            If topDocument IsNot Nothing Then
                topDocument.ResetStatistics()
            End If
            DocumentInfos.Clear()
            UniqueAsmFileNames.Clear()
            UniqueAsmNodes.Clear()
        End Sub

        ''' <summary>
        ''' Keeps the running maximum; for example, levels 1, 3 and 2 leave it at 3, and a lower or
        ''' equal level changes nothing.
        ''' </summary>
        Public Sub UpdateMaxLevel(currentLevel As Integer)
            If currentLevel > _MaxLevelCount Then _MaxLevelCount = currentLevel
        End Sub

        ''' <summary>
        ''' Deduplicates by the document's FileKey, so the first node seen for a file wins and later
        ''' occurrences of the same file are ignored. Contains is a linear scan of the list.
        ''' </summary>
        Public Sub AddUniqueAssemblyNode(nodeInfo As OccurrenceNodeInfo)
            If nodeInfo Is Nothing Then Return
            If UniqueAsmFileNames.Contains(nodeInfo.OccurrenceDocument.FileKey) Then Return

            UniqueAsmFileNames.Add(nodeInfo.OccurrenceDocument.FileKey)
            UniqueAsmNodes.Add(nodeInfo)
        End Sub

        Public Sub AddExcludedOccurrence(nodeName As String, parent As OccurrenceNodeInfo, excludeMessage As String)
            ' For example, name A, parent path B and message C give "Excluded A in /B (C)".
            ExcludedOccurrences.Add(String.Format("Excluded {0} in /{1} ({2})", nodeName, parent.OccurrencePath, excludeMessage))
        End Sub

        Public Sub AddExcludedSubStructure(nodeName As String, parent As OccurrenceNodeInfo, excludeMessage As String)
            ExcludedSubStructures.Add(String.Format("Excluded children of {0} in /{1} ({2})", nodeName, parent.OccurrencePath, excludeMessage))
        End Sub

    End Class


End Namespace
