Imports VALRETIA.SETool.DrawingFinder.SolidEdge.Model

''' <summary>
''' Base class for all model classes.  
''' </summary>
''' <remarks>
''' Models are describing data files/assemblies/parts which should move together through their lifecycle.
''' The model is defined by its model file.  Beside of that model file, other files can be attached.
''' Models can be tracked through different Element Managers:
''' As a SE element, Teamcenter object, an object in a deterministic model or in a purely file system approach like WiseStor.
''' </remarks>
Friend MustInherit Class BaseModelInfo
    'Static information, only read once.
    Public Shared Property L10NStatusNames As List(Of String)
    ''' <summary>
    ''' Shared and read once, so these must be set before any derived model is constructed.
    ''' </summary>
    Public Shared Property L10NDefaultElementName As String


    ''' <summary>
    ''' Which Element Manager is used (Unmanaged, Teamcenter, BiDM, ...)
    ''' </summary>
    Public ReadOnly Property ManagedMode As EManagedMode
    'Dependent information
    ''' <summary>
    ''' Main data file of the model.  A model can consist of the part and drawing.  If the model is a assembly, it is the asm file only.
    ''' </summary>
    Public Property ModelFile As BaseFileInfo

    Public Property DependentFiles As List(Of BaseFileInfo)

    Public Property AsmLevel As Integer
    Public Property IsAssembly As Boolean
    Public Property IsAsmFamiliy As Boolean
    Public Property FamilyName As String
    Public Property HasDraft As Boolean = False
    Public Property ItemID As String = ""
    Public Property RevID As String = ""
    Public Property ItemType As String = ""
    Public Property ItemName As String = ""
    Public Property RevisionObjInfo As String = ""
    Public Property RevisionType As String = ""
    Public Property ElementTypeDisplayName As String = ""

    ''' <summary>
    ''' DisplayModelInfo uses this constructor, so its own ManagedMode stays Unmanaged (0)
    ''' whatever the source model's mode is.
    ''' </summary>
    Sub New()
        DependentFiles = New List(Of BaseFileInfo)
        FamilyName = ""
    End Sub

    Sub New(OccDocInfo As OccurrenceDocumentInfo, managed As EManagedMode)
        Me.New
        AsmLevel = OccDocInfo.AsmLevelFirstFound
        IsAssembly = OccDocInfo.IsAssembly
        IsAsmFamiliy = OccDocInfo.IsAssemblyFamily
        FamilyName = OccDocInfo.FamilyMember
        _ManagedMode = managed
    End Sub

    Friend Enum EManagedMode
        Unmanaged = 0
        BuildIn = 1
        TeamcenterOffline = 2
        TeamcenterLoggedIn = 3
        TeamcenterConcept = 4
    End Enum

    Friend MustOverride Sub FindDraftDocuments(SEAppl As SolidEdgeFramework_VALRETIA.Application)

    ''' <summary>
    ''' Minimally find draft documents for the actual opened documents from the SolidEdge INSTANCE
    ''' </summary>
    ''' <param name="SEAppl"></param>
    Friend Sub FindDraftInOpenedDocuments(SEAppl As SolidEdgeFramework_VALRETIA.Application)
        ' This only ever sets IsOpened to True. A draft closed since an earlier call keeps
        ' True until a new BaseFileInfo replaces it.
        If HasDraft = True Then
            For Each DraftFileInfo As BaseFileInfo In DependentFiles
                If DraftFileInfo.FileExists Then
                    ' The Documents collection is 1-based.
                    For i As Integer = 1 To SEAppl.Documents.Count
                        ' Equals is an ordinal, case-sensitive match, so a draft opened under
                        ' a path with different casing is not flagged.
                        If CType(SEAppl.Documents.Item(i), SolidEdgeFramework_VALRETIA.SolidEdgeDocument).FullName.Equals(DraftFileInfo.FullFileName) Then
                            DraftFileInfo.IsOpened = True
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("ModelInfo: {0}/{1}-{2} ({3})", ItemID, RevID, ItemName, DependentFiles.Count)
    End Function

End Class

''' <summary>
''' Class used for output of the results to the ObjectListView.  An instance is created for each file found with its propeties.
''' </summary>
''' <remarks>
''' One or more instances of this class referring to the same model will be created.
''' One instance will display the information for the element data.
''' </remarks>
Friend Class DisplayModelInfo
    Inherits BaseModelInfo

    Public ItemIdAndRev As String
    Public DraftIndex As Integer
    Public DraftFile As BaseFileInfo
    ''' <summary>
    ''' In seconds. The model must be more than 10 seconds newer than its draft for the draft to
    ''' count as out of date.
    ''' </summary>
    Const _DraftTimeThreshold As Integer = 10
    Public DraftIsOutOfDate As Boolean

    ''' <summary>
    ''' One instance is created per output row. An index at or beyond the draft count produces a
    ''' placeholder row with DraftIndex -1 and an empty draft info.
    ''' </summary>
    Sub New(MModel As BaseModelInfo, MDraftIndex As Integer)
        AsmLevel = MModel.AsmLevel
        IsAssembly = MModel.IsAssembly
        HasDraft = MModel.HasDraft
        ItemID = MModel.ItemID
        RevID = MModel.RevID
        ItemIdAndRev = MModel.ItemID & "/" & MModel.RevID
        ItemName = MModel.ItemName
        ElementTypeDisplayName = MModel.ElementTypeDisplayName
        'parts and drawings common
        ModelFile = MModel.ModelFile
        If MDraftIndex < MModel.DependentFiles.Count Then
            'A real draft file.
            DraftIndex = MDraftIndex
            DraftFile = MModel.DependentFiles(MDraftIndex)
            ' The model file is compared against the draft, giving True when the model is
            ' newer than the draft plus the threshold.
            DraftIsOutOfDate = ModelFile.IsOutOfDate(DraftFile, MModel.ManagedMode, _DraftTimeThreshold)
        Else
            'Fallback for non existing draft files and models w/o draft files.  Creates an empty draft file info object.
            DraftIndex = -1
            DraftIsOutOfDate = False
            DraftFile = New BaseFileInfo
        End If
    End Sub


    ''' <summary>
    ''' Display rows only copy results, so they never search for drafts themselves.
    ''' </summary>
    Friend Overrides Sub FindDraftDocuments(SEAppl As SolidEdgeFramework_VALRETIA.Application)
        'Not used.

    End Sub
End Class
