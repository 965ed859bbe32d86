Imports SolidEdgeAssembly_VALRETIA

Namespace SolidEdge.Model

    ''' <summary>
    ''' Keeps unique and total assembly and leaf occurrence counts for one parse. StartStatistics
    ''' resets them, and totals stay at -1 when each node is not visited.
    ''' </summary>
    Friend Class AssemblyParserSummaryExtended

        Private _AsmUniqueOccCount As Integer = 0
        Private _LeafUniqueOccCount As Integer = 0
        Private _AsmTotalOccCount As Integer = 0
        Private _LeafTotalOccCount As Integer = 0

        Public ReadOnly Property AsmUniqueOccCount As Integer
            Get
                Return _AsmUniqueOccCount
            End Get
        End Property

        Public ReadOnly Property LeafUniqueOccCount As Integer
            Get
                Return _LeafUniqueOccCount
            End Get
        End Property

        Public ReadOnly Property AsmTotalOccCount As Integer
            Get
                Return _AsmTotalOccCount
            End Get
        End Property

        Public ReadOnly Property LeafTotalOccCount As Integer
            Get
                Return _LeafTotalOccCount
            End Get
        End Property

        ''' <summary>
        ''' Call before walking the tree. Without visiting each node, repeat occurrences are never
        ''' seen, so the totals get -1 to mark them as not counted.
        ''' </summary>
        Public Sub StartStatistics(ByVal visitEachNode As Boolean)

            _AsmUniqueOccCount = 0
            _LeafUniqueOccCount = 0

            If visitEachNode = True Then
                _AsmTotalOccCount = 0
                _LeafTotalOccCount = 0
            Else
                ' if not viewEachNode then we can not easily count the total number of nodes
                ' ignore
                _AsmTotalOccCount = -1
                _LeafTotalOccCount = -1
            End If

        End Sub

        ''' <summary>
        ''' A Nothing DocInfo counts nothing, not even the unique count. The per-document
        ''' TotalOccCount grows for a repeat only when visiting each node, so otherwise it stays at
        ''' 1 per document.
        ''' </summary>
        Public Sub IncrementAssemblyNodeCount(ByVal DocInfo As OccurrenceDocumentInfo,
                                        ByVal NewNodeFound As Boolean,
                                        ByVal VisitEachNode As Boolean)

            ' do we have doc info
            If DocInfo Is Nothing Then
                Exit Sub
            End If

            If NewNodeFound = True Then
                ' we have found a new occurrence of this document, increment unique count
                IncrementUniqueNodeCount(True)
                ' and total list
                DocInfo.TotalOccCount += 1
            ElseIf VisitEachNode = True Then
                ' we have a known occurrence of this document, add to total count list if required
                DocInfo.TotalOccCount += 1
            End If

        End Sub

        ''' <summary>
        ''' Same rules as the assembly version, but the unique count goes to the leaf counter.
        ''' </summary>
        Public Sub IncrementLeafNodeCount(ByVal DocInfo As OccurrenceDocumentInfo,
                                        ByVal NewNodeFound As Boolean,
                                        ByVal VisitEachNode As Boolean)

            ' do we have doc info
            If DocInfo Is Nothing Then
                Exit Sub
            End If

            If NewNodeFound = True Then
                ' we have found a new occurrence of this document, increment unique count
                IncrementUniqueNodeCount(False)
                ' and total list
                DocInfo.TotalOccCount += 1
            ElseIf VisitEachNode = True Then
                ' we have a known occurrence of this document, add to total count list if required
                DocInfo.TotalOccCount += 1
            End If

        End Sub

        ''' <summary>
        ''' DocInfo and parserOptions must not be Nothing; only NodeInfo is checked. Quantities are
        ''' summed only when visiting each node, because repeats are seen only then.
        ''' </summary>
        Public Sub IncrementQuantityCount(ByVal DocInfo As OccurrenceDocumentInfo, ByVal NodeInfo As OccurrenceNodeInfo, ByVal parserOptions As AssemblyParserOptions)

            ' do we have the NodeInfo 
            If (NodeInfo Is Nothing) Then Exit Sub

            If parserOptions.VisitEachNode = False Then Exit Sub

            ' Nodes left out of the BOM add no quantity when exclusions are on.
            If parserOptions.EnableBomExclusions = True And NodeInfo.IncludeInBom = False Then
                ' we are doing BOM exclusions but don't want to count this one
            Else
                ' normal count
                If DocInfo.IsNonGraphic = True Then
                    ' add the quantity value
                    If DocInfo.HasNonGraphicQuantity Then
                        DocInfo.TotalQuantityValue += NodeInfo.QuantityValue
                    End If
                    ' This is overwritten on every counted node, so the last one wins. It is set
                    ' even when the document has no non-graphic quantity.
                    DocInfo.QuantityDescription = NodeInfo.QuantityDescription
                Else
                    ' Graphic documents sum per-node counts, e.g. nodes with QuantityCount 2 and 3
                    ' give 5.
                    DocInfo.TotalQuantityCount += NodeInfo.QuantityCount
                End If
            End If

        End Sub

        ''' <summary>
        ''' The node-count methods above never call this. The caller must call it for the
        ''' class-level totals.
        ''' </summary>
        Public Sub IncrementTotalCount(ByVal IsAssembly As Boolean)

            If IsAssembly Then
                _AsmTotalOccCount += 1
            Else
                _LeafTotalOccCount += 1
            End If

        End Sub

        Public Sub IncrementUniqueNodeCount(ByVal IsAssembly As Boolean)

            If IsAssembly Then
                _AsmUniqueOccCount += 1
            Else
                _LeafUniqueOccCount += 1
            End If

        End Sub

    End Class

End Namespace
