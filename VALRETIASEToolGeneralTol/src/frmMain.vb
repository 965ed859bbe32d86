' Shows a tolerance-class dialog for a host application: a read-only grid of eight size ranges
' with four class columns, and four radio buttons placed over those columns. Load reads the saved
' settings, fills and sizes the grid, fits the window around it and restores the last class and
' window placement; closing writes them back. The chosen class lives in
' GenTolFunctions.Config.Data.LastFunction and is shown as a highlighted column. Each dimension
' clicked in the host window is handed, with the grid, to GenTolFunctions.SetDim. MainNLS, SEAppl
' and SECmd must be set before the form loads.
Option Strict Off
Option Explicit On

Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports VALRETIA
Imports VALRETIA.Math
Imports VALRETIA.IOManagement

Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Text lookup used from Load onward, so it must be assigned before the form is shown; closing
    ''' sets it back to Nothing.
    ''' </summary>
    Friend MainNLS As VALRETIA.Framework.Text.NLS

    ''' <summary>
    ''' Holds the grid's normal cell colours, which are used to clear a highlight when another class
    ''' is chosen.
    ''' </summary>
    Private GridCellStyle As New DataGridViewCellStyle

    Private m_SEAppl As SolidEdgeFramework_VALRETIA.Application
    Private m_SECommand As SolidEdgeFramework_VALRETIA.Command
    ''' <summary>
    ''' WithEvents, so assigning a new mouse through SECmd also connects Mouse_MouseDown to it.
    ''' </summary>
    Private WithEvents m_Mouse As SolidEdgeFramework_VALRETIA.Mouse

    Private SelectedButton As Integer

    Private TopDelta As Integer = 0
    Private LeftDelta As Integer = 0

    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim mLangID As Integer
        Dim Tolerances(7) As Tolerance

        ' If the lookup leaves mLangID above zero, the title falls back to the fixed English text
        ' below.
        Me.Text = MainNLS.GetNLString("Cmd1.CmdText", mLangID)
        If mLangID > 0 Then
            Me.Text = "General Tolerances"
        End If


        ' Settings must be loaded first, because LastFunction and the floating and position values
        ' are read from the config further down.
        GenTolFunctions.ReadUserSettings()

        Me.Width = 329
        Me.Height = 300

        'radiobutton1 (Klasse F)
        RadioButton1.Text = MainNLS.GetNLString("Classes.ClassFine", mLangID)
        'radiobutton2 (Klasse M)
        RadioButton2.Text = MainNLS.GetNLString("Classes.ClassMiddle", mLangID)
        'radiobutton3 (Klasse G)
        RadioButton3.Text = MainNLS.GetNLString("Classes.ClassRough", mLangID)
        'radiobutton4 (Klasse V)
        RadioButton4.Text = MainNLS.GetNLString("Classes.ClassVeryRough", mLangID)

        'set buttons to maxwidth
        Dim sizeTemp As Size
        ' The four buttons share the widest preferred width. The class columns are later sized
        ' from this same value, so every label fits over its column.
        sizeTemp = RadioButton1.PreferredSize()
        Dim ButtonWidth As Integer = sizeTemp.Width
        sizeTemp = RadioButton2.PreferredSize()
        ButtonWidth = System.Math.Max(ButtonWidth, sizeTemp.Width)
        sizeTemp = RadioButton3.PreferredSize()
        ButtonWidth = System.Math.Max(ButtonWidth, sizeTemp.Width)
        sizeTemp = RadioButton4.PreferredSize()
        ButtonWidth = System.Math.Max(ButtonWidth, sizeTemp.Width)
        RadioButton1.Width = ButtonWidth
        RadioButton2.Width = ButtonWidth
        RadioButton3.Width = ButtonWidth
        RadioButton4.Width = ButtonWidth

        Dim Index As Integer = 0
        ' Eight rows fill indices 0 to 7 of Tolerances. The range text comes from the
        ' "Classes.Range" pattern with the two bounds filled in, followed by the four class values
        ' in button order. A dash marks a class with no value for that range.
        Tolerances(Index) = New Tolerance(MainNLS.GetNLString("Classes.Range", mLangID, "0,5", "3"), "±0,05", "±0,1", "±0,2", "-")
        Index += 1
        Tolerances(Index) = New Tolerance(MainNLS.GetNLString("Classes.Range", mLangID, "3", "6"), "±0,05", "±0,1", "±0,3", "±0,5")
        Index += 1
        Tolerances(Index) = New Tolerance(MainNLS.GetNLString("Classes.Range", mLangID, "6", "30"), "±0,1", "±0,2", "±0,5", "±1")
        Index += 1
        Tolerances(Index) = New Tolerance(MainNLS.GetNLString("Classes.Range", mLangID, "30", "120"), "±0,15", "±0,3", "±0,8", "±1,5")
        Index += 1
        Tolerances(Index) = New Tolerance(MainNLS.GetNLString("Classes.Range", mLangID, "120", "400"), "±0,2", "±0,5", "±1,2", "±2,5")
        Index += 1
        Tolerances(Index) = New Tolerance(MainNLS.GetNLString("Classes.Range", mLangID, "400", "1000"), "±0,3", "±0,8", "±2", "±4")
        Index += 1
        Tolerances(Index) = New Tolerance(MainNLS.GetNLString("Classes.Range", mLangID, "1000", "2000"), "±0,5", "±1,2", "±3", "±6")
        Index += 1
        Tolerances(Index) = New Tolerance(MainNLS.GetNLString("Classes.Range", mLangID, "2000", "4000"), "-", "±2", "±4", "±8")

        ' The code below assumes the bound columns come out as column 0 for the range and columns
        ' 1 to 4 for the classes.
        DataGridTol.DataSource = Tolerances

        Dim Column As Integer
        For Column = 0 To DataGridTol.Columns.Count - 1
            DataGridTol.Columns(Column).SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        ' Captured before any class column is highlighted, so these are the unhighlighted colours
        ' that RadioButton_CheckedChanged restores.
        GridCellStyle.BackColor = DataGridTol.Columns(1).DefaultCellStyle.BackColor
        GridCellStyle.ForeColor = DataGridTol.Columns(1).DefaultCellStyle.ForeColor

        DataGridTol.SelectionMode = DataGridViewSelectionMode.FullColumnSelect
        ' The range column takes its widest cell plus 10 pixels of padding.
        DataGridTol.Columns(0).Width = DataGridTol.Rows.Cast(Of DataGridViewRow).Max(Function(r) r.Cells(0).PreferredSize.Width) + 10 ' = GetPreferredWidth(AllCellsExceptHeader), which Mono answers with 5
        DataGridTol.Columns(1).Width = ButtonWidth + 4
        DataGridTol.Columns(2).Width = ButtonWidth + 4
        DataGridTol.Columns(3).Width = ButtonWidth + 4
        DataGridTol.Columns(4).Width = ButtonWidth + 4

        DataGridTol.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridTol.Columns(0).DefaultCellStyle.BackColor = SystemColors.Info
        DataGridTol.Columns(0).DefaultCellStyle.ForeColor = SystemColors.InfoText

        ' Grid top, plus grid height, plus a 5-pixel margin, plus the border and title height (the
        ' window size minus its client size). For example, a 300-pixel window with a 261-pixel
        ' client area adds 39.
        Me.Height = DataGridTol.Top + DataGridTol.PreferredSize.Height + 5 + (Me.Height - Me.ClientSize.Height)
        Me.Width = DataGridTol.Left + DataGridTol.PreferredSize.Width + 5 + (Me.Width - Me.ClientSize.Width)

        ' Each button starts where the previous column ends, so button n sits directly over class
        ' column n.
        RadioButton1.Left = DataGridTol.Left + DataGridTol.Columns(0).Width
        RadioButton2.Left = RadioButton1.Left + DataGridTol.Columns(1).Width
        RadioButton3.Left = RadioButton2.Left + DataGridTol.Columns(2).Width
        RadioButton4.Left = RadioButton3.Left + DataGridTol.Columns(3).Width

        ' Selecting a button restores the saved class. An unknown saved value falls back to the
        ' first class.
        Select Case GenTolFunctions.Config.Data.LastFunction
            Case GenTolData.FunctionType.Fine
                RadioButton1.Select()
            Case GenTolData.FunctionType.Middle
                RadioButton2.Select()
            Case GenTolData.FunctionType.Rough
                RadioButton3.Select()
            Case GenTolData.FunctionType.VeryRough
                RadioButton4.Select()
            Case Else
                RadioButton1.Select()
        End Select

        ' Errors are swallowed, so a missing status bar or an unset application does not stop the
        ' form from loading.
        Try
            m_SEAppl.StatusBar = MainNLS.GetNLString("MessageText.SelectDim", mLangID)
        Catch ex As Exception
        End Try

        WindowFloat.Checked = GenTolFunctions.Config.Data.FormFloating

        MenuStrip1.ShowItemToolTips = True
        If WindowFloat.Checked Then
            WindowFloat.Image = ImagesPin.Images.Item(1)
            WindowFloat.ToolTipText = MainNLS.GetNLString("ToolTips.WindowBind", mLangID)
            WindowFloat.BackColor = Color.White
        Else
            WindowFloat.Image = ImagesPin.Images.Item(0)
            WindowFloat.ToolTipText = MainNLS.GetNLString("ToolTips.WindowUnBind", mLangID)
            WindowFloat.BackColor = Color.White
        End If

        ' Places the form as docked or floating, using the saved position.
        ToolBase.SetFormMode(Me, m_SEAppl, False, GenTolFunctions.Config.Data.FormFloating, GenTolFunctions.Config.Data.FormLeft, GenTolFunctions.Config.Data.FormTop)

        Try
            ' Shows existing dimensions only in part and sheet-metal environments. Any failure
            ' while reading the environment is ignored.
            Select Case m_SEAppl.ActiveEnvironment
                Case "Part", "SheetMetal"
                    Show3DDimensions()
                Case Else
            End Select
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Placement is read into the config before SaveUserSettings, so the window's current
        ' position and mode are what get stored.
        ToolBase.GetCurrentLocation(Me, GenTolFunctions.Config.Data.FormFloating, GenTolFunctions.Config.Data.FormLeft, GenTolFunctions.Config.Data.FormTop)

        GenTolFunctions.SaveUserSettings()

        MainNLS = Nothing

        ToolBase.ReleaseCOM(m_Mouse)
        Try
            ' Ends the host command. If no command was set, the resulting exception is swallowed,
            ' so closing always finishes.
            m_SECommand.Done = True
        Catch ex As Exception

        End Try

        m_SEAppl = Nothing
    End Sub

    Public Property SEAppl() As SolidEdgeFramework_VALRETIA.Application
        Get
            SEAppl = m_SEAppl
        End Get
        Set(ByVal Value As SolidEdgeFramework_VALRETIA.Application)
            m_SEAppl = Value
        End Set
    End Property

    Public Property SECmd() As SolidEdgeFramework_VALRETIA.Command
        Get
            SECmd = m_SECommand
        End Get
        Set(ByVal Value As SolidEdgeFramework_VALRETIA.Command)
            ' Passing Nothing clears only the command; the mouse and its event connection are left
            ' as they are.
            If Value Is Nothing Then
                m_SECommand = Nothing
                Exit Property
            End If
            m_SECommand = Value
            ' Takes the command's mouse, then resets its locate filter to a single entry so that
            ' only that kind of object can be picked.
            m_Mouse = m_SECommand.Mouse
            m_Mouse.WindowTypes = 1
            m_Mouse.LocateMode = 1
            m_Mouse.ClearLocateFilter()
            m_Mouse.AddToLocateFilter(34)
        End Set
    End Property

    Private Sub Mouse_MouseDown(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) Handles m_Mouse.MouseDown
        Dim FeatureType As ObjectType
        Dim Dim3D As Dimension

        If pGraphicDispatch Is Nothing Then
            Exit Sub
        End If

        ' The picked object arrives as a plain Object, so its Type property is read by late-bound
        ' reflection.
        FeatureType = pGraphicDispatch.GetType.InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, pGraphicDispatch, Nothing)
        ' Only dimensions are acted on; balloons and every other type are ignored.
        Select Case FeatureType
            Case ObjectType.igBalloon
            Case ObjectType.igDimension
                Dim3D = CType(pGraphicDispatch, Dimension)
                Call GenTolFunctions.SetDim(Dim3D, Me.DataGridTol, Me.MainNLS)
            Case Else
        End Select

    End Sub


    Private Sub WindowFloat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WindowFloat.Click
        Dim mLangID As Integer

        ' Stores the button's check state as it is when the click is handled.
        GenTolFunctions.Config.Data.FormFloating = WindowFloat.Checked

        If WindowFloat.Checked Then
            WindowFloat.Image = ImagesPin.Images.Item(1)
            WindowFloat.ToolTipText = MainNLS.GetNLString("ToolTips.WindowBind", mLangID)
            WindowFloat.BackColor = Color.White

        Else
            WindowFloat.Image = ImagesPin.Images.Item(0)
            WindowFloat.ToolTipText = MainNLS.GetNLString("ToolTips.WindowUnBind", mLangID)
            WindowFloat.BackColor = Color.White
        End If

        ' The form is hidden while SetFormMode switches between docked and floating, then shown
        ' again.
        Me.Hide()

        ToolBase.SetFormMode(Me, m_SEAppl, True, GenTolFunctions.Config.Data.FormFloating, GenTolFunctions.Config.Data.FormLeft, GenTolFunctions.Config.Data.FormTop)

        Me.Show()
    End Sub

    Private Sub RadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged, RadioButton2.CheckedChanged, RadioButton3.CheckedChanged, RadioButton4.CheckedChanged
        ' The event also fires for the button that loses its check. That call writes its own class
        ' to LastFunction, and because it is unchecked its loop clears every highlight.
        Dim ThisButton As RadioButton = sender

        Select Case ThisButton.Name
            Case "RadioButton1"
                GenTolFunctions.Config.Data.LastFunction = GenTolData.FunctionType.Fine
            Case "RadioButton2"
                GenTolFunctions.Config.Data.LastFunction = GenTolData.FunctionType.Middle
            Case "RadioButton3"
                GenTolFunctions.Config.Data.LastFunction = GenTolData.FunctionType.Rough
            Case "RadioButton4"
                GenTolFunctions.Config.Data.LastFunction = GenTolData.FunctionType.VeryRough
        End Select

        Dim Col As Integer
        ' Column 0 holds the range and is never recoloured. The highlighted column is LastFunction
        ' + 1, so a LastFunction of 2 highlights column 3.
        For Col = 1 To DataGridTol.ColumnCount - 1
            If ThisButton.Checked And Col = GenTolFunctions.Config.Data.LastFunction + 1 Then
                DataGridTol.Columns(Col).DefaultCellStyle.ForeColor = SystemColors.HighlightText
                DataGridTol.Columns(Col).DefaultCellStyle.BackColor = SystemColors.Highlight
            Else
                DataGridTol.Columns(Col).DefaultCellStyle.ForeColor = GridCellStyle.ForeColor
                DataGridTol.Columns(Col).DefaultCellStyle.BackColor = GridCellStyle.BackColor
            End If
        Next
        DataGridTol.Invalidate() ' Mono does not repaint the grid when a column's DefaultCellStyle colours change

    End Sub

    'Set 3d Dimensions
    Public Sub Show3DDimensions()
        ' The selection collection is 1-based. Each item sits in its own Try, so an item that
        ' cannot show dimensions is skipped without stopping the rest.
        If m_SEAppl.ActiveWindow.SelectSet.Count > 0 Then
            For Index As Integer = 1 To m_SEAppl.ActiveWindow.SelectSet.Count
                Try
                    m_SEAppl.ActiveWindow.SelectSet.Item(Index).ShowDimensions = True
                Catch ex As Exception

                End Try
            Next
        End If

    End Sub

End Class
