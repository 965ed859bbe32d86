' Creates the model-info object for a Solid Edge top document or occurrence, choosing a
' file-system or Teamcenter implementation from MgmMode. The constructor keeps the filter
' directories that exist, and these are handed to every file-system result. A Teamcenter top-level
' call initializes the session object and cache path, which later occurrence calls reuse, so a top
' document must be handled before its occurrences in Teamcenter modes. MgmMode must be set before
' any GetModelInfo call.
Imports VALRETIA.SolidEdge
Imports VALRETIA.SolidEdge.Model
Imports System.IO

Class ModelInfoFactory

    Private UnmangedDirectoryList As New List(Of ClassifiedDirectory)

    Private Sub New()

    End Sub

    Public Sub New(globalOptions As ToolGlobalOptions, myNls As VALRETIA.Framework.Text.NLS)
        ' A directory is kept only if it exists when the factory is built, and an exception while
        ' checking it just skips that entry.
        For Each cd As ClassifiedDirectory In globalOptions.FilterDirectories
            Try
                If IO.Directory.Exists(cd.DirectoryPath) Then UnmangedDirectoryList.Add(cd)
            Catch ex As Exception
            End Try
        Next
    End Sub

    Private _MgmMode As BaseModelInfo.EManagedMode

    Public Property MgmMode As BaseModelInfo.EManagedMode
        Get
            Return _MgmMode
        End Get
        Set(value As BaseModelInfo.EManagedMode)
            _MgmMode = value
        End Set
    End Property

    Private _SEMainVersion As Integer
    Public Property SEMainVersion As Integer
        Get
            Return _SEMainVersion
        End Get
        Set(value As Integer)
            _SEMainVersion = value
        End Set
    End Property
    ''' <summary>
    ''' Writes shared members of BaseModelInfo, so the strings apply to every model info, including
    ''' those already created.
    ''' </summary>
    Public Sub SetL10NStrings(DefaultElementName As String, StatNames As List(Of String))
        BaseModelInfo.L10NDefaultElementName = DefaultElementName
        BaseModelInfo.L10NStatusNames = StatNames
    End Sub

    Public Function GetModelInfo(TopDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument) As BaseModelInfo
        Dim ocdi As New SolidEdge.Model.OccurrenceDocumentInfo(TopDoc)
        Return GetTopModelInfo(TryCast(TopDoc, SolidEdgeFramework_VALRETIA.SolidEdgeDocument), ocdi)
    End Function

    Public Function GetModelInfo(TopDoc As SolidEdgePart_VALRETIA.PartDocument) As BaseModelInfo
        Dim ocdi As New SolidEdge.Model.OccurrenceDocumentInfo(TopDoc)
        Return GetTopModelInfo(TryCast(TopDoc, SolidEdgeFramework_VALRETIA.SolidEdgeDocument), ocdi)
    End Function
    Public Function GetModelInfo(TopDoc As SolidEdgePart_VALRETIA.SheetMetalDocument) As BaseModelInfo
        Dim ocdi As New SolidEdge.Model.OccurrenceDocumentInfo(TopDoc)
        Return GetTopModelInfo(TryCast(TopDoc, SolidEdgeFramework_VALRETIA.SolidEdgeDocument), ocdi)
    End Function

    ''' <summary>
    ''' The occurrence document is fetched only when DoActivate is True; otherwise Nothing is passed
    ''' and the result relies on OccNodeInfo alone.
    ''' </summary>
    Public Function GetModelInfo(Occ As SolidEdgeAssembly_VALRETIA.Occurrence, OccNodeInfo As SolidEdge.Model.OccurrenceNodeInfo, DoActivate As Boolean) As BaseModelInfo
        Dim OccDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument = Nothing
        If DoActivate Then OccDoc = CType(Occ.OccurrenceDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
        Return GetSubModelInfo(OccDoc, OccNodeInfo.OccurrenceDocument)
    End Function
    Public Function GetModelInfo(SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, OccNodeInfo As SolidEdge.Model.OccurrenceNodeInfo, DoActivate As Boolean) As BaseModelInfo
        Dim OccDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument = Nothing
        If DoActivate Then OccDoc = CType(SubOcc.SubOccurrenceDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
        Return GetSubModelInfo(OccDoc, OccNodeInfo.OccurrenceDocument)
    End Function

    Private Function GetTopModelInfo(ByVal TopDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument, ByVal OccDocInfo As SolidEdge.Model.OccurrenceDocumentInfo) As BaseModelInfo
        Select Case MgmMode
            Case BaseModelInfo.EManagedMode.Unmanaged,
                 BaseModelInfo.EManagedMode.BuildIn
                Return New FileSystemModelInfo(OccDocInfo, MgmMode, UnmangedDirectoryList, TopDoc)
            Case BaseModelInfo.EManagedMode.TeamcenterOffline,
                 BaseModelInfo.EManagedMode.TeamcenterLoggedIn, BaseModelInfo.EManagedMode.TeamcenterConcept
                ' Must run before the constructor so that oTC and CachePath are filled for this
                ' call and for later occurrence calls.
                InitTeamcenter(TopDoc.Application)
                Return New TeamcenterModelInfo(OccDocInfo, MgmMode, oTC, CachePath)
            Case Else
                ' Any other mode yields Nothing, so callers must handle a missing result.
                Return Nothing
        End Select
    End Function
    Private Function GetSubModelInfo(ByVal SubDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument, ByVal OccDocInfo As SolidEdge.Model.OccurrenceDocumentInfo) As BaseModelInfo
        ' Non-graphic occurrences get no model info at all.
        If OccDocInfo.IsNonGraphic Then Return Nothing
        Select Case MgmMode
            Case BaseModelInfo.EManagedMode.Unmanaged,
                 BaseModelInfo.EManagedMode.BuildIn
                Return New FileSystemModelInfo(OccDocInfo, MgmMode, UnmangedDirectoryList, SubDoc)
            Case BaseModelInfo.EManagedMode.TeamcenterOffline,
                 BaseModelInfo.EManagedMode.TeamcenterLoggedIn, BaseModelInfo.EManagedMode.TeamcenterConcept
                ' InitTeamcenter is not called here; oTC and CachePath come from an earlier
                ' top-level call, or stay Nothing and "" if there was none.
                Return New TeamcenterModelInfo(OccDocInfo, MgmMode, oTC, CachePath)
            Case Else
                Return Nothing
        End Select
    End Function

    Private oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE = Nothing
    Private CachePath As String = ""

    ''' <summary>
    ''' SEAppl is late-bound, so the SolidEdgeTCE lookup happens at run time. Any failure is
    ''' swallowed, and a failure on the first assignment also leaves CachePath unchanged.
    ''' </summary>
    Private Sub InitTeamcenter(SEAppl As Object)
        Try
            oTC = SEAppl.SolidEdgeTCE
            CachePath = VALRETIA.SolidEdge.Teamcenter.SE_Teamcenter.CachePath
        Catch ex As Exception

        End Try
    End Sub

End Class
