' Builds the model record for a Teamcenter-managed document and finds its drafts. The constructor
' reads the model's IXF data, and in online mode it also asks the SolidEdgeTCE object for the item
' and revision IDs and the check-out state. IsTCOffline, fixed in the constructor, controls every
' later step. FindDraftDocuments either lists the item's files from the server and looks them up
' in the cache folder, or runs a where-used search in the model's folder. Each draft found goes
' through ReadDraftIXF into DependentFiles, and RereadDraftInfo repeats that read to refresh them.
Imports System.IO

Friend Class TeamcenterModelInfo
    Inherits BaseModelInfo
#Region "ATTRIBUTES"

    Public Property IsTCOffline As Boolean

    Public Property CachePath() As String

#End Region

#Region "CONSTRUCTOR"

    Public Sub New(OccDocInfo As SolidEdge.Model.OccurrenceDocumentInfo, ManageMode As EManagedMode, TCObject As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, Cache As String)
        MyBase.New(OccDocInfo, ManageMode)

        ' Any mode whose value is not above TeamcenterOffline counts as offline.
        Me.IsTCOffline = (ManageMode <= EManagedMode.TeamcenterOffline)
        Me.CachePath = Cache

        Try
            ' Without a TC object, only the base data, IsTCOffline and CachePath are set.
            If TCObject IsNot Nothing Then
                ' First get latest info

                Dim ixfInfo As IXFReader

                If Not IsTCOffline Then
                    ' In online mode the item and revision IDs come from the TC object. In offline
                    ' mode they come from the IXF data below.
                    TCObject.GetDocumentUID(OccDocInfo.FullFileName, ItemID, RevID)
                End If

                ixfInfo = New IXFReader(OccDocInfo.FullFileName)
                ' The ModelFile is replaced with one that carries the Teamcenter time from the IXF
                ' data.
                ModelFile = New BaseFileInfo(OccDocInfo.FullFileName, ixfInfo.FileInfo.TCTimeInSeconds)

                'PNT file info
                If Not String.IsNullOrEmpty(ixfInfo.FileInfo.OrgFileName) Then
                    ModelFile.OrigFileName = ixfInfo.FileInfo.OrgFileName
                End If

                If IsTCOffline Then
                    Me.ItemID = ixfInfo.ItemId
                    Me.RevID = ixfInfo.RevisionId
                    ModelFile.IsCheckedOut = ixfInfo.CheckOutIn.IsCheckedOut
                    ModelFile.IsCheckedOutOther = ixfInfo.CheckOutIn.IsCheckedOutByOther
                Else
                    Dim TCState As Integer
                    TCState = TCObject.IsTeamCenterFileCheckedOut(ModelFile.FullFileName)
                    ' State 1 sets IsCheckedOut and state 2 sets IsCheckedOutOther. Any other
                    ' value leaves both flags unchanged.
                    If TCState = 1 Then
                        ModelFile.IsCheckedOut = True
                    ElseIf TCState = 2 Then
                        ModelFile.IsCheckedOutOther = True
                    End If
                End If
                ' Fill Data attributes
                Me.ItemType = ixfInfo.GetImanInfo("ItemType")
                Dim TpDspName As String
                TpDspName = ixfInfo.GetImanInfo("ItemTypeDisplayName")
                ' ElementTypeDisplayName ist bei normalen Dokumenten leer.
                If TpDspName = "" Then
                    ' The type dictionary is the fallback. If it has no entry for ItemType, the
                    ' display name stays unchanged.
                    If ModelFilter.TCTypeDictionary.ContainsKey(Me.ItemType) Then
                        Me.ElementTypeDisplayName = ModelFilter.TCTypeDictionary(Me.ItemType)
                    End If
                Else
                    Me.ElementTypeDisplayName = TpDspName
                End If
                Me.ItemName = ixfInfo.GetImanInfo("ItemName")
                Me.RevisionObjInfo = ixfInfo.GetImanInfo("ItemRevObjectString")
                Me.RevisionType = ixfInfo.GetImanInfo("RevType")
                ModelFile.DatasetName = ixfInfo.GetImanInfo("DSName")
                ModelFile.Status = ixfInfo.RevisionStatusRealName

            End If

        Catch ex As Exception
        End Try
    End Sub

    Friend Overrides Sub FindDraftDocuments(SEAppl As SolidEdgeFramework_VALRETIA.Application)
        DependentFiles.Clear() ' a repeated search must not append the same drafts again
        If IsTCOffline Then
            ' Offline drafts are found by a where-used search in the model folder, and online
            ' drafts by the server's file list.
            FindTCOfflineDraftFiles(SEAppl)
        Else
            FindTCDraftFiles(SEAppl)
        End If
    End Sub

    ''' <summary>
    ''' Only refreshes drafts that are already in DependentFiles. It runs no new search, so a draft
    ''' missing from the list stays missing.
    ''' </summary>
    Friend Sub RereadDraftInfo(SEAppl As SolidEdgeFramework_VALRETIA.Application)
        Dim SeecObj As SolidEdgeFramework_VALRETIA.SolidEdgeTCE

        SeecObj = SEAppl.SolidEdgeTCE
        For Each DraftFileInfo As BaseFileInfo In Me.DependentFiles
            ReadDraftIXF(SeecObj, Not IsTCOffline, DraftFileInfo)
        Next

    End Sub

