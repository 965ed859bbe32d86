' Builds a record of one occurrence property from a Solid Edge AssemblyProperty item collection.
' Only the item values named name, description and property behavior are kept, and each is stored
' as its string form.
Imports SEA = SolidEdgeAssembly_VALRETIA
Namespace SolidEdge.Model
Public Class OccUserProperty
    Private _Name As String
    Private _Behavior As String
    Private _Description As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Public Property Behavior() As String
        Get
            Return _Behavior
        End Get
        Set(ByVal value As String)
            _Behavior = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Public Sub New(ByVal SEAProp As SEA.AssemblyProperty)

        Dim propName As String
        Dim propValue As String
        Dim count As Integer = SEAProp.Count
        ' Items are read by 1-based index. Names are upper-cased only for matching, so matching
        ' ignores case, while the value lookup uses the name exactly as stored.
        For index As Integer = 1 To count
            propName = SEAProp.GetNameByIndex(index).ToUpper
            propValue = SEAProp.GetItemValue(SEAProp.GetNameByIndex(index)).ToString
            Dim propType = SEAProp.GetItemType(SEAProp.GetNameByIndex(index))
            Select Case propName
                Case "NAME"
                    Me.Name = propValue
                Case "DESCRIPTION"
                    Me.Description = propValue
                Case "PROPERTYBEHAVIOR"
                    Me.Behavior = propValue
                ' Any other item is ignored. If a matched name repeats, the last value read wins.
                Case Else

            End Select
        Next

    End Sub
End Class
End Namespace
