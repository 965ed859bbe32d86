''' <summary>
''' Module-level state, shared by every caller for the whole session.
''' </summary>
Friend Module ModelFilter
    Friend DisplayTypes As New List(Of String)
    Friend FilterTypes As New List(Of String)
    Friend FilterOn As Boolean
    Friend TCTypeDictionary As New Dictionary(Of String, String)


    ''' <summary>
    ''' Sets up filter types others reset
    ''' </summary>
    ''' <param name="ManagedMode"></param>
    ''' <param name="SEApplication"></param>
    Friend Sub InitModelFilter(ManagedMode As BaseModelInfo.EManagedMode, SEApplication As SolidEdgeFramework_VALRETIA.Application)
        ' For Teamcenter modes the dictionary is replaced by a new instance. For BiDM and
        ' Unmanaged it stays empty.
        TCTypeDictionary.Clear()
        If ManagedMode = BaseModelInfo.EManagedMode.TeamcenterLoggedIn Or ManagedMode = BaseModelInfo.EManagedMode.TeamcenterOffline Or ManagedMode = BaseModelInfo.EManagedMode.TeamcenterConcept Then
            GetTeamcenterTypes(SEApplication)
        ElseIf ManagedMode = BaseModelInfo.EManagedMode.BuildIn Then
            GetBiDMTypes(SEApplication)
        End If
    End Sub

    ''' <summary>
    ''' Adds all types which are found within the current manager.
    ''' </summary>
    ''' <param name="Elements"></param>
    Friend Sub AddFoundTypesInAssembly(Elements As ElementData)
        ' DisplayTypes is rebuilt from the distinct type names in this assembly, so types from
        ' an earlier assembly are dropped.
        DisplayTypes = Elements.ElementDict.Values.Select(Function(o)
                                                              Return o.ElementTypeDisplayName
                                                          End Function).Distinct.ToList
        ' With the filter on, only selections that still exist in this assembly are kept. With
        ' it off, all selections are discarded.
        If FilterOn Then
            'Check if the selected filters are valid for this assembly.
            Dim checklist As New List(Of String)
            checklist.AddRange(FilterTypes)
            FilterTypes.Clear()
            For Each Type As String In checklist
                If DisplayTypes.Contains(Type) Then FilterTypes.Add(Type)
            Next
        Else
            FilterTypes.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the type is now selected. FilterOn is not changed here.
    ''' </summary>
    Friend Function ToggleFilterType(TypeName As String) As Boolean
        ToggleFilterType = False
        If FilterTypes.Contains(TypeName) Then
            ToggleFilterType = False
            FilterTypes.Remove(TypeName)
        Else
            FilterTypes.Add(TypeName)
            ToggleFilterType = True
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the filter is on and the element's type is selected. In every
    ''' other case the function ends without a Return and gives Boolean's default, False. With
    ''' FilterOn set and no types selected, every element gets False.
    ''' </summary>
    Friend Function FilterThisElement(ByRef ThisElement As BaseModelInfo) As Boolean
        Dim TypeName As String
        If FilterOn Then
            'Filter Element
            TypeName = ThisElement.ElementTypeDisplayName
            If FilterTypes.Contains(TypeName) Then
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Collects all existing Items/ElementTypes from an open BiDM assembly
    ''' </summary>
    ''' <param name="SeAppl"></param>
    Private Sub GetBiDMTypes(SeAppl As SolidEdgeFramework_VALRETIA.Application)
        'BiDM has static types.  No need do collect data.
    End Sub

    Private Sub GetTeamcenterTypes(SeAppl As SolidEdgeFramework_VALRETIA.Application)
        TCTypeDictionary = VALRETIA.SolidEdge.Teamcenter.SE_Teamcenter.GetTCTypeDictionary(SeAppl.SolidEdgeTCE)

    End Sub
End Module
