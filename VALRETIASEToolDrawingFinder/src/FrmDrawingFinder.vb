Imports BrightIdeasSoftware

''' <summary>
''' The drawing finder dialog on the helpers that serve it (ElementData, ObjectListViewHelper,
''' ModelFilter, ToolHelper). It reads the active
''' part, sheet metal part or assembly, lists every model with its drawings, filters the list by
''' element type, shows only the checked occurrences in the assembly and queues the checked drawings,
''' which VALRETIATool.AfterCommandRun opens after the command.
''' </summary>
Friend Class FrmDrawingFinder
    Inherits Form

    Friend WithEvents ListDrawings As New ObjectListView
    Friend WithEvents ListTypes As New CheckedListBox
    Friend WithEvents ChkFilter As New CheckBox
    Friend WithEvents NumLevels As New NumericUpDown
    Friend WithEvents BtnRead As New Button
    Friend WithEvents BtnShowSelected As New Button
    Friend WithEvents BtnOpen As New Button
    Friend WithEvents BtnClose As New Button
    Friend LblConnection As New Label
    Friend LblStatus As New Label
    Friend Progress As New ProgressBar

    Private WithEvents _Elements As ElementData
    Private _FillingTypes As Boolean = False

    Public Sub New()
        MyBase.New()
        BuildLayout()
    End Sub

    Private Function Tx(key As String, ParamArray args() As Object) As String
        Return VALRETIATool.ToolNls.NLTranslate("Cmd1", key, args)
    End Function

    Private Sub BuildLayout()
        Me.Text = Tx("DialogTitle")
        Me.Size = New Size(980, 560)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MinimumSize = New Size(600, 300)

        LblConnection.Text = VALRETIATool.ConnectionMessage
        LblConnection.SetBounds(8, 8, 560, 20)
        LblConnection.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

        Dim lblLevels As New Label With {.Text = Tx("Levels"), .AutoSize = True}
        lblLevels.SetBounds(580, 10, 60, 20)
        lblLevels.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        NumLevels.SetBounds(645, 6, 50, 24)
        NumLevels.Minimum = 0
        NumLevels.Maximum = 99
        NumLevels.Value = 0
        NumLevels.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        BtnRead.Text = Tx("Read")
        BtnRead.SetBounds(705, 5, 90, 26)
        BtnRead.Anchor = AnchorStyles.Top Or AnchorStyles.Right

        ListDrawings.SetBounds(8, 36, 770, 420)
        ListDrawings.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
        ListDrawings.View = View.Details
        ListDrawings.SmallImageList = MakeImages()

        ChkFilter.Text = Tx("Filter")
        ChkFilter.SetBounds(790, 36, 180, 22)
        ChkFilter.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        ListTypes.SetBounds(790, 60, 180, 200)
        ListTypes.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        ListTypes.CheckOnClick = True

        BtnShowSelected.Text = Tx("ShowSelected")
        BtnShowSelected.SetBounds(790, 270, 180, 28)
        BtnShowSelected.Anchor = AnchorStyles.Top Or AnchorStyles.Right

        LblStatus.SetBounds(8, 466, 500, 20)
        LblStatus.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Progress.SetBounds(8, 490, 500, 18)
        Progress.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left

        BtnOpen.Text = Tx("OpenDrafts")
        BtnOpen.SetBounds(600, 480, 180, 30)
        BtnOpen.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        BtnClose.Text = Tx("Close")
        BtnClose.SetBounds(790, 480, 180, 30)
        BtnClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.CancelButton = BtnClose

        Me.Controls.AddRange(New Control() {LblConnection, lblLevels, NumLevels, BtnRead, ListDrawings, ChkFilter, ListTypes,
                                            BtnShowSelected, LblStatus, Progress, BtnOpen, BtnClose})
    End Sub

    ''' <summary>
    ''' The image keys the list helper returns (blank placeholder art in three colours).
    ''' </summary>
    Private Function MakeImages() As ImageList
        Dim il As New ImageList With {.ImageSize = New Size(16, 16)}
        For Each entry In {Tuple.Create("ASM", Color.SteelBlue), Tuple.Create("PAR", Color.Goldenrod), Tuple.Create("DFT", Color.SeaGreen)}
            Dim bmp As New Bitmap(16, 16)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.Transparent)
                Using b As New SolidBrush(entry.Item2)
                    g.FillRectangle(b, 2, 2, 12, 12)
                End Using
            End Using
            il.Images.Add(entry.Item1, bmp)
        Next
        Return il
    End Function

    Private Sub FrmDrawingFinder_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ReadElements()
    End Sub

    ''' <summary>
    ''' Reads the active document: a part or sheet metal part lists its drawings at once, an
    ''' assembly is traversed down to the chosen number of levels (0 = all) first.
    ''' </summary>
    Friend Sub ReadElements()
        Dim app As SolidEdgeFramework_VALRETIA.Application = VALRETIATool.SEApplication
        Dim mode As BaseModelInfo.EManagedMode = VALRETIATool.ManagedMode
        If app Is Nothing Then Exit Sub

        If _Elements Is Nothing Then
            ObjectListViewHelper.InitListView(mode, ListDrawings, VALRETIATool.ToolOptions, VALRETIATool.ToolNls)
        End If
        _Elements = New ElementData(VALRETIATool.ToolOptions, VALRETIATool.ToolNls)
        _Elements.StandardElementDisplayName = Tx("DefaultElementType")
        ' One text per DocumentStatus value, because the value is used as the index.
        Dim statusCount As Integer = [Enum].GetValues(GetType(SolidEdgeFramework_VALRETIA.DocumentStatus)).Cast(Of Integer).Max + 1
        For i As Integer = 0 To statusCount - 1
            _Elements.SEStatusNames.Add(Tx("Status" & i.ToString))
        Next
        _Elements.MaximalAsmLevelToRead = CInt(NumLevels.Value)
        _Elements.DoNotActivateOccurences = _Elements.CheckPerformanceLimit(app, mode, _Elements.MaximalAsmLevelToRead)
        ModelFilter.InitModelFilter(mode, app)

        Me.Cursor = Cursors.WaitCursor
        Try
            _Elements.SetTopDocument(app, VALRETIATool.SolidEdgeVersion, mode)
            If _Elements.TopIsAssembly Then
                _Elements.ReadAssemblyElements(app)
            ElseIf _Elements.TopInfo IsNot Nothing Then
                _Elements.TopInfo.FindDraftInOpenedDocuments(app)
            End If
        Finally
            Me.Cursor = Cursors.Default
        End Try
        ModelFilter.AddFoundTypesInAssembly(_Elements)
        FillTypes()
        FillList()
        BtnShowSelected.Enabled = _Elements.TopIsAssembly
    End Sub

    Private Sub FillList()
        ObjectListViewHelper.FillListViewData(VALRETIATool.ManagedMode, _Elements, ListDrawings)
        LblStatus.Text = Tx("RowsFound", _Elements.ElementDict.Count.ToString, _Elements.GetDraftCount.ToString)
    End Sub

    ''' <summary>
    ''' The type list shows every element type found; a checked type is shown, an unchecked one is
    ''' hidden while the filter is on (ModelFilter.FilterTypes holds the hidden types).
    ''' </summary>
    Private Sub FillTypes()
        _FillingTypes = True
        ListTypes.Items.Clear()
        For Each typeName As String In ModelFilter.DisplayTypes
            ListTypes.Items.Add(typeName, Not ModelFilter.FilterTypes.Contains(typeName))
        Next
        ' Mono repaints only some refilled items after a click elsewhere (a checked type was drawn unchecked).
        ListTypes.Invalidate()
        ChkFilter.Checked = ModelFilter.FilterOn
        _FillingTypes = False
    End Sub

    ''' <summary>Hides or shows one element type in the list.</summary>
    Friend Sub ToggleType(typeName As String)
        ModelFilter.ToggleFilterType(typeName)
        FillList()
    End Sub

    ''' <summary>Switches the type filter on or off.</summary>
    Friend Sub SetFilterOn(isOn As Boolean)
        ModelFilter.FilterOn = isOn
        FillList()
    End Sub

    Private Sub ListTypes_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListTypes.ItemCheck
        If _FillingTypes Then Exit Sub
        ToggleType(ListTypes.Items(e.Index).ToString)
    End Sub

    Private Sub ChkFilter_CheckedChanged(sender As Object, e As EventArgs) Handles ChkFilter.CheckedChanged
        If _FillingTypes Then Exit Sub
        SetFilterOn(ChkFilter.Checked)
    End Sub

    Private Sub BtnRead_Click(sender As Object, e As EventArgs) Handles BtnRead.Click
        ReadElements()
    End Sub

    ''' <summary>
    ''' Shows only the occurrences of the checked rows in the assembly. Rows are keyed by the model
    ''' file; an assembly family member is keyed by "file!member" in the assembly, so both keys
    ''' are passed.
    ''' </summary>
    Friend Sub ShowOnlyChecked()
        If _Elements Is Nothing OrElse Not _Elements.TopIsAssembly Then Exit Sub
        Dim keys As New List(Of String)
        For Each row As DisplayModelInfo In ObjectListViewHelper.GetCheckedModelInfos(ListDrawings)
            If row Is Nothing Then Continue For
            If Not keys.Contains(row.ModelFile.Key) Then keys.Add(row.ModelFile.Key)
            Dim model As BaseModelInfo = _Elements.GetModelByDisplayInfo(row)
            If model IsNot Nothing AndAlso model.IsAsmFamiliy Then
                keys.Add(String.Format("{0}!{1}", model.ModelFile.FullFileName, model.FamilyName).GetHashCode.ToString)
            End If
        Next
        _Elements.ChangeOccurrenceVisibility(keys)
    End Sub

    Private Sub BtnShowSelected_Click(sender As Object, e As EventArgs) Handles BtnShowSelected.Click
        ShowOnlyChecked()
    End Sub

    ''' <summary>
    ''' Queues the checked drawings; they are opened after the command (AfterCommandRun).
    ''' </summary>
    Friend Function QueueCheckedDrafts() As Integer
        Dim info As PostActionInfo = ToolBase.ToolPostActionInfo
        info.DraftsToOpen.Clear()
        For Each row As DisplayModelInfo In ObjectListViewHelper.GetCheckedDraftModelInfos(ListDrawings)
            If row.DraftFile IsNot Nothing AndAlso row.DraftFile.FileExists AndAlso Not info.DraftsToOpen.Contains(row.DraftFile.FullFileName) Then
                info.DraftsToOpen.Add(row.DraftFile.FullFileName)
            End If
        Next
        If info.DraftsToOpen.Count > 0 Then
            info.ActivateActions()
            info.DoPostAction = True
        End If
        Return info.DraftsToOpen.Count
    End Function

    Private Sub BtnOpen_Click(sender As Object, e As EventArgs) Handles BtnOpen.Click
        QueueCheckedDrafts()
        Me.Close()
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    Private Sub FrmDrawingFinder_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Keeps the column layout (widths, visibility) in the private options.
        If _Elements IsNot Nothing Then
            ObjectListViewHelper.SaveState(VALRETIATool.ManagedMode, ListDrawings, VALRETIATool.ToolOptions)
        End If
    End Sub

#Region "Progress"
    Private Sub Elements_StartProgress(Message As String, UpperLimit As Integer) Handles _Elements.StartProgress, _Elements.RestoreProgress
        LblStatus.Text = Message
        Progress.Maximum = Math.Max(1, UpperLimit)
        Progress.Value = 0
        LblStatus.Refresh()
    End Sub

    Private Sub Elements_IncrementProgress(Val As Integer) Handles _Elements.IncrementProgress
        Progress.Value = Math.Min(Progress.Maximum, Progress.Value + Val)
    End Sub
#End Region

End Class
