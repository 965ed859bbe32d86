' Holds one node of a parsed assembly tree: its path, document info, BOM and drawing flags,
' quantities, position number and selected occurrence-level user properties. The three
' constructors build a node from document info, from a top-level Occurrence or from a
' SubOccurrence. Each child constructor extends its parent's path, so OccurrencePath uniquely
' locates the node. Shared mode flags and the shared list of user property names steer what the
' constructors read, so they must be set before nodes are created. Parents collect children in
' ChildList or ExcludedChildren, and aggregate identical documents in UniqueChildren by Key.
' GetOccObject walks a stored path back to the live SE object.
Imports System.Linq
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeFramework_VALRETIA

Namespace SolidEdge.Model
    Friend Class OccurrenceNodeInfo
        ''' <summary>
        ''' Shared by every node; the constructors look up each listed name as a custom property of
        ''' the occurrence.
        ''' </summary>
        Private Shared _UserOccNames As New List(Of String)

        ''' <summary>
        ''' create new Occurrence Info with unique path to this occurrence
        ''' </summary>
        ''' <param name="OccPath">relative path to occurrence i.e /ABC-01/6.1/689.1</param>
        Public Sub New(ByVal OccDoc As OccurrenceDocumentInfo, ByVal Level As Integer, ByVal OccPath As String)
            _OccDocInfo = OccDoc
            _AsmLevel = Level
            _OccPath = OccPath

            If (OccDoc IsNot Nothing) Then
                _ChildrenCount = OccDoc.ChildrenCount
                _IsAssembly = OccDoc.IsAssembly

                ' The root node takes the document file name as its name and has an empty path, so
                ' child paths start with "/".
                If (Level = 0) Then
                    _OccName = OccDoc.FileName
                    _OccPath = "" 'this is top-most node
                End If
            End If
            ' Every node starts as one occurrence with graphic quantity 1. Child constructors may
            ' overwrite the quantity, and a node with no valid document keeps the 1.
            _OccCount = 1

            ' for simplicity set default quantities to 1. These values will be set later if QNG are enabled in options 
            _QuantityCount = 1

            ' get user defined properties at the occurrence level
            _UserProps = New Dictionary(Of String, String)
        End Sub
        ''' <summary>
        ''' Create new occurrence Info with unique path to this occurrence
        ''' </summary>
        ''' <param name="thisOcc"></param>
        ''' <param name="occDoc"></param>
        ''' <param name="level"></param>
        ''' <param name="parentNode">parent node</param>
        Public Sub New(ByVal thisOcc As Occurrence, ByVal occDoc As OccurrenceDocumentInfo, ByVal level As Integer, ByVal parentNode As OccurrenceNodeInfo)
            ' The path is the parent's path plus "/" and this occurrence's name. For example, a
            ' root path of "" and name "6.1" give "/6.1", and that node's child "689.1" gets
            ' "/6.1/689.1".
            Me.New(occDoc, level, parentNode.OccurrencePath & "/" & thisOcc.Name)
            _OccName = thisOcc.Name
            _IsAssembly = thisOcc.Subassembly
            Me.Visible = thisOcc.Visible
            _OccPath = OccurrencePath
            _Parent = parentNode

            ' Quantities are read only from a valid document and only when occurrence quantities
            ' are enabled. With the mode off, each node counts as exactly 1.
            If (occDoc IsNot Nothing AndAlso occDoc.IsValid) Then
                If (ModeEnableOccUserQuantity) Then
                    If (occDoc.IsNonGraphic) Then
                        ' nongraphic can never have a graphic quantity count
                        _QuantityCount = 0
                        ' Reading the nongraphic values can throw; the flag is already set, so the
                        ' node stays nongraphic with whatever values were read before the failure.
                        Try
                            _QuantityNonGraphic = True
                            If (occDoc.HasNonGraphicQuantity) Then
                                _QuantityValue = thisOcc.NongraphicQuantity
                                _QuantityDescription = thisOcc.NongraphicDescription
                            Else
                                _QuantityDescription = thisOcc.NongraphicDescription
                            End If
                        Catch ex As Exception
                            'may happen if occDoc is deleted/removed from the assembly
                        End Try

                    Else
                        _QuantityCount = thisOcc.Quantity
                    End If
                Else
                    _QuantityCount = 1
                End If
            End If

            _PositionNumber = 0
            ' The position number stays 0 when the mode is off or when reading ItemNumber throws.
            If (ModeEnablePositionNumbers) Then
                Try
                    _PositionNumber = thisOcc.ItemNumber
                Catch ex As Exception
                End Try
            End If

            ' subOcc values
            _IncludeInBom = thisOcc.IncludeInBom
            _ShowHigherLevel = thisOcc.DisplayInSubAssembly
            _DraftShowAsReference = thisOcc.DisplayAsReference
            _DraftShowInViews = thisOcc.DisplayInDrawings
            _IncludeInPhysical = thisOcc.IncludeInPhysicalProperties
            _IncludeInInterference = thisOcc.IncludeInInterference
            ' Stored flags mirror the occurrence's own settings and keep the positive sense
            ' (included, shown, selectable).
            _IsSelectable = thisOcc.Locatable

            ' capture any user properties of this occurrence
            If (ModeEnableOccUserProperties) Then
                ' A value is stored only if it is non-null and differs from the property name
                ' itself. A failed lookup skips that name, and so does a repeated name in the
                ' shared list, because Dictionary.Add throws on a duplicate key inside the Try.
                For Each propname In _UserOccNames
                    Try
                        Dim propvalue As String = ""
                        propvalue = thisOcc.CustomPropertyValue(propname)
                        If (propvalue IsNot Nothing AndAlso propvalue <> propname) Then
                            _UserProps.Add(propname, propvalue)
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If
        End Sub
        Public Sub New(ByVal thisSubOcc As SubOccurrence, ByVal occDoc As OccurrenceDocumentInfo, ByVal level As Integer, ByVal parentNode As OccurrenceNodeInfo)
            ' Builds the path the same way as the Occurrence constructor, but the assembly flag
            ' comes only from the document info, since the sub-occurrence does not set it.
            Me.New(occDoc, level, parentNode.OccurrencePath & "/" & thisSubOcc.Name)

            _OccName = thisSubOcc.Name
            Me.Visible = thisSubOcc.Visible
            _OccPath = OccurrencePath
            _Parent = parentNode

            If (occDoc IsNot Nothing AndAlso occDoc.IsValid) Then
                If (ModeEnableOccUserQuantity) Then
                    ' quantity
                    If (occDoc.IsNonGraphic) Then
                        ' nongraphic can never have a graphic quantity count
                        _QuantityCount = 0
                        Try
                            _QuantityNonGraphic = True
                            If (occDoc.HasNonGraphicQuantity) Then
                                ' Quantity values of a sub-occurrence are read through its
                                ' Occurrence view.
                                _QuantityValue = thisSubOcc.ThisAsOccurrence.NongraphicQuantity
                                _QuantityDescription = thisSubOcc.ThisAsOccurrence.NongraphicDescription
                            Else
                                _QuantityDescription = thisSubOcc.ThisAsOccurrence.NongraphicDescription
                            End If
                        Catch ex As Exception
                            'may happen if occDoc is deleted/removed from the assembly
                        End Try

                    Else
                        _QuantityCount = thisSubOcc.ThisAsOccurrence.Quantity
                    End If
                Else
                    _QuantityCount = 1
                End If
            End If

            ' subOcc values
            _IncludeInBom = Not thisSubOcc.ExcludeFromReports
            _ShowHigherLevel = Not thisSubOcc.HideInSubassembly
            _DraftShowAsReference = thisSubOcc.DisplayAsDraftReference
            _DraftShowInViews = Not thisSubOcc.HideInDrawing
            _IncludeInPhysical = Not thisSubOcc.ExcludeFromPhysicalProperties
            _IncludeInInterference = Not thisSubOcc.ExcludeFromInterference
            _IsSelectable = thisSubOcc.Locatable

            If (ModeEnablePositionNumbers) Then
                _PositionNumber = 0
                Try
                    _PositionNumber = thisSubOcc.ItemNumber
                Catch ex As Exception
                End Try
            End If

            ' extract user properties
            If (ModeEnableOccUserProperties) Then
                For Each propname In _UserOccNames
                    Try
                        Dim propvalue As String = ""
                        propvalue = thisSubOcc.CustomPropertyValue(propname)
                        If (propvalue IsNot Nothing AndAlso propvalue <> propname) Then
                            _UserProps.Add(propname, propvalue)
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If
        End Sub
        ''' <summary>
        ''' These mode flags are shared by all nodes and read inside the constructors; changing them
        ''' affects only nodes built afterwards.
        ''' </summary>
        Public Shared Property ModeEnablePositionNumbers As Boolean
        Public Shared Property ModeEnableOccUserProperties As Boolean = False
        Friend Shared Property ModeEnableOccUserQuantity As Boolean = False
        Friend Shared Property UserOccNames As List(Of String)
            Get
                Return OccurrenceNodeInfo._UserOccNames
            End Get
            Set(value As List(Of String))
                ' Replaces the shared list outright; every later node reads the new list.
                OccurrenceNodeInfo._UserOccNames = value
            End Set
        End Property

        Private _ChildrenCount As Integer ' for speed only
        Public ReadOnly Property ChildrenCount As Integer
            Get
                Return _ChildrenCount
            End Get
        End Property
        ''' <summary>
        ''' A string that identifies this occurrence by its source document
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Key As String
            Get
                If (_OccDocInfo Is Nothing) Then Return ""
                ' The key is the hash code of the document's file key as text. Nodes of the same
                ' source document share a Key, which is what UniqueChildren groups by, and a node
                ' without a document gets "".
                Return _OccDocInfo.FileKey.GetHashCode.ToString()
            End Get
        End Property

        Private _ChildList As New List(Of OccurrenceNodeInfo)
        Public ReadOnly Property ChildList As List(Of OccurrenceNodeInfo)
            Get
                Return _ChildList
            End Get
        End Property
        Private _OccCount As Integer
        ''' <summary>
        ''' Number of occurrences of this component. This is not the quantity.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>Increased by one every time an occurrence is defined.</remarks>
        Public ReadOnly Property OccurrenceCount As Integer
            Get
                Return _OccCount
            End Get
        End Property
        Public Property UniqueChildren As New Dictionary(Of String, OccurrenceNodeInfo)
        Public ReadOnly Property AssemblyChildren As List(Of OccurrenceNodeInfo)
            Get
                ' Builds a new filtered list on each call, so adding to the result does not change
                ' ChildList.
                Return ChildList.Where(Function(o) o.IsAssembly).ToList
            End Get
        End Property
        Public Property ExcludedChildren As New List(Of OccurrenceNodeInfo)
        Public Property Parent As OccurrenceNodeInfo = Nothing

        Private _Visible As Boolean
        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(ByVal Value As Boolean)
                _Visible = Value
            End Set
        End Property

        Private _OccDocInfo As OccurrenceDocumentInfo = Nothing
        Public ReadOnly Property OccurrenceDocument As OccurrenceDocumentInfo
            Get
                Return _OccDocInfo
            End Get
        End Property
        Private _OccName As String
        Public ReadOnly Property Name As String
            Get
                Return _OccName
            End Get
        End Property

        Private _IsAssembly As Boolean = False
        ''' <summary>
        ''' Returns True if this occurrence is an assembly.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsAssembly As Boolean
            Get
                Return _IsAssembly
            End Get
        End Property

        Private _AsmLevel As Integer = 0
        Public ReadOnly Property AsmLevel As Integer
            Get
                Return _AsmLevel
            End Get
        End Property

        Private _OccPath As String = ""
        ''' <summary>
        ''' Full reference path to this occurrence. Top-most node is empty.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>Format is /Name/Name/Name. Top-most node is blank: '' and the leading slash denotes it's the root node.</remarks>
        Public ReadOnly Property OccurrencePath As String
            Get
                Return _OccPath
            End Get
        End Property

        ' ===========================
        ' Occurrence Properties 
        ' ===========================
        Private _IncludeInBom As Boolean = True
        Public ReadOnly Property IncludeInBom As Boolean
            Get
                Return _IncludeInBom
            End Get
        End Property
        Private _ShowHigherLevel As Boolean = True
        Public ReadOnly Property ShowHigherLevel As Boolean
            Get
                Return _ShowHigherLevel
            End Get
        End Property
        Private _DraftShowAsReference As Boolean = False
        Public ReadOnly Property DraftShowAsReference As Boolean
            Get
                Return _DraftShowAsReference
            End Get
        End Property
        Private _DraftShowInViews As Boolean = True
        Public ReadOnly Property DraftShowInViews As Boolean
            Get
                Return _DraftShowInViews
            End Get
        End Property
        Private _IncludeInPhysical As Boolean = True
        Public ReadOnly Property IncludeInPhysical As Boolean
            Get
                Return _IncludeInPhysical
            End Get
        End Property
        Private _IncludeInInterference As Boolean = True
        Public ReadOnly Property IncludeInInterference As Boolean
            Get
                Return _IncludeInInterference
            End Get
        End Property
        Private _IsSelectable As Boolean = True
        ''' <summary>
        ''' This occurrence can be selected (i.e highlighted) in SE.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>Same as the Locatable property.</remarks>
        Public ReadOnly Property IsSelectable As Boolean
            Get
                Return _IsSelectable
            End Get
        End Property

        Private _UserProps As Dictionary(Of String, String) 'Key=UserPropName, Value=PropValue
        Public ReadOnly Property UserOccValues As Dictionary(Of String, String)
            Get
                Return _UserProps
            End Get
        End Property

        ' ===========================
        ' Quantity Properties 
        ' ===========================
        Private _QuantityCount As Integer ' Based on number of occurrence documents
        Public ReadOnly Property QuantityCount As Integer
            Get
                Return _QuantityCount
            End Get
        End Property
        Private _QuantityNonGraphic As Boolean = False
        Public ReadOnly Property QuantityNonGraphic As Boolean
            Get
                Return _QuantityNonGraphic
            End Get
        End Property
        Private _QuantityDescription As String = ""
        Public ReadOnly Property QuantityDescription As String
            Get
                Return _QuantityDescription
            End Get
        End Property
        Private _QuantityValue As Double = 0 ' Based on the nongraphic occurrence level quantity
        ''' <summary>
        ''' For a nongraphic node (QuantityCount 0) this returns the stored nongraphic quantity;
        ''' otherwise it returns the graphic count, e.g. 3 gives 3.0.
        ''' </summary>
        Public Property QuantityValue As Double
            Get
                If (Me.QuantityCount = 0) Then
                    Return _QuantityValue
                End If

                Return _QuantityCount
            End Get
            Set(ByVal Value As Double)
                ' Setting adds the given value to the stored nongraphic quantity instead of
                ' replacing it.
                _QuantityValue += Value
            End Set
        End Property
        ''' <summary>
        ''' Adds the quantity from the incoming occurrence to this one.
        ''' </summary>
        ''' <param name="NextOcc"></param>
        ''' <remarks></remarks>
        Public Sub AddQuantity(ByVal NextOcc As OccurrenceNodeInfo)
            ' With occurrence quantities on, a nongraphic document adds the incoming nongraphic
            ' quantity, but only if it has one, and a graphic one adds the incoming count. For
            ' example, 2 plus an incoming count of 3 gives 5. With the mode off, each merge counts
            ' as one more.
            If (ModeEnableOccUserQuantity) Then
                ' add an occurrence at this level
                If (OccurrenceDocument IsNot Nothing AndAlso OccurrenceDocument.IsNonGraphic) Then
                    ' nongraphic can never have a graphic quantity count
                    If (OccurrenceDocument.HasNonGraphicQuantity) Then
                        _QuantityValue += NextOcc.QuantityValue
                    End If
                Else
                    _QuantityCount += NextOcc.QuantityCount
                End If
            Else
                _QuantityCount += 1
            End If
        End Sub

        Private _PositionNumber As Integer
        Public ReadOnly Property PositionNumber As Integer
            Get
                Return _PositionNumber
            End Get
        End Property

        ''' <summary>
        ''' Splits off the first path segment and finds that top-level occurrence by name, then
        ''' hands the rest of the path to the sub-occurrence walk. Any failure is swallowed, so the
        ''' result may be the top-level Occurrence, a SubOccurrence or Nothing.
        ''' </summary>
        Public Function GetOccObject(AsmDoc As AssemblyDocument) As Object
            Dim refPathNew = ""
            Dim occKey = SplitRefPath(_OccPath, refPathNew)
            Dim occs As Occurrences = Nothing
            Dim occ As Occurrence = Nothing
            Try
                occs = AsmDoc.Occurrences
                occ = GetOcc(occs, occKey)
                If (refPathNew <> "") Then
                    Return GetSubOccByPath(occ, refPathNew)
                End If
            Catch ex As Exception
            End Try
            Return occ
        End Function
        ''' <summary>
        ''' Resolves one segment per call and recurses on the remainder until it is empty. A missing
        ''' segment gives Nothing, and the next access on it throws inside the Try, so the walk ends
        ''' with Nothing.
        ''' </summary>
        Private Function GetSubOccByPath(Occ As Occurrence, RefPath As String) As SubOccurrence
            Dim refPathNew = ""
            Dim occKey = SplitRefPath(RefPath, refPathNew)
            Dim occs As SubOccurrences = Nothing
            Dim subOcc As SubOccurrence = Nothing
            Try
                occs = Occ.SubOccurrences
                subOcc = GetSubOcc(occs, occKey)
                If (refPathNew <> "") Then
                    Return GetSubOccByPath(subOcc, refPathNew)
                End If
            Catch ex As Exception
            End Try
            Return subOcc
        End Function
        Private Function GetSubOccByPath(SubOcc As SubOccurrence, RefPath As String) As SubOccurrence
            Dim refPathNew = ""
            Dim occs As SubOccurrences = Nothing
            Dim occ As SubOccurrence = Nothing
            Try
                occs = SubOcc.SubOccurrences
                occ = GetSubOcc(occs, SplitRefPath(RefPath, refPathNew))
                If (refPathNew <> "") Then
                    Return GetSubOccByPath(occ, refPathNew)
                End If
            Catch ex As Exception
            End Try
            Return occ
        End Function

        ''' <summary>
        ''' Strips one leading "/" and returns the first segment, placing the rest (with its leading
        ''' slash) in refPathNew. For "/6.1/689.1": i=1 and index=4, so refPathNew is "/689.1" and
        ''' "6.1" is returned. For "/689.1" no further slash is found, so "689.1" is returned and
        ''' refPathNew is "".
        ''' </summary>
        Private Function SplitRefPath(ByVal refPath As String, ByRef refPathNew As String) As String

            Dim i As Integer = 0
            refPathNew = ""
            If (refPath.StartsWith("/")) Then
                i = 1
            End If
            Dim index = refPath.IndexOf("/"c, i)
            If (index > 0) Then
                refPathNew = refPath.Substring(index)
                Return refPath.Substring(i, index - 1)
            Else
                Return refPath.Substring(i)
            End If
        End Function
        ''' <summary>
        ''' Linear search by name that returns the first match, or Nothing if no occurrence has that
        ''' name.
        ''' </summary>
        Private Function GetOcc(Occs As Occurrences, OccName As String) As Occurrence

            For Each occ As Occurrence In Occs
                If (occ.Name() = OccName) Then Return occ
            Next
            Return Nothing
        End Function
        Private Function GetSubOcc(Occs As SubOccurrences, OccName As String) As SubOccurrence

            For Each occ As SubOccurrence In Occs
                If (occ.Name() = OccName) Then Return occ
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' MemberwiseClone is shallow: the copy gets its own counters and flags but shares
        ''' ChildList, UniqueChildren, ExcludedChildren and the user property dictionary with the
        ''' original.
        ''' </summary>
        Public Function Clone() As OccurrenceNodeInfo
            Return Me.MemberwiseClone()
        End Function
        Public Sub AddChildNode(nodeInfo As OccurrenceNodeInfo, includeInBOM As Boolean, parserOptions As AssemblyParserOptions)
            ' Children are only recorded when the options ask to visit each node; otherwise this
            ' does nothing.
            If Not parserOptions.VisitEachNode Then Exit Sub

            If (includeInBOM) Then
                ChildList.Add(nodeInfo)
            Else
                ExcludedChildren.Add(nodeInfo)
            End If
        End Sub

        Public Sub UpdateChildNodeCount(nodeInfo As OccurrenceNodeInfo, includeInBOM As Boolean, parserOptions As AssemblyParserOptions)
            ' The first node for a Key is stored as a clone, so later count and quantity updates
            ' do not touch the node kept in ChildList. For example, three instances of one part
            ' with the quantity mode off end with OccurrenceCount 3 and QuantityCount 3.
            If (UniqueChildren.ContainsKey(nodeInfo.Key)) Then
                UniqueChildren(nodeInfo.Key).AddOccCount()
                UniqueChildren(nodeInfo.Key).AddQuantity(nodeInfo)
            Else
                UniqueChildren.Add(nodeInfo.Key, nodeInfo.Clone())

            End If
        End Sub

        Public Sub AddOccCount()
            _OccCount += 1
        End Sub

        ''' <summary>
        ''' Produces text such as "L2-&gt;689.1(#=3, Q=3)". Nongraphic nodes show "QNG=" with value
        ''' and description, or "NG=" with only the description.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim qtyText As String
            If (Me.QuantityNonGraphic) Then
                If (OccurrenceDocument.HasNonGraphicQuantity) Then
                    qtyText = String.Format("QNG={0}{1}", QuantityValue, QuantityDescription)
                Else
                    qtyText = String.Format("NG='{0}'", QuantityDescription)
                End If
            Else
                qtyText = String.Format("Q={0}", QuantityCount)
            End If
            Return "L" & AsmLevel.ToString() & "->" & _OccName & "(#=" & OccurrenceCount.ToString() & ", " & qtyText & ")"
        End Function
    End Class
    Public Class OccUserProperty
        Public Property Name As String
        Public Property Behavior As String
        Public Property Description As String
        ''' <summary>
        ''' Reads the property's named items by one-based index and matches their upper-cased names.
        ''' Only NAME, DESCRIPTION and PROPERTYBEHAVIOR are kept, case-insensitively; other items
        ''' are ignored.
        ''' </summary>
        Public Sub New(ByVal SEAProp As AssemblyProperty)
            Dim key As String
            Dim value As String
            For i = 1 To SEAProp.Count
                key = SEAProp.GetNameByIndex(i).ToUpper()
                value = SEAProp.GetItemValue(SEAProp.GetNameByIndex(i)).ToString()
                SEAProp.GetItemType(SEAProp.GetNameByIndex(i))
                Select Case key
                    Case "NAME"
                        Me.Name = value
                    Case "DESCRIPTION"
                        Me.Description = value
                    Case "PROPERTYBEHAVIOR"
                        Me.Behavior = value
                End Select

            Next
        End Sub

    End Class

End Namespace