#End Region

#Region "METHODEN"

    Private Sub FindTCDraftFiles(SEAppl As SolidEdgeFramework_VALRETIA.Application)
        Dim SeecObj As SolidEdgeFramework_VALRETIA.SolidEdgeTCE
        Dim ListOfFiles As Object = Nothing

        Dim NumberOfFiles As Long
        Dim PDFT As String
        Dim DraftFileInfo As BaseFileInfo = Nothing

        PDFT = ""

        ' Bei Hybrid-Modus nicht möglich.
        If Not IsTCOffline Then
            Try
                SeecObj = SEAppl.SolidEdgeTCE

                ' The server fills ListOfFiles and NumberOfFiles for the item revision. The loop
                ' trusts that count as the upper bound.
                SeecObj.GetListOfFilesFromTeamcenterServer(Me.ItemID, Me.RevID, ListOfFiles, NumberOfFiles)

                For I As Long = 0 To NumberOfFiles - 1
                    ' The match ignores case, so "Part.DFT" qualifies. HasDraft becomes True even
                    ' when the file is not in the cache.
                    If ListOfFiles(I).ToString.ToLower.EndsWith(".dft") Then
                        HasDraft = True

                        PDFT = System.IO.Path.Combine(CachePath, ListOfFiles(I).ToString)
                        If File.Exists(PDFT) Then
                            ' A draft found in the cache gets a full IXF and check-out read. A
                            ' missing one is added with time 0, which leaves its dataset and
                            ' check-out data empty.
                            DraftFileInfo = New BaseFileInfo(CachePath, PDFT, 0)
                            ReadDraftIXF(SeecObj, Not IsTCOffline, DraftFileInfo)
                            Me.DependentFiles.Add(DraftFileInfo)
                        Else
                            DraftFileInfo = New BaseFileInfo(PDFT, 0)
                            Me.DependentFiles.Add(DraftFileInfo)
                        End If
                    End If
                Next

                ListOfFiles = Nothing
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub FindTCOfflineDraftFiles(SEAppl As SolidEdgeFramework_VALRETIA.Application)
        Dim DraftFiles As List(Of String)
        Dim ixfInfo As IXFReader
        Dim DraftFileInfo As BaseFileInfo = Nothing

        ' Searches only the model's own folder.
        DraftFiles = SE_NotManged.FindWhereUsedDFT(SEAppl, ModelFile.FullFileName)

        For Each DFT As String In DraftFiles
            HasDraft = True
            ixfInfo = New IXFReader(DFT)
            ' The draft's time comes from its own IXF data.
            DraftFileInfo = New BaseFileInfo(CachePath, DFT, ixfInfo.FileInfo.TCTimeInSeconds)
            ' Ohne SeecObj nur On-/Offline-Daten einlesen.
            ReadDraftIXF(Nothing, False, DraftFileInfo)
            DependentFiles.Add(DraftFileInfo)
        Next
    End Sub

    ''' <summary>
    ''' Does nothing when draftFileInfo is Nothing. It first updates the timestamp and original file
    ''' name from the draft's IXF, then fills the dataset name and check-out flags. When tcOnline is
    ''' True, seecObject must be set.
    ''' </summary>
    Private Sub ReadDraftIXF(seecObject As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, tcOnline As Boolean, ByRef draftFileInfo As BaseFileInfo)
        Dim draftInfo As IXFReader
        Dim CheckState As Integer

        If draftFileInfo IsNot Nothing Then
            draftInfo = New IXFReader(draftFileInfo.FullFileName)

            draftFileInfo.Refresh(draftInfo.FileInfo.TCTimeInSeconds)
            If Not String.IsNullOrEmpty(draftInfo.FileInfo.OrgFileName) Then
                draftFileInfo.OrigFileName = draftInfo.FileInfo.OrgFileName
            End If

            ' Ohne SEEC nicht möglich.
            If tcOnline Then
                ' Online, the dataset name and the check-out state come from the SEEC object,
                ' using the same state codes as the model: 1 for checked out, 2 for checked out by
                ' another user. Offline, they come from the draft's IXF data.
                seecObject.GetDatasetNameFromCookie(draftFileInfo.FullFileName, draftFileInfo.DatasetName)
                CheckState = seecObject.IsTeamCenterFileCheckedOut(draftFileInfo.FullFileName)
                If CheckState = 1 Then
                    draftFileInfo.IsCheckedOut = True
                ElseIf CheckState = 2 Then
                    draftFileInfo.IsCheckedOutOther = True
                End If
            Else
                draftFileInfo.DatasetName = draftInfo.GetImanInfo("DSName")
                draftFileInfo.IsCheckedOut = draftInfo.CheckOutIn.IsCheckedOut
                draftFileInfo.IsCheckedOutOther = draftInfo.CheckOutIn.IsCheckedOutByOther
            End If
        End If
    End Sub

#End Region

End Class
