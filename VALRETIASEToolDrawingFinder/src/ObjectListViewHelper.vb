' Sets up an ObjectListView that shows DisplayModelInfo rows and colours them by the check-out and
' draft state of each row. InitListView first copies the saved column widths and visibility from
' the options into the shared ColumnInfos array, then builds one column per entry and attaches the
' format handlers. FillListViewData loads the rows, and SaveState writes the column layout back to
' the options and detaches the handlers, so it must follow InitListView. Rows are coloured by the
' model file's state, while the two draft columns are coloured by the draft file's state through
' cell events.
Imports BrightIdeasSoftware

Friend Module ObjectListViewHelper

    Friend Enum EColumns
        ItemIdAndRev
        ItemName
        ModelType
        ModelName
        ElementType
        ModelFile
        Status
        DraftName
        DraftFile
    End Enum

    ''' <summary>
    ''' The array order ties each column to a slot in ListColWidth and ListColVisible, and to a
    ''' position in LV.AllColumns. RestoreTableState and SaveTableState change the width and
    ''' visibility of these shared entries.
    ''' </summary>
    Private ColumnInfos() As ColumnInfo = {New ColumnInfo(EColumns.ItemIdAndRev, "ItemIdAndRev", 0, 110, True),
                                         New ColumnInfo(EColumns.ItemName, "ItemName", 8, 110, True),
                                         New ColumnInfo(EColumns.ModelType, "IsAssembly", 7, 40, True),
                                         New ColumnInfo(EColumns.ModelName, "ModelFile.DatasetName", 5, 110, True),
                                         New ColumnInfo(EColumns.ElementType, "ElementTypeDisplayName", 1, 110, True),
                                         New ColumnInfo(EColumns.ModelFile, "ModelFile.OrigFileName", 2, 100, True),
                                         New ColumnInfo(EColumns.Status, "ModelFile.Status", 6, 90, True),
                                         New ColumnInfo(EColumns.DraftName, "DraftFile.DatasetName", 3, 120, True),
                                         New ColumnInfo(EColumns.DraftFile, "DraftFile.OrigFileName", 4, 120, True)}

    ''' <summary>
    ''' Holds the list last passed to SetObjects.
    ''' </summary>
    Private DisplList As List(Of DisplayModelInfo)
    Friend CurrentDisplayedAsmLevels As Integer

    Friend Sub InitListView(Mode As BaseModelInfo.EManagedMode, LV As ObjectListView, MyOptions As MyProgramOptions, UseNLS As VALRETIA.Framework.Text.NLS)

        LV.CheckBoxes = True
        LV.FullRowSelect = True
        LV.ShowGroups = False
        LV.AllColumns.Clear()
        ' Must run before the loop so that NewCol.Width takes the restored width and not the
        ' hard-coded default.
        RestoreTableState(ColumnInfos, MyOptions)

        For Each SrcCol As ColumnInfo In ColumnInfos
            Dim NewCol As New OLVColumn()
            NewCol.Name = System.Enum.GetName(GetType(EColumns), SrcCol.Index)
            Dim AktStringIndex As Integer
            ' LocalIndex picks the header text key. For example, ItemName has LocalIndex 8 and
            ' reads "Cmd1.ListCol8", so the header order can differ from the enum order.
            NewCol.Text = UseNLS.GetNLString("Cmd1.ListCol" & SrcCol.LocalIndex, AktStringIndex)

            NewCol.AspectName = SrcCol.SourceName
            NewCol.Groupable = False
            NewCol.MinimumWidth = 50

            If SrcCol.Index = EColumns.ModelType Then
                ' The IsAssembly column shows no text. ModeImage returns the image key "ASM" or
                ' "PAR" instead.
                NewCol.AspectToStringConverter = (Function(x) "")
                NewCol.ImageGetter = New ImageGetterDelegate(AddressOf ModeImage)
                NewCol.MinimumWidth = 20
            End If
            If SrcCol.Index = EColumns.DraftName Then
                NewCol.ImageGetter = New ImageGetterDelegate(AddressOf DraftImage)
            End If
            NewCol.Width = SrcCol.Width

            LV.AllColumns.Add(NewCol)
        Next

        LV.RebuildColumns()
        ' The handlers are attached here and removed only in SaveState. Calling InitListView twice
        ' without SaveState in between adds the handlers twice.
        AddEvents(LV)

        ' Visibility is applied by position, so it relies on AllColumns being in the same order as
        ' ColumnInfos, which the loop above guarantees.
        For i As Integer = 0 To LV.AllColumns.Count - 1
            LV.AllColumns(i).IsVisible = ColumnInfos(i).IsVisible
        Next

        LV.RebuildColumns()

    End Sub

    Friend Sub FillListViewData(Mode As BaseModelInfo.EManagedMode, ElemList As ElementData, LV As ObjectListView)

        ' ---- Set ListV data to dialog and extend tree view to specified number of Levels
        DisplList = ElemList.GenerateDisplayList()
        LV.SetObjects(DisplList)

        ' When exactly one element and one draft are found, every row is pre-checked so the user
        ' can continue at once.
        If ElemList.ElementDict.Count = 1 And ElemList.GetDraftCount() = 1 Then
            LV.CheckAll()
        End If

    End Sub

    Friend Sub SaveState(Mode As BaseModelInfo.EManagedMode, LV As ObjectListView, Options As MyProgramOptions)
        SaveTableState(LV, ColumnInfos, Options)
        RemoveEvents(LV)
    End Sub

    Friend Function GetCheckedModelInfos(ListV As ObjectListView) As List(Of DisplayModelInfo)
        Dim RetList As New List(Of DisplayModelInfo)

        For Each CheckedObject As Object In ListV.CheckedObjects
            RetList.Add(TryCast(CheckedObject, DisplayModelInfo))
        Next

        Return RetList
    End Function

    Friend Function GetCheckedDraftModelInfos(ListV As ObjectListView) As List(Of DisplayModelInfo)
        Dim RetList As New List(Of DisplayModelInfo)
        Dim ModelInfo As DisplayModelInfo
        For Each CheckedObject As Object In ListV.CheckedObjects
            ModelInfo = TryCast(CheckedObject, DisplayModelInfo)
            ' Rows without a draft are dropped, so this list can be shorter than
            ' GetCheckedModelInfos.
            If ModelInfo.HasDraft Then RetList.Add(ModelInfo)
        Next

        Return RetList
    End Function

    Public Function ModeImage(RowObject As Object) As String
        Dim DScD As DisplayModelInfo = DirectCast(RowObject, DisplayModelInfo)
        Return If(DScD.IsAssembly, "ASM", "PAR")
    End Function

    Public Function DraftImage(RowObject As Object) As String
        Dim DScD As DisplayModelInfo = DirectCast(RowObject, DisplayModelInfo)
        ' The DFT icon appears only when the row has a draft and that draft has a non-empty
        ' dataset name.
        If DScD.HasDraft And DScD.DraftFile.DatasetName <> "" Then
            Return "DFT"
        Else
            Return ""
        End If
    End Function

    Private Sub olv_FormatRow(sender As Object, e As FormatRowEventArgs)
        Dim DScD As DisplayModelInfo = DirectCast(e.Model, DisplayModelInfo)

        ' Cell events are switched on only for rows with an out-of-date or open draft. Other rows
        ' keep one colour for every cell.
        If DScD.DraftIsOutOfDate Or DScD.DraftFile.IsOpened Then
            e.UseCellFormatEvents = True
        End If

        Dim ForeGroundColor As Color = GetForeColor(DScD)
        Dim BackGroundColor As Color = GetBackColor(DScD)

        e.Item.ForeColor = ForeGroundColor
        e.Item.BackColor = BackGroundColor
    End Sub

    Private Sub olv_FormatCell(sender As Object, e As FormatCellEventArgs)
        ' Matches on the column Name, which InitListView set from the enum name, so that only the
        ' two draft columns get draft colouring.
        If e.Column.Name = System.Enum.GetName(GetType(EColumns), EColumns.DraftName) Or
            e.Column.Name = System.Enum.GetName(GetType(EColumns), EColumns.DraftFile) Then

            Dim ForeGroundColor As Color = GetForeColor(DirectCast(e.Model, DisplayModelInfo), True)
            Dim BackGroundColor As Color = GetBackColor(DirectCast(e.Model, DisplayModelInfo), True)
            e.SubItem.ForeColor = ForeGroundColor
            e.SubItem.BackColor = BackGroundColor
        End If
    End Sub

    ''' <summary>
    ''' With isDraft the draft file's flags are read, otherwise the model file's flags. Checked out
    ''' (green) wins over checked out by another user, and neither flag leaves the text black. A
    ''' missing draft file gives black.
    ''' </summary>
    Private Function GetForeColor(dmInfo As DisplayModelInfo, Optional isDraft As Boolean = False) As Color
        Dim ForeGroundColor As Color = Color.Black
        Dim IsCheckedOut As Boolean = False
        Dim IsCheckedOutOther As Boolean = False

        If isDraft Then
            If dmInfo.DraftFile IsNot Nothing Then
                IsCheckedOut = dmInfo.DraftFile.IsCheckedOut
                IsCheckedOutOther = dmInfo.DraftFile.IsCheckedOutOther
            End If
        Else
            IsCheckedOut = dmInfo.ModelFile.IsCheckedOut
            IsCheckedOutOther = dmInfo.ModelFile.IsCheckedOutOther
        End If

        If IsCheckedOut Then
            ForeGroundColor = Color.Green
        ElseIf IsCheckedOutOther Then
            ForeGroundColor = Color.FromArgb(&HFF8B1B) 'Color.Orange
        End If

        Return ForeGroundColor
    End Function

    ''' <summary>
    ''' A row whose draft file exists on disk gets AliceBlue, otherwise WhiteSmoke. For draft cells
    ''' only, an open draft overrides this with YellowGreen. An out-of-date draft that is not
    ''' checked out by another user gets LightCoral instead.
    ''' </summary>
    Private Function GetBackColor(dmInfo As DisplayModelInfo, Optional isDraft As Boolean = False) As Color
        Dim BackGroundColor As Color = Color.WhiteSmoke
        If dmInfo.DraftFile IsNot Nothing AndAlso dmInfo.DraftFile.FileExists Then
            BackGroundColor = Color.AliceBlue
            If isDraft Then
                If dmInfo.DraftFile.IsOpened Then
                    BackGroundColor = Color.YellowGreen
                    Return BackGroundColor
                ElseIf dmInfo.DraftIsOutOfDate And (Not dmInfo.DraftFile.IsCheckedOutOther) Then
                    'Linienfarbe
                    BackGroundColor = Color.LightCoral
                End If
            End If
        End If

        Return BackGroundColor
    End Function

    Private Sub AddEvents(lv As ObjectListView)
        AddHandler lv.FormatRow, AddressOf olv_FormatRow
        AddHandler lv.FormatCell, AddressOf olv_FormatCell
    End Sub

    Private Sub RemoveEvents(lv As ObjectListView)
        RemoveHandler lv.FormatRow, AddressOf olv_FormatRow
        RemoveHandler lv.FormatCell, AddressOf olv_FormatCell
    End Sub

    Private Sub RestoreTableState(columnInfos() As ColumnInfo, options As MyProgramOptions)
        Dim ToolOptions As ToolPrivateOptions = options.PrivateConfig

        ' If either saved list is shorter than the 9 column entries, both lists are rebuilt from
        ' the defaults. For example, 7 saved widths reset every column to 110, 110, 40 and so on.
        ' This also ensures the index loop below stays in range.
        If (ToolOptions.ListColWidth.Count < columnInfos.Count) Or (ToolOptions.ListColVisible.Count < columnInfos.Count) Then
            ToolOptions.ListColWidth.Clear()
            ToolOptions.ListColVisible.Clear()
            For Each SrcCol As ColumnInfo In columnInfos
                ToolOptions.ListColWidth.Add(SrcCol.Width)
                ToolOptions.ListColVisible.Add(SrcCol.IsVisible)
            Next
        End If

        For i As Integer = 0 To columnInfos.Count - 1
            ' A saved width of 0 is restored as 10, and the options are updated to match.
            If ToolOptions.ListColWidth(i) = 0 Then
                ToolOptions.ListColWidth(i) = 10
            End If
            columnInfos(i).SetWidth(ToolOptions.ListColWidth(i))
            columnInfos(i).SetVisible(ToolOptions.ListColVisible(i))
        Next
    End Sub

    Private Sub SaveTableState(LV As ObjectListView, columnInfos() As ColumnInfo, Options As MyProgramOptions)
        Dim ToolOptions As ToolPrivateOptions = Options.PrivateConfig

        ' Reads the widths and visibility back from LV by position and writes them into slots that
        ' RestoreTableState sized earlier. This relies on InitListView having run with the same
        ' options.
        For i As Integer = 0 To columnInfos.Count - 1
            columnInfos(i).SetWidth(LV.AllColumns(i).Width)
            columnInfos(i).SetVisible(LV.AllColumns(i).IsVisible)
            ToolOptions.ListColWidth(i) = columnInfos(i).Width
            ToolOptions.ListColVisible(i) = columnInfos(i).IsVisible
        Next

    End Sub

