' Builds model information for a single file from the file system, an optional open Solid Edge
' document and a list of classified directories. The constructor fills ModelFile, its localized
' status and checkout flags, an element type from the first directory that prefixes the file path,
' and item data from the document's summary info. FindDraftDocuments is called later to fill
' DependentFiles with the drafts that reference the model, using either the unmanaged or the BiDM
' where-used search.
Imports VALRETIA.SETool.DrawingFinder.SolidEdge.Model

''' <summary>
''' Model using the file or folder as source for collecting information
''' </summary>
Friend Class FileSystemModelInfo
    Inherits BaseModelInfo

    Public Sub New(OccDocInfo As OccurrenceDocumentInfo, manageMode As BaseModelInfo.EManagedMode, directoryList As List(Of ClassifiedDirectory), SEDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
        MyBase.New(OccDocInfo, manageMode)
        ModelFile = New BaseFileInfo(OccDocInfo.FullFileName)
        ModelFile.DatasetName = ModelFile.Name

        ' Without a document, the status stays sedNotApplicable, and that value is used as the
        ' index into L10NStatusNames, so the list needs an entry for every status value.
        Dim CheckOutStatus As SolidEdgeFramework_VALRETIA.DocumentStatus = SolidEdgeFramework_VALRETIA.DocumentStatus.sedNotApplicable
        If SEDoc IsNot Nothing Then CheckOutStatus = SEDoc.Status

        ModelFile.Status = L10NStatusNames(CheckOutStatus)

        ElementTypeDisplayName = L10NDefaultElementName

        ModelFile.IsCheckedOut = (CheckOutStatus = SolidEdgeFramework_VALRETIA.DocumentStatus.sedCheckedOut)
        'get element type based on file path/library
        For Each DirInfo As ClassifiedDirectory In directoryList
            ' The first matching directory wins, so the order of directoryList decides the class.
            ' StartsWith here is case-sensitive.
            If ModelFile.FullFileName.StartsWith(DirInfo.DirectoryPath) Then
                ElementTypeDisplayName = DirInfo.ClassName
                Exit For
            End If
        Next

        If SEDoc IsNot Nothing Then
            Try
                Dim SI As SolidEdgeFramework_VALRETIA.SummaryInfo = SEDoc.SummaryInfo
                ' A checked-out file last saved by someone else counts as checked out by another
                ' user and is no longer treated as checked out by the current user.
                If ModelFile.IsCheckedOut Then
                    ModelFile.CheckedOutByUser = SI.LastSavedBy
                    ModelFile.IsCheckedOutOther = ((Not IsCurrentUser(ModelFile.CheckedOutByUser)))
                    If ModelFile.IsCheckedOutOther = True Then ModelFile.IsCheckedOut = False
                End If
                ' If any summary-info call throws, the properties set before it keep their values
                ' and the rest keep their defaults.
                ItemID = SI.DocumentNumber
                RevID = SI.RevisionNumber
                If Not String.IsNullOrWhiteSpace(SI.Title) Then
                    ModelFile.DatasetName = SI.Title
                End If
                ItemName = ModelFile.Name
                If Not String.IsNullOrWhiteSpace(SI.ProjectName) Then
                    ItemName = SI.ProjectName
                End If
            Catch ex As Exception
                'fallback for files not managed or broken.
            End Try
        Else
            ' "?" marks missing item data, and the name falls back to the file name with its
            ' extension.
            ItemID = "?"
            RevID = "?"
            ItemName = ModelFile.FileName
        End If


    End Sub

    Friend Overrides Sub FindDraftDocuments(SEAppl As SolidEdgeFramework_VALRETIA.Application)
        DependentFiles.Clear() ' a repeated search must not append the same drafts again
        ' Every mode other than Unmanaged goes to the BiDM search.
        If ManagedMode = BaseModelInfo.EManagedMode.Unmanaged Then
            FindUnmangedDraftFiles(SEAppl)
        Else
            FindBiDMDraftFiles(SEAppl)
        End If
    End Sub

    Private Sub FindUnmangedDraftFiles(SEAppl As SolidEdgeFramework_VALRETIA.Application)
        Dim parentsList As List(Of String) = SE_NotManged.FindWhereUsedDFT(SEAppl, ModelFile.FullFileName)
        Dim FileInfo As BaseFileInfo
        For Each ThisFilePath As String In parentsList
            FileInfo = New BaseFileInfo(ThisFilePath)
            FileInfo.DatasetName = FileInfo.Name
            DependentFiles.Add(FileInfo)
            ' HasDraft is set here only, once at least one draft path is found.
            HasDraft = True
        Next
    End Sub

    Private Sub FindBiDMDraftFiles(SEAppl As SolidEdgeFramework_VALRETIA.Application)
        Dim ParentsList As List(Of String) = SE_BiDM.FindWhereUsedDFT(SEAppl, ModelFile.FullFileName)
        Dim FileInfo As BaseFileInfo
        For Each ThisFilePath As String In ParentsList
            FileInfo = New BaseFileInfo(ThisFilePath)
            FileInfo.DatasetName = FileInfo.Name
            DependentFiles.Add(FileInfo)
            HasDraft = True
        Next
    End Sub

    Private Function IsCurrentUser(LastSavingUser As String) As Boolean
        Dim CurrentUser As String = ""
        CurrentUser = System.Security.Principal.WindowsIdentity.GetCurrent.Name
        If CurrentUser.Contains("\") Then
            CurrentUser = CurrentUser.Substring(CurrentUser.LastIndexOf("\") + 1)
        End If
        Return (CurrentUser = LastSavingUser)
    End Function

End Class
