Imports System.Runtime.InteropServices
Imports SEA = SolidEdgeAssembly_VALRETIA
Namespace SolidEdge.Model
 ''' <summary>
''' Class to hold occurrence information for one node of an assembly hierarchy or one item within a BOM document
''' </summary>
''' <remarks></remarks>
Friend Class OccurrenceNodeInfo
    ''' <summary>
    ''' These flags are shared by every instance and read only in the child constructors. They must
    ''' be set before parsing starts; changing them later does not alter nodes already built.
    ''' </summary>
    Private Shared _ModeEnablePositionNumbers As Boolean
    Private Shared _ModeEnableOccUserProperties As Boolean = False
    Private Shared _ModeEnableOccUserQuantity As Boolean = False
    'User Occurrence properties to include in the assembly parsing
    Private Shared _UserOccNames As New List(Of String)
    'Children count parsed from the OccurrenceDocumentFile, i.e. does this child also have children assemblies
    Private _ChildrenCount As Integer
    'A flat list of any assembly child assemblies to browse
    Private _ChildList As New List(Of OccurrenceNodeInfo)
    'Occurrence count
    Private _OccCount As Integer
    'Key is the assembly filepath; a dictionary to hold a unique list of assembly children
    Private _UniqueChildren As New Dictionary(Of String, OccurrenceNodeInfo)
    'Occurrences to exclude
    Private _ExcludedChildren As List(Of OccurrenceNodeInfo) = New List(Of OccurrenceNodeInfo)
    'Parent occurrence, Nothing for the top assembly
    Private _Parent As OccurrenceNodeInfo = Nothing
    'Is this occurrence shown (otherwise it is not relevant to count)
    Private _Visible As Boolean
    'Custom variable to hold information on the document file for this node
    Private _OccDocInfo As OccurrenceDocumentInfo = Nothing
    'Name for the root occurrence is the document file name
    Private _OccName As String
    Private _IsAssembly As Boolean = False
    Private _AsmLevel As Integer = 0
    'This occurrence path includes the entire path into the assembly Siblings/Sibling/Occurrence
    Private _OccPath As String = ""

    ''' <summary>
    ''' These defaults are what the root node keeps, since it has no occurrence to read flags from.
    ''' Both child constructors overwrite every one of them.
    ''' </summary>
    Private _IncludeInBom As Boolean = True
    Private _ShowHigherLevel As Boolean = True
    Private _DraftShowAsReference As Boolean = False
    Private _DraftShowInViews As Boolean = True
    Private _IncludeInPhysical As Boolean = True
    Private _IncludeInInterference As Boolean = True
    Private _IsSelectable As Boolean = True
    'User properties and values
    Private _UserProps As Dictionary(Of String, String)
    'Quantity
    Private _QuantityCount As Integer
    ''' <summary>
    ''' _QuantityValue is only returned by QuantityValue while _QuantityCount is 0, i.e. for
    ''' non-graphic items.
    ''' </summary>
    Private _QuantityNonGraphic As Boolean = False
    Private _QuantityDescription As String = ""
    Private _QuantityValue As Double = 0
    Private _PositionNumber As Integer

    ''' <summary>
    ''' Create an OccurrenceNodeInfo object to represent the main assembly node OccurrenceDocumentInfo
    ''' </summary>
    ''' <param name="OccDoc">The assembly node OccurrenceDocumentInfo</param>
    ''' <param name="Level">The asembly level</param>
    ''' <param name="OccPath">Fully qualified path here the same as the occurrence path</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal OccDoc As OccurrenceDocumentInfo, ByVal Level As Integer, ByVal OccPath As String)
        ' Both child constructors chain to this one, then overwrite name, path, parent and
        ' quantity from the occurrence.
        _OccDocInfo = OccDoc
        _AsmLevel = Level
        'This may not be the same as the occurrence path, which points to this document reference, i.e. in the main or in some 
        'sub-assembly
        _OccPath = OccPath

        'Get Assembly type specific information ... a part file doe shave these values set to false
        '  Both SE parts and assemblies can have children. A part used by an assembly can have children
        '  An assembly used by another assembly can have chilren
        If Not OccDoc Is Nothing Then
            ' When OccDoc is Nothing, ChildrenCount stays 0 and IsAssembly stays False.
            _ChildrenCount = OccDoc.ChildrenCount
            _IsAssembly = OccDoc.IsAssembly
            ' Only the root (level 0) takes the file name and gets an empty path. Child paths are
            ' then parent path + "/" + name, e.g. "" -> "/Frame:1" -> "/Frame:1/Bolt:2". This only
            ' happens when OccDoc is not Nothing.
            If Level = 0 Then
                'The top level assembly will always have the same name as the document
                _OccName = OccDoc.FileName
                'This is a special case
                _OccPath = ""
            End If
        End If

        'And if a top level assembly then the name for the item is always
        'the same as the FileName of OccDoc

        'Occcurrence counts
        _OccCount = 1
        ' A node counts as one by default. Children whose document is Nothing or not valid keep
        ' this 1.
        _QuantityCount = 1

        'User Properties
        _UserProps = New Dictionary(Of String, String)
    End Sub

    ''' <summary>
    ''' Create an OccurrenceNodeInfo object to hold information about a child node, child assembly
    ''' </summary>
    ''' <param name="thisOcc">The child assembly node occurrence</param>
    ''' <param name="occDoc">The child assembly node OccurrenceDocumentInfo</param>
    ''' <param name="level">The assembly level</param>
    ''' <param name="parent">The assembly node that this child assembly occurs underneath</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal thisOcc As SEA.Occurrence, ByVal occDoc As OccurrenceDocumentInfo, ByVal level As Integer, ByVal parent As OccurrenceNodeInfo)
        'Set common variables
        Me.New(occDoc, level, parent.OccurrencePath & "/" & thisOcc.Name)

        'And this class variables
        _OccName = thisOcc.Name
        ' This overrides the value taken from the document by the base constructor. The
        ' SubOccurrence constructor does not, so there the document's value stands.
        _IsAssembly = thisOcc.Subassembly
        Me.Visible = thisOcc.Visible
        _OccPath = OccurrencePath
        _Parent = parent

        'Include this code as Occurrence.Quantity and Occurrence.NongraphicQuantity has consistently shown problems with the interop
        If Not occDoc Is Nothing Then
            ' This is skipped when occDoc is Nothing or invalid, leaving _QuantityCount at 1 from
            ' the base constructor.
            If occDoc.IsValid Then
                If (OccurrenceNodeInfo.ModeEnableOccUserQuantity) Then
                    If occDoc.IsNonGraphic Then
                        ' A count of 0 is what makes QuantityValue return the non-graphic amount
                        ' instead of the count.
                        _QuantityCount = 0
                        Try
                            ' This is set before the interop reads, so the node stays marked
                            ' non-graphic even if those reads throw. The exception is swallowed
                            ' and value and description keep their defaults.
                            _QuantityNonGraphic = True
                            'Use the volume quanity information if set
                            If occDoc.HasNonGraphicQuantity Then
                                _QuantityValue = thisOcc.NongraphicQuantity
                                _QuantityDescription = thisOcc.NongraphicDescription
                            Else
                                _QuantityDescription = thisOcc.NongraphicDescription
                            End If
                        Catch e As Exception
                        End Try
                    Else
                        ' Graphic occurrences take Quantity from the occurrence instead of the
                        ' default 1.
                        _QuantityCount = thisOcc.Quantity
                    End If
                Else
                    ' With user quantities off, every valid occurrence counts as one.
                    _QuantityCount = 1
                End If
            End If
        End If

        'Position number
        _PositionNumber = 0
        ' The position number stays 0 when the mode is off or ItemNumber throws.
        If OccurrenceNodeInfo.ModeEnablePositionNumbers Then
            'Handle the case where the Occurrence does not have a ItemNumber defined
            Try
                _PositionNumber = thisOcc.ItemNumber
            Catch ex As Exception
            End Try
        End If

        ' These are copied straight from the occurrence. The SubOccurrence constructor maps
        ' inverse exclude/hide properties onto the same fields.
        _IncludeInBom = thisOcc.IncludeInBom
        _ShowHigherLevel = thisOcc.DisplayInSubAssembly
        _DraftShowAsReference = thisOcc.DisplayAsReference
        _DraftShowInViews = thisOcc.DisplayInDrawings
        _IncludeInPhysical = thisOcc.IncludeInPhysicalProperties
        _IncludeInInterference = thisOcc.IncludeInInterference
        _IsSelectable = thisOcc.Locatable

        'User Occurrence properties
        If OccurrenceNodeInfo.ModeEnableOccUserProperties Then
            Dim value As String
            ' Duplicate names in UserOccNames make Add throw; the catch keeps the first value.
            ' Nothing values are not stored, so UserOccValues holds only names that produced a
            ' value.
            For Each OccUserProp As String In _UserOccNames
                Try
                    value = ""
                    value = thisOcc.CustomPropertyValue(OccUserProp)
                    If Not value Is Nothing Then
                        ' A value equal to the property name itself is not stored.
                        If value <> OccUserProp Then
                            _UserProps.Add(OccUserProp, value)
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Create an OccurrenceNodeInfo object to hold information about a child node, child assembly
    ''' </summary>
    ''' <param name="thisSubOcc">The child part node sub-occurrence</param>
    ''' <param name="occDoc">The child assembly node OccurrenceDocumentInfo</param>
    ''' <param name="level">The assembly level</param>
    ''' <param name="parent">The assembly node that this child assembly occurs underneath</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal thisSubOcc As SEA.SubOccurrence, ByVal occDoc As OccurrenceDocumentInfo, ByVal level As Integer, ByVal parent As OccurrenceNodeInfo)
        'Set common variables
        Me.New(occDoc, level, parent.OccurrencePath & "/" & thisSubOcc.Name)

        'And this class variables
        _OccName = thisSubOcc.Name
        ' Subassembly is not read here, so IsAssembly keeps the document's value from the base
        ' constructor.
        Me.Visible = thisSubOcc.Visible
        _OccPath = OccurrencePath
        _Parent = parent

        'Include this code as Occurrence.Quantity and Occurrence.NongraphicQuantity has consistently shown problems with the interop
        If Not occDoc Is Nothing Then
            If occDoc.IsValid Then
                If (OccurrenceNodeInfo.ModeEnableOccUserQuantity) Then
                    If occDoc.IsNonGraphic Then
                        _QuantityCount = 0
                        Try
                            _QuantityNonGraphic = True
                            'Use the volume quanity information if set
                            If occDoc.HasNonGraphicQuantity Then
                                ' SubOccurrence quantities are read through ThisAsOccurrence.
                                ' Failures are swallowed as in the Occurrence constructor.
                                _QuantityValue = thisSubOcc.ThisAsOccurrence.NongraphicQuantity
                                _QuantityDescription = thisSubOcc.ThisAsOccurrence.NongraphicDescription
                            Else
                                _QuantityDescription = thisSubOcc.ThisAsOccurrence.NongraphicDescription
                            End If

                        Catch e As Exception
                        End Try
                    Else
                        _QuantityCount = thisSubOcc.ThisAsOccurrence.Quantity
                    End If
                Else
                    _QuantityCount = 1
                End If
            End If
        End If

        ' SubOccurrence exposes exclude/hide flags, so each is negated to keep the same meaning as
        ' in the Occurrence constructor. DisplayAsDraftReference and Locatable map directly.
        _IncludeInBom = Not thisSubOcc.ExcludeFromReports
        _ShowHigherLevel = Not thisSubOcc.HideInSubassembly
        _DraftShowAsReference = thisSubOcc.DisplayAsDraftReference
        _DraftShowInViews = Not thisSubOcc.HideInDrawing
        _IncludeInPhysical = Not thisSubOcc.ExcludeFromPhysicalProperties
        _IncludeInInterference = Not thisSubOcc.ExcludeFromInterference
        _IsSelectable = thisSubOcc.Locatable

        'Position number
        If OccurrenceNodeInfo.ModeEnablePositionNumbers Then
            'Handle the case where the Occurrence does not have a ItemNumber defined
            _PositionNumber = 0
            ' Without the mode, _PositionNumber keeps its Integer default of 0.
            Try
                _PositionNumber = thisSubOcc.ItemNumber
            Catch e As Exception
            End Try
        End If
        'User Occurrence properties
        If OccurrenceNodeInfo.ModeEnableOccUserProperties Then
            Dim value As String
            For Each OccUserProp As String In _UserOccNames
                Try
                    value = ""
                    value = thisSubOcc.CustomPropertyValue(OccUserProp)
                    If Not value Is Nothing Then
                        If value <> OccUserProp Then
                            _UserProps.Add(OccUserProp, value)
                        End If
                    End If
                Catch e As Exception
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shallow clone the object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Clone() As OccurrenceNodeInfo
        ' Value fields such as counts and quantities are copied. _ChildList, _UniqueChildren,
        ' _ExcludedChildren and _UserProps stay shared with the source node. Counting on the clone
        ' therefore leaves the source's counts unchanged.
        Return DirectCast(MemberwiseClone(), OccurrenceNodeInfo)
    End Function

    ''' <summary>
    ''' Nothing is recorded unless VisitEachNode is set. includeInBOM chooses between ChildList and
    ''' ExcludedChildren.
    ''' </summary>
    Public Sub AddChildNode(ByVal nodeInfo As OccurrenceNodeInfo, ByVal includeInBOM As Boolean, ByVal parserOptions As AssemblyParserOptions)
        If (parserOptions.VisitEachNode) Then
            If (includeInBOM) Then
                Me.ChildList.Add(nodeInfo)
            Else
                Me.ExcludedChildren.Add(nodeInfo)
            End If
        End If
    End Sub

    Public Sub UpdateChildNodeCount(ByVal nodeInfo As OccurrenceNodeInfo, ByVal includeInBOM As Boolean, ByVal parserOptions As AssemblyParserOptions)
        ' Occurrences of the same document merge into one entry by Key. The first is stored as a
        ' clone, so later AddOccCount and AddQuantity calls change only that clone, not the node
        ' in ChildList. For example, with user quantities on, three graphic occurrences of
        ' Quantity 2 give OccurrenceCount 3 and QuantityCount 6. Nodes without a document all
        ' share key "".
        If (Me.UniqueChildren.ContainsKey(nodeInfo.Key)) Then
            Me.UniqueChildren.Item(nodeInfo.Key).AddOccCount()
            Me.UniqueChildren(nodeInfo.Key).AddQuantity(nodeInfo)
        Else
            Me.UniqueChildren.Add(nodeInfo.Key, nodeInfo.Clone())
        End If
    End Sub
    Public Sub AddOccCount()
        _OccCount += 1
    End Sub
    ''' <summary>
    ''' Graphic items add the next occurrence's count. Non-graphic items add its QuantityValue only
    ''' when the document has a non-graphic quantity, otherwise nothing. With the mode off each
    ''' occurrence adds 1. With the mode on, a node without OccurrenceDocument counts as graphic.
    ''' </summary>
    Public Sub AddQuantity(ByVal NextOcc As OccurrenceNodeInfo)
        'Note that quanity is associaated with the occurrence that is counted for the assembly
        'NextOcc is a check on the next occurrence of this item into the assembly
        If (OccurrenceNodeInfo.ModeEnableOccUserQuantity) Then
            If OccurrenceDocument IsNot Nothing AndAlso OccurrenceDocument.IsNonGraphic Then
                If (OccurrenceDocument.HasNonGraphicQuantity) Then
                    ' NextOcc.QuantityValue returns its stored amount here because non-graphic
                    ' nodes have a count of 0.
                    _QuantityValue += NextOcc.QuantityValue
                End If
            Else
                _QuantityCount += NextOcc.QuantityCount
            End If
        Else
            _QuantityCount += 1
        End If
    End Sub
    ''' <summary>
    ''' This resolves the live object from the stored path. The first segment is searched among the
    ''' document's top-level Occurrences, the rest through SubOccurrences one level at a time. It
    ''' returns an Occurrence, a SubOccurrence, or Nothing when a segment is not found or an interop
    ''' call throws. The root node's path is "", so it searches for an empty name.
    ''' </summary>
    Public Function GetOccObject(ByVal AsmDoc As SEA.AssemblyDocument) As Object
        'Split the path and the subcomponents
        Dim RefPathNew As String = ""
        Dim OccName As String = SplitRefPath(_OccPath, RefPathNew)

        Dim Occs As SEA.Occurrences = Nothing
        Dim Occ As SEA.Occurrence = Nothing
        Try
            Occs = AsmDoc.Occurrences
            Occ = GetOcc(Occs, OccName)
            If RefPathNew <> "" Then
                'Occ is complex, needs processing through its SubOccurrences
                Return GetSubOccByPath(Occ, RefPathNew)
            End If
        Catch e As Exception
        End Try
        Return Occ
    End Function

    Public Overrides Function ToString() As String
        Dim info As String
        ' Output looks like "L1->Bolt:1(#=3, Q=6)", or for non-graphic items "L1->Paint:1(#=1,
        ' QNG=2.5Litre)". Value and description are joined without a separator.
        If (Me.QuantityNonGraphic) Then
            If (OccurrenceDocument.HasNonGraphicQuantity) Then
                info = String.Format("QNG={0}{1}", Me.QuantityValue, Me.QuantityDescription)
            Else
                info = String.Format("NG='{0}'", Me.QuantityDescription)
            End If
        Else
            info = String.Format("Q={0}", Me.QuantityCount)
        End If
        Return "L" & AsmLevel.ToString & "->" & _OccName & "(#=" & OccurrenceCount.ToString & ", " & info & ")"
    End Function

    Public Shared Property ModeEnablePositionNumbers() As Boolean
        Get
            Return _ModeEnablePositionNumbers
        End Get
        Set(ByVal value As Boolean)
            _ModeEnablePositionNumbers = value
        End Set
    End Property

    Public Shared Property ModeEnableOccUserProperties() As Boolean
        Get
            Return _ModeEnableOccUserProperties
        End Get
        Set(ByVal value As Boolean)
            _ModeEnableOccUserProperties = value
        End Set
    End Property

    Friend Shared Property ModeEnableOccUserQuantity As Boolean
        Get
            Return OccurrenceNodeInfo._ModeEnableOccUserQuantity
        End Get
        Set(value As Boolean)
            OccurrenceNodeInfo._ModeEnableOccUserQuantity = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the list affects only nodes constructed afterwards. Each name is passed as-is to
    ''' CustomPropertyValue and used as the key in UserOccValues.
    ''' </summary>
    Friend Shared Property UserOccNames As List(Of String)
        Get
            Return OccurrenceNodeInfo._UserOccNames
        End Get
        Set(value As List(Of String))
            OccurrenceNodeInfo._UserOccNames = value
        End Set
    End Property

    Public ReadOnly Property ChildrenCount() As Integer
        Get
            Return _ChildrenCount
        End Get
    End Property
    ''' <summary>
    ''' The key is the hash code of the document's FileKey as text, and "" when there is no
    ''' document. Hash codes are not guaranteed stable across runs, so keys should not be stored.
    ''' </summary>
    Public ReadOnly Property Key() As String
        Get
            If _OccDocInfo Is Nothing Then
                Return ""
            Else
                Return _OccDocInfo.FileKey.GetHashCode.ToString
            End If
        End Get
    End Property

    Public ReadOnly Property ChildList() As List(Of OccurrenceNodeInfo)
        Get
            Return _ChildList
        End Get
    End Property
    Public ReadOnly Property OccurrenceCount() As Integer
        Get
            Return _OccCount
        End Get
    End Property
    Public Property UniqueChildren() As Dictionary(Of String, OccurrenceNodeInfo)
        Get
            Return _UniqueChildren
        End Get
        Set(ByVal value As Dictionary(Of String, OccurrenceNodeInfo))
            _UniqueChildren = value
        End Set
    End Property
    ''' <summary>
    ''' This list is built fresh on every call from ChildList only. ExcludedChildren are left out,
    ''' and changes to the returned list do not affect ChildList.
    ''' </summary>
    Public ReadOnly Property AssemblyChildren() As List(Of OccurrenceNodeInfo)
        Get
            Dim lst = Me.ChildList
            Dim lstAssembly = (From OccNodeInfo In lst _
                               Where OccNodeInfo.IsAssembly = True).ToList()
            Return lstAssembly
        End Get
    End Property

    Public Property ExcludedChildren() As List(Of OccurrenceNodeInfo)
        Get
            Return _ExcludedChildren
        End Get
        Set(ByVal value As List(Of OccurrenceNodeInfo))
            _ExcludedChildren = value
        End Set
    End Property
    Public Property Parent() As OccurrenceNodeInfo
        Get
            Return _Parent
        End Get
        Set(ByVal value As OccurrenceNodeInfo)
            _Parent = value
        End Set
    End Property
    Public Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            _Visible = value
        End Set
    End Property
    Public ReadOnly Property OccurrenceDocument() As OccurrenceDocumentInfo
        Get
            Return _OccDocInfo
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return _OccName
        End Get
    End Property
    Public ReadOnly Property IsAssembly() As Boolean
        Get
            Return _IsAssembly
        End Get
    End Property
    Public ReadOnly Property AsmLevel() As Integer
        Get
            Return _AsmLevel
        End Get
    End Property
    Public ReadOnly Property OccurrencePath() As String
        Get
            Return _OccPath
        End Get
    End Property
    Public ReadOnly Property IncludeInBom() As Boolean
        Get
            Return _IncludeInBom
        End Get
    End Property
    Public ReadOnly Property ShowHigherLevel() As Boolean
        Get
            Return _ShowHigherLevel
        End Get
    End Property
    Public ReadOnly Property DraftShowAsReference() As Boolean
        Get
            Return _DraftShowAsReference
        End Get
    End Property
    Public ReadOnly Property DraftShowInViews() As Boolean
        Get
            Return _DraftShowInViews
        End Get
    End Property
    Public ReadOnly Property IncludeInPhysical() As Boolean
        Get
            Return _IncludeInPhysical
        End Get
    End Property
    Public ReadOnly Property IncludeInInterference() As Boolean
        Get
            Return _IncludeInInterference
        End Get
    End Property
    Public ReadOnly Property IsSelectable() As Boolean
        Get
            Return _IsSelectable
        End Get
    End Property
    Public ReadOnly Property UserOccValues() As Dictionary(Of String, String)
        Get
            Return _UserProps
        End Get
    End Property
    Public ReadOnly Property QuantityCount() As Integer
        Get
            Return _QuantityCount
        End Get
    End Property
    Public ReadOnly Property QuantityNonGraphic() As Boolean
        Get
            Return _QuantityNonGraphic
        End Get
    End Property
    Public ReadOnly Property QuantityDescription() As String
        Get
            Return _QuantityDescription
        End Get
    End Property
    ''' <summary>
    ''' The getter returns the non-graphic amount only when QuantityCount is 0, otherwise the count
    ''' as a Double. The setter adds rather than replaces: setting 2.5 when _QuantityValue is 1.5
    ''' gives 4.0.
    ''' </summary>
    Public Property QuantityValue() As Double
        Get
            If QuantityCount = 0 Then
                Return _QuantityValue
            End If
            Return _QuantityCount
        End Get
        Set(ByVal Value As Double)
            _QuantityValue += Value
        End Set
    End Property
    Public ReadOnly Property PositionNumber() As Integer
        Get
            Return _PositionNumber
        End Get
    End Property

    ''' <summary>
    ''' Each call consumes one path segment. For example, "/Bolt:2/Nut:1" finds Bolt:2 under Occ,
    ''' then recurses with "/Nut:1". A missing segment gives Nothing; the next level then throws
    ''' inside the Try and also returns Nothing.
    ''' </summary>
    Private Function GetSubOccByPath(ByVal Occ As SEA.Occurrence, ByVal RefPath As String) As SEA.SubOccurrence
        'Split the path and the subcomponents
        Dim RefPathNew As String = ""
        Dim SubOccName As String = SplitRefPath(RefPath, RefPathNew)

        Dim SubOccs As SEA.SubOccurrences = Nothing
        Dim SubOcc As SEA.SubOccurrence = Nothing
        Try
            SubOccs = Occ.SubOccurrences
            SubOcc = GetSubOcc(SubOccs, SubOccName)
            If RefPathNew <> "" Then
                'Occ is complex, needs processing through its SubOccurrences
                Return GetSubOccByPath(SubOcc, RefPathNew)
            End If
        Catch e As Exception
        End Try
        Return SubOcc
    End Function
    ''' <summary>
    ''' This continues the same walk from a SubOccurrence; the overload is picked by the argument
    ''' type.
    ''' </summary>
    Private Function GetSubOccByPath(ByVal SubOcc As SEA.SubOccurrence, ByVal RefPath As String) As SEA.SubOccurrence
        'Split the path and the subcomponents
        Dim RefPathNew As String = ""

        Dim SubOccs As SEA.SubOccurrences = Nothing
        Dim SubOccNew As SEA.SubOccurrence = Nothing
        Try
            SubOccs = SubOcc.SubOccurrences
            SubOccNew = GetSubOcc(SubOccs, SplitRefPath(RefPath, RefPathNew))
            If RefPathNew <> "" Then
                'Occ is complex, needs processing through its SubOccurrences
                Return GetSubOccByPath(SubOccNew, RefPathNew)
            End If
        Catch e As Exception
        End Try
        Return SubOccNew
    End Function

    Private Function SplitRefPath(ByVal refPath As String, ByRef refPathNew As String) As String
        'Split the refPath, returning refOccName(this ref) and refPathNew(all other refs)
        'e.g. "/first/second/third/fourth" => refOccname="first" and refPathNew="/second/third/fourth"
        'e.g. "first/second/third/fourth" => refOccname="first" and refPathNew="/second/third/fourth"
        'e.g. "a" => refOccName="a" and refPathNew=""
        '-------------------------------------------------------------------------------------------
        Dim Index As Integer = 0
        refPathNew = ""
        If refPath.StartsWith("/") Then
            Index = 1
        End If
        Dim SplitIndex As Integer = refPath.IndexOf("/"c, Index)
        ' IndexOf returns -1 when no further separator exists. The whole rest is then the name and
        ' refPathNew stays "".
        If SplitIndex > 0 Then
            refPathNew = refPath.Substring(SplitIndex)
            Return refPath.Substring(Index, SplitIndex - Index)
        End If
        Return refPath.Substring(Index)
    End Function
    ''' <summary>
    ''' This is a linear scan returning the first occurrence whose Name equals OccName, or Nothing
    ''' when none does.
    ''' </summary>
    Private Function GetOcc(ByVal Occs As SEA.Occurrences, ByVal OccName As String) As SEA.Occurrence
        For Each Occ As SEA.Occurrence In Occs
            If Occ.Name = OccName Then
                Return Occ
            End If
        Next
        Return Nothing
    End Function
    Private Function GetSubOcc(ByVal Occs As SEA.SubOccurrences, ByVal OccName As String) As SEA.SubOccurrence
        For Each Occ As SEA.SubOccurrence In Occs
            If Occ.Name = OccName Then
                Return Occ
            End If
        Next
        Return Nothing
    End Function
End Class
End Namespace