End Module

Friend Class ColumnInfo
    Private _Index As ObjectListViewHelper.EColumns
    Private _SourceName As String
    Private _LocalIndex As Integer
    Private _Width As Integer
    Private _IsVisible As Boolean

    ''' <summary>
    ''' The private constructor forces every instance to be created with all five values.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Sub New(index As ObjectListViewHelper.EColumns, sourceName As String, LocalIndex As Integer, width As Integer, isVisible As Boolean)
        _Index = index
        _SourceName = sourceName
        _LocalIndex = LocalIndex
        _Width = width
        _IsVisible = isVisible
    End Sub

    Public ReadOnly Property Index As ObjectListViewHelper.EColumns
        Get
            Return _Index
        End Get
    End Property

    Public ReadOnly Property SourceName As String
        Get
            Return _SourceName
        End Get
    End Property

    Public ReadOnly Property LocalIndex As Integer
        Get
            Return _LocalIndex
        End Get
    End Property


    Public ReadOnly Property Width As Integer
        Get
            Return _Width
        End Get
    End Property


    Public ReadOnly Property IsVisible As Boolean
        Get
            Return _IsVisible
        End Get
    End Property

    ''' <summary>
    ''' The setter is Friend so that only the helper module's restore and save steps change the
    ''' width.
    ''' </summary>
    Friend Sub SetWidth(width As Integer)
        _Width = width
    End Sub

    Friend Sub SetVisible(visible As Boolean)
        _IsVisible = visible
    End Sub
End Class
