' Provides the floating tool window of a dimension editor for Solid Edge: eight collapsible button
' groups, each button tagged with an edit function, plus a drop-down for tolerance or callout
' display variants. Clicking a button records the active function and group in PrivateOptions and
' highlights that button. A later mouse click on a dimension in the host window passes that
' function and the drop-down index to DimEdFunctions.SetDim. Group layout, buttons per row,
' favorites, collapsed states and window placement are read from PrivateOptions on load and
' written back on closing. SECmd and PrivateOptions must be set before the form loads, because the
' Load handler and the mouse events use them.
Option Compare Text
Option Strict Off
Option Explicit On


Imports SolidEdgeFramework_VALRETIA
Imports VALRETIATool
Imports Guifreaks.Navisuite
Imports SolidEdgeFrameworkSupport_VALRETIA


''' <summary>
''' Each NaviGroup's Tag holds its group id and each button's Tag holds its function id, and every
''' lookup below (GetButton, GetNaviGroupFromForm, GetGroupIdFromButton) relies on those two tags
''' instead of on control names.
''' </summary>
Friend Class FrmMainGroups
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Host command object; its Done flag is set when the form closes.
    ''' </summary>
    Private _SECommand As Command
    ''' <summary>
    ''' Declared WithEvents so that Mouse_MouseDown receives clicks from the host window; it is
    ''' assigned only through the SECmd setter.
    ''' </summary>
    Private WithEvents _Mouse As Mouse

    ''' <summary>
    ''' Count dialog; it is only non-Nothing while a MultiplyXn or MultiplyXnFullCircle click is
    ''' being handled, and FormClosing disposes it if it is still open.
    ''' </summary>
    Private _DimCountForm As frmDimCount
    ''' <summary>
    ''' Stays True until SetDim first reports a changed dimension; after that, every button click
    ''' opens an undo transaction.
    ''' </summary>
    Private _IsFirstChange As Boolean = True
    ''' <summary>
    ''' Number of 40-pixel buttons per row; it drives both the form width and the row count of every
    ''' group, and is kept between _MinButtonsInLine and _MaxButtonsInLine.
    ''' </summary>
    Private _ButtonsInLine As Integer = 4
    ''' <summary>
    ''' Keeps NaviGroup_Resize from resizing the form until Load has read the options and begins
    ''' building the groups.
    ''' </summary>
    Private _StartResize As Boolean = False
    Private Const _MaxButtonsInLine As Integer = 7
    Private Const _MinButtonsInLine As Integer = 3
    Private Const _BUTTON_BORDER As Integer = 3
    Private Const _BUTTON_SIZE As Integer = 40
    ''' <summary>
    ''' Fallback captions, indexed by group Tag (0 to 7); an entry is replaced when its language
    ''' string is found.
    ''' </summary>
    Private _GroupHeader() As String = {"Gruppe 1", "Gruppe 2", "Gruppe 3", "Gruppe 4", "Gruppe 5", "Gruppe 6", "Gruppe 7", "Gruppe 8"}

    ''' <summary>
    ''' Item lists for the tolerance drop-down, one per function that uses it; they are filled once
    ''' by InitToleranceTextLists and bound as DataSource by InitToleranceDropDown.
    ''' </summary>
    Private _TolListTexts As String()
    Private _ClassListTexts As String()
    Private _HoleShaftListTexts As String()
    Private _CalloutListTexts As String()

    ''' <summary>
    ''' Assigning a command hooks its Mouse object for events and sets up the locate filter;
    ''' assigning Nothing clears only the command and leaves _Mouse hooked.
    ''' </summary>
    Public Property SECmd As Command
        Get
            Return _SECommand
        End Get
        Set(value As Command)
            If value Is Nothing Then
                _SECommand = Nothing
                Exit Property
            End If
            _SECommand = value
            ' Assigning the WithEvents field attaches Mouse_MouseDown to this command's mouse.
            _Mouse = _SECommand.Mouse
            _Mouse.WindowTypes = 1
            _Mouse.LocateMode = 1
            ' The filter is cleared before the single locate type is added, so a reassigned
            ' command does not keep filters from an earlier setup.
            _Mouse.ClearLocateFilter()
            _Mouse.AddToLocateFilter(34)
        End Set
    End Property

    ''' <summary>
    ''' True only while the tolerance drop-down list is open; the DropDown and DropDownClosed
    ''' handlers set and reset it.
    ''' </summary>
    Friend Property DisableFormToTop As Boolean = False
    Friend Property PrivateOptions As ToolPrivatePreferences

    ''' <summary>
    ''' On activation, focus goes to the drop-down if it is enabled; otherwise it goes to the button
    ''' of the last function.
    ''' </summary>
    Private Sub frmMainGroups_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        If DropDwnToleranceDisplay.Enabled = True Then
            DropDwnToleranceDisplay.Focus()
        Else
            Try
                ' When the drop-down is disabled, it is enabled just long enough to take focus,
                ' focus is then moved to the last function's button, and the drop-down is disabled
                ' again; any failure, such as missing options, is ignored.
                Dim btnFunc As Button = GetButton(PrivateOptions.LastGroup, PrivateOptions.LastFunction)
                If btnFunc IsNot Nothing Then
                    DropDwnToleranceDisplay.Enabled = True
                    DropDwnToleranceDisplay.Focus()
                    btnFunc.Focus()
                    DropDwnToleranceDisplay.Enabled = False
                End If
            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Hovering over the form gives it focus, so keyboard input reaches the tool window without a
    ''' click.
    ''' </summary>
    Private Sub frmMain_MouseEnter(eventSender As Object, eventArgs As EventArgs) Handles Me.MouseEnter
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Load order matters: options are normalised, the groups and buttons are built, then the
    ''' drop-down lists, and only then can the last function's button be found and highlighted.
    ''' </summary>
    Private Sub frmMainGroups_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim nlsReturn As Integer
        ' GetNLString reports success as 0 in nlsReturn; any positive value falls back to the
        ' fixed English title.
        Me.Text = ToolNls.GetNLString("Cmd1.CmdText", nlsReturn)
        If nlsReturn > 0 Then Me.Text = "Dimension Editor"

        Dim thisApp As SolidEdgeFramework_VALRETIA.Application = SEApplication

        _ButtonsInLine = PrivateOptions.ButtonInRow
        ' Counts of zero or below are replaced by defaults of 6 and 8 for the two MultiplyXn
        ' functions before any count string is generated.
        If PrivateOptions.DimCountNumber <= 0 Then
            PrivateOptions.DimCountNumber = 6
        End If
        If PrivateOptions.DimCount360Number <= 0 Then
            PrivateOptions.DimCount360Number = 8
        End If
        ' A saved row width outside 3..7 is reset to the minimum of 3, not to the field's initial
        ' 4.
        If (_ButtonsInLine > _MaxButtonsInLine) Or (_ButtonsInLine < _MinButtonsInLine) Then
            _ButtonsInLine = _MinButtonsInLine
        End If

        ' Resizing is enabled before the groups are built, so each height set during
        ' CreateNaviGroups resizes the form to fit.
        _StartResize = True
        CreateNaviGroups()
        ' The text arrays must exist before InitToleranceDropDown binds one of them as DataSource.
        InitToleranceTextLists()
        InitToleranceDropDown(DropDwnToleranceDisplay, PrivateOptions.LastFunction)
        InitCountStrings(PrivateOptions.LastFunction)
        ' If the saved function no longer has a button in the saved group, the selection falls
        ' back to function 0 in group 1, and that button is highlighted instead.
        Dim btn As Button = GetButton(PrivateOptions.LastGroup, PrivateOptions.LastFunction)
        If btn IsNot Nothing Then
            ButtonAppearance(btn, True)
        Else
            PrivateOptions.LastFunction = 0
            PrivateOptions.LastGroup = 1
            btn = GetButton(PrivateOptions.LastGroup, PrivateOptions.LastFunction)
            ButtonAppearance(btn, True)
        End If
        ' The pin button mirrors the saved floating mode: the image, the tooltip and the checked
        ' state are set the same way as in WindowFloat_Click.
        WindowFloat.Checked = PrivateOptions.FormFloating
        Me.MenuStrip1.ShowItemToolTips = True
        If WindowFloat.Checked = True Then
            WindowFloat.Image = Me.ImagesPin.Images(1)                              '--------- Standard Vorgabe Pinnadel herausgezogen
            WindowFloat.ToolTipText = ToolNls.GetNLString("ToolTips.WindowBind", nlsReturn)
            WindowFloat.BackColor = Color.White
        Else
            WindowFloat.Image = Me.ImagesPin.Images(0)                              '--------- Standard Vorgabe Pinnadel hineingedrückt
            WindowFloat.ToolTipText = ToolNls.GetNLString("ToolTips.WindowUnBind", nlsReturn)
            WindowFloat.BackColor = Color.White
        End If

        ' False here, while WindowFloat_Click passes True, is the only difference between the
        ' initial placement and a later switch of mode.
        SetFormMode(Me, SEApplication, False, PrivateOptions.FormFloating, PrivateOptions.FormLeft, PrivateOptions.FormTop)
        Try
            ' Option Compare Text makes these environment names match case-insensitively; in part
            ' and sheet metal environments the dimensions of the selected items are shown.
            Select Case VALRETIATool.SEApplication.ActiveEnvironment
                Case "Part", "SheetMetal"
                    Show3DDimensions()
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves window placement, row width and each group's collapsed state (by group Tag) before
    ''' ToolOptions.SaveMyUserChanges writes them out.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        GetCurrentLocation(Me, SEApplication, PrivateOptions.FormFloating, PrivateOptions.FormLeft, PrivateOptions.FormTop)
        PrivateOptions.ButtonInRow = _ButtonsInLine
        For Each item As Object In Me.Controls
            If TypeOf item Is NaviGroup Then
                ' GroupCollapsed is indexed by the group Tag; CreateNaviGroups has already grown
                ' the list to at least eight entries, so tags 0 to 7 are valid.
                PrivateOptions.GroupCollapsed.Item(CType(CType(item, NaviGroup).Tag, Integer)) = Not CType(item, NaviGroup).Expanded
            End If
        Next
        ToolOptions.SaveMyUserChanges()

        ' The count dialog is only open here if closing happens while a MultiplyXn click is in
        ' progress; otherwise the click handler has already disposed it and set the field to
        ' Nothing.
        If _DimCountForm IsNot Nothing Then
            _DimCountForm.Close()
            _DimCountForm.Dispose()
        End If
        ' The COM mouse is released before the command is marked Done; a failure to set Done is
        ' ignored.
        ReleaseCOM(_Mouse)
        Try
            _SECommand.Done = True
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Any group changing size recomputes the whole form: width = buttons per row × 40 + 2 + the
    ''' frame width; height = menu strip + frame height + the heights of all eight groups.
    ''' </summary>
    Private Sub NaviGroup_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles NaviGroup1.Resize, NaviGroup2.Resize, NaviGroup3.Resize, NaviGroup4.Resize, NaviGroup5.Resize, NaviGroup6.Resize, NaviGroup7.Resize, NaviGroup8.Resize
        If _StartResize Then

            ' Me.Width - DisplayRectangle.Width is the non-client width. With 4 buttons per row
            ' the client area becomes 4 × 40 + 2 = 162 pixels.
            Me.Width = _ButtonsInLine * _BUTTON_SIZE + 2 + Me.Width - Me.DisplayRectangle.Width
            Me.Height = MenuStrip1.Height + Me.Height - Me.DisplayRectangle.Height + NaviGroup1.Height + NaviGroup2.Height + NaviGroup3.Height + NaviGroup4.Height + NaviGroup5.Height + NaviGroup6.Height + NaviGroup7.Height + NaviGroup8.Height
            ' The drop-down is kept 3 pixels from each side of a group.
            DropDwnToleranceDisplay.Width = NaviGroup1.Width - 6
        End If
    End Sub

    ''' <summary>
    ''' Expands every group on the form; each Expand can raise a Resize, which makes the form
    ''' taller.
    ''' </summary>
    Private Sub TSMExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMExpand.Click
        For Each item As Object In Me.Controls
            If TypeOf item Is NaviGroup Then
                CType(item, NaviGroup).Expand()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collapses every group except the one holding the current function, which is expanded so that
    ''' its highlighted button stays visible.
    ''' </summary>
    Private Sub TSMCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMCollapse.Click
        For Each item As Object In Me.Controls
            Me.SuspendLayout()
            If TypeOf item Is NaviGroup Then
                If CType(item, NaviGroup).Tag <> PrivateOptions.LastGroup Then
                    CType(item, NaviGroup).Collapse()
                Else
                    CType(item, NaviGroup).Expand()
                End If
            End If
            Me.ResumeLayout()
        Next
    End Sub

    ''' <summary>
    ''' Adds one button per row (up to 7), recomputes every group's height, and enables or disables
    ''' the width menu items at the limits.
    ''' </summary>
    Private Sub TSMWider_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMWider.Click
        If _ButtonsInLine < _MaxButtonsInLine Then
            _ButtonsInLine += 1
            SetNewExpandedHeight()
            ' Changing NaviGroup1's width raises its Resize event when the size actually changes,
            ' and that handler recalculates the form width from _ButtonsInLine.
            NaviGroup1.Width = 100
            TSMSmaller.Enabled = True
            If _ButtonsInLine >= _MaxButtonsInLine Then TSMWider.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Mirror of TSMWider_Click: removes one button per row, down to 3.
    ''' </summary>
    Private Sub TSMSmaller_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMSmaller.Click
        If (_ButtonsInLine > _MinButtonsInLine) Then
            _ButtonsInLine -= 1
            SetNewExpandedHeight()
            NaviGroup1.Width = 100
            TSMWider.Enabled = True
            If _ButtonsInLine <= _MinButtonsInLine Then TSMSmaller.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Recomputes each group's expanded height for the current row width, then reapplies the saved
    ''' collapsed state; the group of the last function is always expanded.
    ''' </summary>
    Private Sub SetNewExpandedHeight()
        Dim tmpCtrl As Object
        Dim grp As NaviGroup = Nothing
        Dim fly As FlowLayoutPanel = Nothing
        Dim NewTop As Integer
        Dim GroupId As Integer

        For Each tmpCtrl In Me.Controls
            If TypeOf tmpCtrl Is NaviGroup Then
                grp = CType(tmpCtrl, NaviGroup)
                Try
                    ' Each group's buttons are in its first FlowLayoutPanel; if none is found, fly
                    ' is Nothing and the exception is swallowed, so that group is skipped.
                    For Each child As Object In grp.Controls
                        If TypeOf child Is FlowLayoutPanel Then
                            fly = CType(child, FlowLayoutPanel)
                            Exit For
                        End If
                    Next
                    NewTop = GetHeightFromButtons(grp, fly.Controls.Count)
                    ' The dimension-type group also holds the tolerance drop-down, so its flow
                    ' panel gets a fixed height and the drop-down's height is added below it.
                    If grp.Tag = DimEdFunctions.ENavGroups.NGDimType Then
                        fly.Height = NewTop
                        NewTop += GetHeightFromToleranceDisplay(NewTop, fly.Width)
                        grp.ExpandedHeight = NewTop
                        grp.Height = grp.ExpandedHeight
                    Else
                        grp.ExpandedHeight = NewTop
                        grp.Height = grp.ExpandedHeight
                    End If
                    GroupId = CType(CType(tmpCtrl, NaviGroup).Tag, Integer)
                    ' A group is expanded if it was not saved as collapsed or if it holds the
                    ' active function.
                    If (PrivateOptions.GroupCollapsed(GroupId) = False) Or (GroupId = PrivateOptions.LastGroup) Then
                        tmpCtrl.Expand()
                    Else
                        tmpCtrl.Collapse()
                    End If

                Catch ex As Exception
                End Try
            End If
        Next
    End Sub
    ''' <summary>
    ''' Handler for every function button, including favorites: it moves the highlight, records the
    ''' function and its group, runs count-specific setup, reconfigures the drop-down and updates
    ''' the status bar.
    ''' </summary>
    Private Sub Buttons_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim thisControl As Button = CType(eventSender, Button)
        ' The old highlight is found through the stored group, so a favorite copy and its
        ' home-group button are treated as separate buttons.
        Dim btnFunc As Button = GetButton(PrivateOptions.LastGroup, PrivateOptions.LastFunction)
        If btnFunc IsNot Nothing Then ButtonAppearance(btnFunc, False)
        Dim numberFunction As Integer = CType(CType(eventSender, Button).Tag, Integer)
        PrivateOptions.LastFunction = numberFunction
        ' The group comes from the clicked button's parent chain, so clicking a favorite records
        ' the favorites group, not the function's home group.
        PrivateOptions.LastGroup = GetGroupIdFromButton(thisControl)

        ButtonAppearance(CType(eventSender, Button), True)


        Select Case numberFunction
            Case DimEdFunctions.EDimFunctions.MultiplyX2
                ' Fixed multipliers generate their count strings directly; only the two n-variants
                ' ask for a number.
                PredefinedPräfixOrSuffix_1100.GenerateCountStrings(2, PrivateOptions, False)
            Case DimEdFunctions.EDimFunctions.MultiplyX4
                PredefinedPräfixOrSuffix_1100.GenerateCountStrings(4, PrivateOptions, False)
            Case DimEdFunctions.EDimFunctions.MultiplyXn, DimEdFunctions.EDimFunctions.MultiplyXnFullCircle
                ' The modal count dialog reads and updates PrivateOptions; afterwards the count
                ' strings are regenerated with the count for the chosen variant, and the
                ' full-circle flag is passed only for MultiplyXnFullCircle.
                _DimCountForm = New frmDimCount()
                _DimCountForm.PrivateOptions = PrivateOptions
                _DimCountForm.XPos = Me.Left + 50
                _DimCountForm.YPos = Me.Top + 50
                _DimCountForm.Func = numberFunction
                _DimCountForm.ShowDialog(Me)
                PredefinedPräfixOrSuffix_1100.GenerateCountStrings(If(numberFunction = DimEdFunctions.EDimFunctions.MultiplyXn, PrivateOptions.DimCountNumber, PrivateOptions.DimCount360Number), PrivateOptions, numberFunction = DimEdFunctions.EDimFunctions.MultiplyXnFullCircle)
                ' The tooltip is refreshed on the home-group button, because GetButton(CommandID)
                ' only searches groups 1 to 7.
                Dim tmpBtn As Button = GetButton(If(numberFunction = DimEdFunctions.EDimFunctions.MultiplyXn, DimEdFunctions.EDimFunctions.MultiplyXn, DimEdFunctions.EDimFunctions.MultiplyXnFullCircle))
                ToolTip.SetToolTip(tmpBtn, DimEdFunctions.GetSpecialToolTip(If(numberFunction = DimEdFunctions.EDimFunctions.MultiplyXn, DimEdFunctions.EDimFunctions.MultiplyXn, DimEdFunctions.EDimFunctions.MultiplyXnFullCircle), PrivateOptions, VALRETIATool.ToolNls))
                _DimCountForm.Close()
                _DimCountForm.Dispose()
                ' The field is cleared so that FormClosing does not close or dispose the dialog
                ' again.
                _DimCountForm = Nothing
        End Select
        ' Rebinding the drop-down after every click enables it only for the four functions that
        ' have a list and restores that function's saved choice.
        InitToleranceDropDown(DropDwnToleranceDisplay, PrivateOptions.LastFunction)
        If DropDwnToleranceDisplay.Enabled Then
            DropDwnToleranceDisplay.Focus()
            ' When a favorite needing the drop-down is clicked, the dimension-type group that
            ' contains the drop-down is expanded so it can be seen.
            If PrivateOptions.LastGroup = DimEdFunctions.ENavGroups.NGFavorites Then
                For Each ctrl As Object In Me.Controls
                    If TypeOf ctrl Is NaviGroup Then
                        If CType(ctrl, NaviGroup).Tag = DimEdFunctions.ENavGroups.NGDimType Then
                            CType(ctrl, NaviGroup).Expand()
                            Exit For
                        End If
                    End If
                Next
            End If
        Else
            Try
                thisControl.Focus()
            Catch
            End Try
        End If
        ' Status text is the clicked button's tooltip plus a hint about which kind of dimension to
        ' pick.
        SetStatusBar(thisControl, PrivateOptions.LastFunction)
        ' No undo transaction is opened until a dimension has actually been changed once; from
        ' then on, each click opens one named after the form caption.
        If _IsFirstChange = False Then
            CType(VALRETIATool.ToolCommandHandler.ToolSECommand, SolidEdgeFramework_VALRETIA.ISECommandEx).BeginUndoTransaction(Me.Text)
        End If

    End Sub

    ''' <summary>
    ''' The located object's Type is read by late binding through reflection; only dimensions are
    ''' edited, with the active function and the drop-down's current index.
    ''' </summary>
    Private Sub Mouse_MouseDown(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) Handles _Mouse.MouseDown
        If pGraphicDispatch IsNot Nothing Then
            Dim objType = CType(pGraphicDispatch.GetType().InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, pGraphicDispatch, Nothing), ObjectType)
            Select Case objType
                Case ObjectType.igDimension
                    Dim SEDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension = CType(pGraphicDispatch, SolidEdgeFrameworkSupport_VALRETIA.Dimension)
                    ' SelectedIndex is -1 when the drop-down is disabled, so functions without a
                    ' list receive -1.
                    If DimEdFunctions.SetDim(PrivateOptions.LastFunction, DropDwnToleranceDisplay.SelectedIndex, SEDim, PrivateOptions) Then _IsFirstChange = False
                Case ObjectType.igBalloon
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Toggles floating mode: the pin image and tooltip are updated, and the form is hidden, placed
    ''' in the new mode and shown again.
    ''' </summary>
    Private Sub WindowFloat_Click(sender As Object, e As EventArgs) Handles WindowFloat.Click
        PrivateOptions.FormFloating = WindowFloat.Checked
        Dim nlsReturn As Integer
        If WindowFloat.Checked = True Then
            WindowFloat.Image = Me.ImagesPin.Images(1)                              '--------- Standard Vorgabe Pinnadel herausgezogen
            WindowFloat.ToolTipText = ToolNls.GetNLString("ToolTips.WindowBind", nlsReturn)
            WindowFloat.BackColor = Color.White
        Else
            WindowFloat.Image = Me.ImagesPin.Images(0)                              '--------- Standard Vorgabe Pinnadel hineingedrückt
            WindowFloat.ToolTipText = ToolNls.GetNLString("ToolTips.WindowUnBind", nlsReturn)
            WindowFloat.BackColor = Color.White

        End If
        ' The form is hidden around SetFormMode and then shown again in the new mode.
        Me.Hide()
        SetFormMode(Me, SEApplication, True, PrivateOptions.FormFloating, PrivateOptions.FormLeft, PrivateOptions.FormTop)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Each function with a list keeps its own remembered index, so switching between functions
    ''' restores each one's last choice.
    ''' </summary>
    Private Sub DropDwnToleranceDisplay_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles DropDwnToleranceDisplay.SelectionChangeCommitted
        If PrivateOptions.LastFunction = DimEdFunctions.EDimFunctions.DimValueTolerance Then
            PrivateOptions.LastTolFunction = DropDwnToleranceDisplay.SelectedIndex
        ElseIf PrivateOptions.LastFunction = DimEdFunctions.EDimFunctions.DimValueTolClass Then
            PrivateOptions.LastClassFunction = DropDwnToleranceDisplay.SelectedIndex
        ElseIf PrivateOptions.LastFunction = DimEdFunctions.EDimFunctions.DimValueHoleShaft Then
            PrivateOptions.LastHoleShaftFunction = DropDwnToleranceDisplay.SelectedIndex
        ElseIf PrivateOptions.LastFunction = DimEdFunctions.EDimFunctions.HoleCallout Then
            PrivateOptions.LastCalloutFunction = DropDwnToleranceDisplay.SelectedIndex
        End If
        ' The tooltip shows the full chosen text, which may be wider than the combo box.
        ToolTip.SetToolTip(DropDwnToleranceDisplay, DropDwnToleranceDisplay.SelectedItem.ToString)

    End Sub

    Private Sub DropDwnToleranceDisplay_DropDown(sender As Object, e As EventArgs) Handles DropDwnToleranceDisplay.DropDown
        ' These two handlers keep DisableFormToTop True exactly while the list is dropped down.
        DisableFormToTop = True
    End Sub

    Private Sub DropDwnToleranceDisplay_DropDownClosed(sender As Object, e As EventArgs) Handles DropDwnToleranceDisplay.DropDownClosed
        DisableFormToTop = False
    End Sub

    ''' <summary>
    ''' Adds the function of the right-clicked button to the favorites: the ID is stored in the
    ''' first free (-1) slot, or appended if there is none, and a copy of the button is added to the
    ''' favorites group. A duplicate is ignored.
    ''' </summary>
    Private Sub AddToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddToolStripMenuItem.Click
        Dim btnNumber As Integer = -1
        ' The context menu's SourceControl is the button that was right-clicked.
        Dim btn As Button = CType(CType(CType(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl, Button)
        Dim grp As NaviGroup = Nothing
        Dim fly As FlowLayoutPanel = Nothing
        btnNumber = CType(btn.Tag, Integer)
        If btnNumber >= 0 Then
            If PrivateOptions.Favorites.Contains(btnNumber) Then
                btnNumber = -1
            Else
                Dim i As Integer = 0
                ' Finds the first free slot; if the loop runs to the end, i equals Count. Example:
                ' {3, -1} plus 8 gives {3, 8}, while {3, 8} plus 9 appends to give {3, 8, 9}.
                For i = 0 To PrivateOptions.Favorites.Count - 1
                    If PrivateOptions.Favorites.Item(i) < 0 Then Exit For
                Next
                If i >= PrivateOptions.Favorites.Count Then
                    PrivateOptions.Favorites.Add(btnNumber)
                Else
                    PrivateOptions.Favorites(i) = btnNumber
                End If

            End If
        End If
        If btnNumber >= 0 Then

            ' The favorites panel is taken as the group's first control, which is the
            ' FlowLayoutPanel that AddButtons added; the group height is then recalculated for the
            ' new button count.
            grp = GetNaviGroupFromForm(Me, DimEdFunctions.ENavGroups.NGFavorites)
            Try
                fly = CType(grp.Controls(0), FlowLayoutPanel)
                fly.Controls.Add(CreateFavoriteButton(btn.Text, ImageListButtons, btn.ImageIndex, CType(btn.Tag, DimEdFunctions.EDimFunctions)))
                grp.ExpandedHeight = GetHeightFromButtons(grp, fly.Controls.Count)
                grp.Height = grp.ExpandedHeight
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Removes a favorite: its slot is set to -1 and the list is compacted, and if it was the
    ''' active function, the selection moves back to the home-group button before the copy is
    ''' disposed.
    ''' </summary>
    Private Sub RemoveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveToolStripMenuItem.Click
        Dim btnNumber As Integer = -1
        Dim btn As Button
        Dim cms As ContextMenuStrip = CType(CType(sender, ToolStripMenuItem).Owner, ContextMenuStrip)
        Dim grp As NaviGroup = Nothing
        Dim fly As FlowLayoutPanel = Nothing

        btnNumber = CType(CType(cms.SourceControl, Button).Tag, Integer)
        Try

            ' If the ID is not in the list, IndexOf returns -1 and the exception is swallowed.
            ' Example of compaction: {3, 8, 9} minus 8 becomes {3, -1, 9} and then {3, 9, -1}.
            PrivateOptions.Favorites(PrivateOptions.Favorites.IndexOf(btnNumber)) = -1
            ValidateFavorites(PrivateOptions.Favorites)
        Catch ex As Exception
        End Try
        If btnNumber = PrivateOptions.LastFunction Then
            ' If the removed favorite was active, its home-group button takes over the highlight;
            ' if no home button exists, the group lookup fails to -1 and the selection falls back
            ' to function 0 in group 1.
            btn = GetButton(btnNumber)
            PrivateOptions.LastGroup = GetGroupIdFromButton(btn)
            If btn IsNot Nothing Then
                ButtonAppearance(btn, True)
            Else
                PrivateOptions.LastFunction = 0
                PrivateOptions.LastGroup = 1
                btn = GetButton(PrivateOptions.LastGroup, PrivateOptions.LastFunction)
                ButtonAppearance(btn, True)
            End If
            ' The group that now holds the active function is expanded so the highlight can be
            ' seen.
            For Each item As Object In Me.Controls
                If TypeOf item Is NaviGroup Then
                    If CType(item, NaviGroup).Tag = PrivateOptions.LastGroup Then
                        CType(item, NaviGroup).Expand()
                    End If
                End If
            Next
        End If
        grp = GetNaviGroupFromForm(Me, DimEdFunctions.ENavGroups.NGFavorites)
        Try
            fly = CType(grp.Controls(0), FlowLayoutPanel)
            ' Only the first favorite button with this function Tag is removed and disposed; the
            ' loop stops right after removing it.
            For Each favButton As Object In fly.Controls
                If CType(favButton, Button).Tag = btnNumber Then
                    fly.Controls.Remove(CType(favButton, Button))
                    CType(favButton, Button).Dispose()
                    Exit For
                End If
            Next
            grp.ExpandedHeight = GetHeightFromButtons(grp, fly.Controls.Count)
            grp.Height = grp.ExpandedHeight
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds groups with tags 1 to 7 on controls NaviGroup2 to NaviGroup8, then tag 0 on
    ''' NaviGroup1, and localises captions and menu texts.
    ''' </summary>
    Private Sub CreateNaviGroups()
        Dim grp As NaviGroup
        Dim grpName As String
        Dim nlsReturn As Integer
        Dim ctrlName As String
        Dim Index As Integer

        ' Favorites are compacted and freed of duplicates before RestoreFavorites turns them into
        ' buttons.
        ValidateFavorites(PrivateOptions.Favorites)
        ' GroupCollapsed is grown so that indexes 0 to 7 exist: entry 0 is added first, and then
        ' each loop pass appends while Index >= Count.
        If PrivateOptions.GroupCollapsed.Count = 0 Then
            PrivateOptions.GroupCollapsed.Add(False)
        End If
        For Index = 1 To 7
            If Index >= PrivateOptions.GroupCollapsed.Count Then
                PrivateOptions.GroupCollapsed.Add(False)
            End If

            ctrlName = "NaviGroup" + (Index + 1).ToString
            grp = CType(Me.Controls(Me.Controls.IndexOfKey(ctrlName)), NaviGroup)
            grp.Tag = Index
            grpName = ToolNls.GetNLString("GroupNames.Group" + Index.ToString, nlsReturn)
            ' A caption from the language file replaces the German fallback only when the lookup
            ' succeeds, that is, when nlsReturn is 0.
            If nlsReturn = 0 Then _GroupHeader(Index) = grpName
            grp.Caption = _GroupHeader(Index)
            grp.TabIndex = Index + 10
            AddButtons(grp)
            ' Same rule as SetNewExpandedHeight: a saved collapsed state is ignored for the group
            ' of the last function.
            If (PrivateOptions.GroupCollapsed(Index) = False) Or (Index = PrivateOptions.LastGroup) Then
                grp.Expand()
            Else
                grp.Collapse()
            End If
        Next

        ' Tag 0 is built last, after all buttons in groups 1 to 7 exist; RestoreFavorites finds
        ' the buttons it copies with GetButton(CommandID), which only scans tags 1 to 7.
        Index = 0
        ctrlName = "NaviGroup" + (Index + 1).ToString
        grp = CType(Me.Controls(Me.Controls.IndexOfKey(ctrlName)), NaviGroup)
        grp.Tag = Index
        grpName = ToolNls.GetNLString("GroupNames.Group" + Index.ToString, nlsReturn)
        If nlsReturn = 0 Then _GroupHeader(Index) = grpName
        grp.Caption = _GroupHeader(Index)
        grp.TabIndex = Index + 10
        AddButtons(grp)
        If (PrivateOptions.GroupCollapsed(Index) = False) Or (Index = PrivateOptions.LastGroup) Then
            grp.Expand()
        Else
            grp.Collapse()
        End If
        TSMExpand.Text = ToolNls.GetNLString("ContextMenu.GroupsExpand", nlsReturn)
        TSMCollapse.Text = ToolNls.GetNLString("ContextMenu.GroupsCollapse", nlsReturn)
        TSMWider.Text = ToolNls.GetNLString("ContextMenu.FormWidthExpand", nlsReturn)
        TSMSmaller.Text = ToolNls.GetNLString("ContextMenu.FormWidthShrink", nlsReturn)
        AddToolStripMenuItem.Text = ToolNls.GetNLString("ContextMenu.AddToFavorites", nlsReturn)
        RemoveToolStripMenuItem.Text = ToolNls.GetNLString("ContextMenu.RemoveFromFavorites", nlsReturn)
    End Sub

    ''' <summary>
    ''' Gives a group a FlowLayoutPanel filled with its function buttons, chosen by the group Tag,
    ''' then sets its expanded and current height from the button count.
    ''' </summary>
    Private Sub AddButtons(thisGroup As NaviGroup)
        Dim NewHeight As Integer
        Dim fly As New FlowLayoutPanel()
        fly.Padding = New Padding(0)
        fly.Dock = DockStyle.Fill
        thisGroup.Controls.Add(fly)
        Select Case thisGroup.Tag
            Case DimEdFunctions.ENavGroups.NGLinesAndSymbols
                ' Each CreateButton call pairs an ImageListButtons index with a function ID; the
                ' function ID becomes the button Tag used by every lookup.
                fly.Controls.Add(CreateButton("", ImageListButtons, 0, DimEdFunctions.EDimFunctions.LineArrowLeft))
                fly.Controls.Add(CreateButton("", ImageListButtons, 1, DimEdFunctions.EDimFunctions.LineArrowRight))
                fly.Controls.Add(CreateButton("", ImageListButtons, 2, DimEdFunctions.EDimFunctions.LineArrowBoth))
                fly.Controls.Add(CreateButton("", ImageListButtons, 3, DimEdFunctions.EDimFunctions.LineArrowNone))
                fly.Controls.Add(CreateButton("", ImageListButtons, 7, DimEdFunctions.EDimFunctions.PointRight))
                fly.Controls.Add(CreateButton("", ImageListButtons, 6, DimEdFunctions.EDimFunctions.PointLeft))
                fly.Controls.Add(CreateButton("", ImageListButtons, 8, DimEdFunctions.EDimFunctions.PointBoth))
                fly.Controls.Add(CreateButton("", ImageListButtons, 59, DimEdFunctions.EDimFunctions.DiameterBent))
                fly.Controls.Add(CreateButton("", ImageListButtons, 58, DimEdFunctions.EDimFunctions.ShowIntersection))
                NewHeight = GetHeightFromButtons(thisGroup, fly.Controls.Count)
            Case DimEdFunctions.ENavGroups.NGArrows
                fly.Controls.Add(CreateButton("", ImageListButtons, 60, DimEdFunctions.EDimFunctions.LineArrowsInside))
                fly.Controls.Add(CreateButton("", ImageListButtons, 11, DimEdFunctions.EDimFunctions.RadiusLineNotConnect))
                fly.Controls.Add(CreateButton("", ImageListButtons, 12, DimEdFunctions.EDimFunctions.RadiusLineConnect))
                fly.Controls.Add(CreateButton("", ImageListButtons, 13, DimEdFunctions.EDimFunctions.RadiusLineConnInside))
                NewHeight = GetHeightFromButtons(thisGroup, fly.Controls.Count)
            Case DimEdFunctions.ENavGroups.NGPosition
                fly.Controls.Add(CreateButton("", ImageListButtons, 16, DimEdFunctions.EDimFunctions.ValueLeft))
                fly.Controls.Add(CreateButton("", ImageListButtons, 14, DimEdFunctions.EDimFunctions.ValueCenter))
                fly.Controls.Add(CreateButton("", ImageListButtons, 15, DimEdFunctions.EDimFunctions.ValueRight))
                fly.Controls.Add(CreateButton("", ImageListButtons, 56, DimEdFunctions.EDimFunctions.ValueBackground))
                NewHeight = GetHeightFromButtons(thisGroup, fly.Controls.Count)
            Case DimEdFunctions.ENavGroups.NGPrefix
                fly.Controls.Add(CreateButton("", ImageListButtons, 17, DimEdFunctions.EDimFunctions.PrefixDiameter))
                fly.Controls.Add(CreateButton("", ImageListButtons, 19, DimEdFunctions.EDimFunctions.PrefixSquare))
                fly.Controls.Add(CreateButton("", ImageListButtons, 20, DimEdFunctions.EDimFunctions.PrefixWidthFlats))
                fly.Controls.Add(CreateButton("", ImageListButtons, 21, DimEdFunctions.EDimFunctions.PrefixTilde))
                fly.Controls.Add(CreateButton("", ImageListButtons, 22, DimEdFunctions.EDimFunctions.PrefixSystem))
                fly.Controls.Add(CreateButton("", ImageListButtons, 23, DimEdFunctions.EDimFunctions.PrefixSphereDiameter))
                fly.Controls.Add(CreateButton("", ImageListButtons, 24, DimEdFunctions.EDimFunctions.PrefixSphereRadius))
                fly.Controls.Add(CreateButton("", ImageListButtons, 25, DimEdFunctions.EDimFunctions.PrefixArcLength))
                fly.Controls.Add(CreateButton("", ImageListButtons, 26, DimEdFunctions.EDimFunctions.PrefixDevelopedLength))
                NewHeight = GetHeightFromButtons(thisGroup, fly.Controls.Count)
            Case DimEdFunctions.ENavGroups.NGSpecial
                fly.Controls.Add(CreateButton("", ImageListButtons, 30, DimEdFunctions.EDimFunctions.Equal))
                fly.Controls.Add(CreateButton("", ImageListButtons, 31, DimEdFunctions.EDimFunctions.ReferenceEqual))
                fly.Controls.Add(CreateButton("", ImageListButtons, 50, DimEdFunctions.EDimFunctions.X45Deg))
                fly.Controls.Add(CreateButton("", ImageListButtons, 36, DimEdFunctions.EDimFunctions.MinDim))
                fly.Controls.Add(CreateButton("", ImageListButtons, 37, DimEdFunctions.EDimFunctions.MaxDim))
                fly.Controls.Add(CreateButton("", ImageListButtons, 52, DimEdFunctions.EDimFunctions.MultiplyX2))
                fly.Controls.Add(CreateButton("", ImageListButtons, 53, DimEdFunctions.EDimFunctions.MultiplyX4))
                fly.Controls.Add(CreateButton("", ImageListButtons, 51, DimEdFunctions.EDimFunctions.MultiplyXn))
                fly.Controls.Add(CreateButton("", ImageListButtons, 57, DimEdFunctions.EDimFunctions.MultiplyXnFullCircle))
                NewHeight = GetHeightFromButtons(thisGroup, fly.Controls.Count)
            Case DimEdFunctions.ENavGroups.NGReset
                fly.Controls.Add(CreateButton("", ImageListButtons, 38, DimEdFunctions.EDimFunctions.ResetPrefix))
                fly.Controls.Add(CreateButton("", ImageListButtons, 39, DimEdFunctions.EDimFunctions.ResetDim))
                fly.Controls.Add(CreateButton("", ImageListButtons, 40, DimEdFunctions.EDimFunctions.ResetPostfix))
                fly.Controls.Add(CreateButton("", ImageListButtons, 41, DimEdFunctions.EDimFunctions.ResetAll))
                NewHeight = GetHeightFromButtons(thisGroup, fly.Controls.Count)
            Case DimEdFunctions.ENavGroups.NGDimType
                fly.Controls.Add(CreateButton("", ImageListButtons, 27, DimEdFunctions.EDimFunctions.ReferenceDim))
                fly.Controls.Add(CreateButton("", ImageListButtons, 28, DimEdFunctions.EDimFunctions.BaseSizeDim))
                fly.Controls.Add(CreateButton("", ImageListButtons, 29, DimEdFunctions.EDimFunctions.InspectionDim))
                fly.Controls.Add(CreateButton("", ImageListButtons, 47, DimEdFunctions.EDimFunctions.BaseDim))
                fly.Controls.Add(CreateButton("", ImageListButtons, 42, DimEdFunctions.EDimFunctions.DimValueNominal))
                fly.Controls.Add(CreateButton("", ImageListButtons, 43, DimEdFunctions.EDimFunctions.DimValueTolerance))
                fly.Controls.Add(CreateButton("", ImageListButtons, 44, DimEdFunctions.EDimFunctions.DimValueTolClass))
                fly.Controls.Add(CreateButton("", ImageListButtons, 55, DimEdFunctions.EDimFunctions.DimValueHoleShaft))

                fly.Controls.Add(CreateButton("", ImageListButtons, 54, DimEdFunctions.EDimFunctions.HoleCallout))
                ' Here the panel is docked to the top and given a fixed height instead of filling
                ' the group, which leaves room below it for the tolerance drop-down.
                fly.Dock = DockStyle.Top
                NewHeight = GetHeightFromButtons(thisGroup, fly.Controls.Count)
                fly.Height = NewHeight
                NewHeight += GetHeightFromToleranceDisplay(NewHeight, fly.Width)
            Case DimEdFunctions.ENavGroups.NGFavorites
                ' The favorites group is filled from saved IDs instead of a fixed list.
                RestoreFavorites(fly)
                NewHeight = GetHeightFromButtons(thisGroup, fly.Controls.Count)
        End Select
        ' A Tag that matches no case leaves NewHeight at 0 with an empty panel.
        thisGroup.ExpandedHeight = NewHeight
        thisGroup.Height = thisGroup.ExpandedHeight
    End Sub

    ''' <summary>
    ''' Height = header + rows × 40 + 3, with rows rounded up and at least 1. Example: 9 buttons at
    ''' 4 per row gives (9 + 3) \ 4 = 3 rows, so header + 123; 0 buttons still reserves one row.
    ''' </summary>
    Private Function GetHeightFromButtons(grp As NaviGroup, Buttons As Integer) As Integer
        Dim TotalLines As Integer = (Buttons + _ButtonsInLine - 1) \ _ButtonsInLine
        If TotalLines = 0 Then TotalLines = 1
        Return grp.HeaderHeight + TotalLines * _BUTTON_SIZE + 3
    End Function

    ''' <summary>
    ''' Places the drop-down 3 pixels below the given top and 3 pixels in from each side, and
    ''' returns its height plus 6 for the group to add.
    ''' </summary>
    Private Function GetHeightFromToleranceDisplay(NewTop As Integer, NewWidth As Integer) As Integer

        Dim NewHeight As Integer

        NewHeight = DropDwnToleranceDisplay.Height + 6
        DropDwnToleranceDisplay.Top = NewTop + 3
        DropDwnToleranceDisplay.Left = 3
        DropDwnToleranceDisplay.Width = NewWidth - 6
        Return NewHeight
    End Function

    ''' <summary>
    ''' A favorite is a normal function button whose context menu removes it from the favorites
    ''' instead of adding it.
    ''' </summary>
    Private Function CreateFavoriteButton(BtnText As String, imageList As ImageList, ImageIndex As Integer, BtnFunction As DimEdFunctions.EDimFunctions) As Button
        Dim btn As Button

        btn = CreateButton(BtnText, imageList, ImageIndex, BtnFunction)
        btn.ContextMenuStrip = ContextMenuRemoveFavorites
        Return btn
    End Function
    ''' <summary>
    ''' Creates a 40 × 40 flat, borderless-margin button tagged with its function and wired to
    ''' Buttons_ButtonClick, with a localised tooltip and the add-to-favorites menu; it starts
    ''' without highlight.
    ''' </summary>
    Private Function CreateButton(BtnText As String, imageList As ImageList, ImageIndex As Integer, BtnFunction As DimEdFunctions.EDimFunctions) As Button
        Dim btnName As String
        Dim nlsReturn As Integer
        Dim btn As New Button
        btn.Text = BtnText
        btn.Tag = BtnFunction
        btn.ImageList = imageList
        btn.ImageIndex = ImageIndex
        btn.Width = _BUTTON_SIZE
        btn.Height = _BUTTON_SIZE
        btn.FlatAppearance.BorderSize = _BUTTON_BORDER
        btn.Margin = New Padding(0)
        btn.FlatStyle = FlatStyle.Flat
        btn.UseVisualStyleBackColor = False
        AddHandler btn.Click, AddressOf Buttons_ButtonClick
        ' The two n-multipliers get a tooltip built from the current options, so the stored count
        ' can appear in it; it is rebuilt after the count dialog.
        If btn.Tag = DimEdFunctions.EDimFunctions.MultiplyXn Or btn.Tag = DimEdFunctions.EDimFunctions.MultiplyXnFullCircle Then
            btnName = DimEdFunctions.GetSpecialToolTip(BtnFunction, PrivateOptions, VALRETIATool.ToolNls)
            ToolTip.SetToolTip(btn, btnName)
        Else
            ' The tooltip key is the function number padded to four digits; for example, function
            ' 7 reads "ToolTips.Button0007".
            btnName = ToolNls.GetNLString("ToolTips.Button" + Format(CType(BtnFunction, Integer), "0000"), nlsReturn)
            ToolTip.SetToolTip(btn, btnName)
        End If
        btn.ContextMenuStrip = ContextMenuAddFavorites

        ButtonAppearance(btn, False)
        Return btn
    End Function

    ''' <summary>
    ''' A button sits in a FlowLayoutPanel inside a NaviGroup, so Parent.Parent is the group; any
    ''' failure, including a Nothing button, yields -1.
    ''' </summary>
    Private Function GetGroupIdFromButton(Button As Button) As Integer
        Dim GroupID As Integer = -1

        Try
            Dim grp As NaviGroup = CType(Button.Parent.Parent, NaviGroup)
            If grp IsNot Nothing Then
                GroupID = CType(grp.Tag, Integer)
            End If
        Catch ex As Exception
        End Try
        Return GroupID
    End Function
    ''' <summary>
    ''' Returns the first button in the given group whose Tag equals the function ID, or Nothing for
    ''' a negative ID, an unknown group or no match.
    ''' </summary>
    Private Function GetButton(GroupID As Integer, CommandID As Integer) As Button
        Dim CheckButton As Button
        Dim grp As NaviGroup = Nothing
        Dim fly As FlowLayoutPanel
        CheckButton = Nothing
        If CommandID < 0 Then
            CheckButton = Nothing
        Else
            grp = GetNaviGroupFromForm(Me, GroupID)
            Try
                If grp IsNot Nothing Then
                    For Each child As Object In grp.Controls
                        If TypeOf child Is FlowLayoutPanel Then
                            fly = CType(child, FlowLayoutPanel)
                            For Each btn As Object In fly.Controls
                                If TypeOf btn Is Button Then
                                    Dim tmpBtn As Button = CType(btn, Button)
                                    If tmpBtn.Tag = CommandID Then
                                        CheckButton = tmpBtn
                                        Return CheckButton
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
            CheckButton = Nothing
        End If
        Return CheckButton
    End Function

    ''' <summary>
    ''' Searches the home groups (tags 1 to 7) for a function's button; tag 0 is never searched.
    ''' </summary>
    Private Function GetButton(CommandID As Integer) As Button
        Dim CheckButton As Button
        Dim grp As NaviGroup = Nothing
        Dim fly As FlowLayoutPanel
        CheckButton = Nothing
        For Index As Integer = 1 To 7

            grp = GetNaviGroupFromForm(Me, Index)
            Try
                If grp IsNot Nothing Then
                    For Each child As Object In grp.Controls
                        If TypeOf child Is FlowLayoutPanel Then
                            fly = CType(child, FlowLayoutPanel)
                            For Each btn As Object In fly.Controls
                                If TypeOf btn Is Button Then
                                    Dim tmpBtn As Button = CType(btn, Button)
                                    If tmpBtn.Tag = CommandID Then
                                        CheckButton = tmpBtn
                                        Return CheckButton
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        Next
        CheckButton = Nothing
        Return CheckButton
    End Function
    ''' <summary>
    ''' Only the form's top-level controls are searched; the first NaviGroup with the given Tag is
    ''' returned, or Nothing.
    ''' </summary>
    Private Function GetNaviGroupFromForm(ThisForm As Form, GroupID As Integer) As NaviGroup
        Dim grp As NaviGroup = Nothing
        Try
            For Each ctrl As Object In ThisForm.Controls
                If TypeOf ctrl Is NaviGroup Then
                    If CType(ctrl, NaviGroup).Tag = GroupID Then
                        grp = CType(ctrl, NaviGroup)
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        Return grp
    End Function

    ''' <summary>
    ''' Highlighting is shown only by the flat border colour: orange-red for the active function,
    ''' the light system colour otherwise.
    ''' </summary>
    Private Sub ButtonAppearance(thisBtn As Button, Highlight As Boolean)
        If Highlight Then
            thisBtn.FlatAppearance.BorderColor = Color.OrangeRed
        Else
            thisBtn.FlatAppearance.BorderColor = SystemColors.ControlLightLight
        End If
    End Sub

    ''' <summary>
    ''' The status text adds a selection hint to the button's tooltip: radius/diameter, radius, arc
    ''' length, or any dimension for the other functions.
    ''' </summary>
    Private Sub SetStatusBar(ThisButton As Button, ButtonNumber As Integer)
        Dim message As String = ToolTip.GetToolTip(ThisButton)
        Dim nlsReturn As Integer
        Select Case ButtonNumber
            Case DimEdFunctions.EDimFunctions.DiameterBent
                message += ", " + ToolNls.GetNLString("MessageText.SelectRadiusOrDiameterDim", nlsReturn)
            Case DimEdFunctions.EDimFunctions.RadiusLineConnect,
                DimEdFunctions.EDimFunctions.RadiusLineNotConnect,
                DimEdFunctions.EDimFunctions.RadiusLineConnInside, DimEdFunctions.EDimFunctions.SymbolRadiusLine
                message += ", " + ToolNls.GetNLString("MessageText.SelectRadiusDim", nlsReturn)
            Case DimEdFunctions.EDimFunctions.PrefixArcLength
                message += ", " + ToolNls.GetNLString("MessageText.SelectArclenDim", nlsReturn)
            Case Else
                message += ", " + ToolNls.GetNLString("MessageText.SelectDim", nlsReturn)
        End Select
        SEApplication.StatusBar = message
    End Sub

    ''' <summary>
    ''' Sets ShowDimensions on each item of the active window's selection; the COM collection is
    ''' 1-based, and items that fail are skipped.
    ''' </summary>
    Public Sub Show3DDimensions()
        Dim intI As Integer

        If SEApplication.ActiveWindow.SelectSet.Count > 0 Then
            For intI = 1 To SEApplication.ActiveWindow.SelectSet.Count
                Try
                    SEApplication.ActiveWindow.SelectSet.Item(intI).ShowDimensions = True
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Index positions in these arrays are the values stored in the
    ''' LastTol/Class/HoleShaft/CalloutFunction options and passed to SetDim, so their order has to
    ''' stay fixed.
    ''' </summary>
    Private Sub InitToleranceTextLists()
        Dim nlsReturn As Integer
        _TolListTexts = New String(2) {}
        _ClassListTexts = New String(3) {}
        _HoleShaftListTexts = New String(2) {}
        _CalloutListTexts = New String(9) {}

        _TolListTexts(0) = ToolNls.GetNLString("ToleranceType.TolAlpha", nlsReturn)
        _TolListTexts(1) = ToolNls.GetNLString("ToleranceType.TolUnits", nlsReturn)
        _TolListTexts(2) = ToolNls.GetNLString("ToleranceType.TolLimits", nlsReturn)

        _ClassListTexts(0) = ToolNls.GetNLString("ClassFit.ClassFit", nlsReturn)
        _ClassListTexts(1) = ToolNls.GetNLString("ClassFit.ClassFitToleranceOnly", nlsReturn)
        _ClassListTexts(2) = ToolNls.GetNLString("ClassFit.ClassFitAndTolerance", nlsReturn)
        _ClassListTexts(3) = ToolNls.GetNLString("ClassFit.ClassFitAndLimits", nlsReturn)

        _HoleShaftListTexts(0) = ToolNls.GetNLString("HoleShaft.ClassFitHoleShaft", nlsReturn)
        _HoleShaftListTexts(1) = ToolNls.GetNLString("HoleShaft.ClassFitHoleShaftTol", nlsReturn)
        _HoleShaftListTexts(2) = ToolNls.GetNLString("HoleShaft.ClassFitHoleShaftWithTol", nlsReturn)

        ' The callout list is built with NLTranslate from section and key names rather than
        ' GetNLString.
        _CalloutListTexts(0) = ToolNls.NLTranslate("Callout", "Nominal")
        _CalloutListTexts(1) = ToolNls.NLTranslate("ClassFit", "ClassFit")
        _CalloutListTexts(2) = ToolNls.NLTranslate("ClassFit", "ClassFitToleranceOnly")
        _CalloutListTexts(3) = ToolNls.NLTranslate("ClassFit", "ClassFitAndTolerance")
        _CalloutListTexts(4) = ToolNls.NLTranslate("ClassFit", "ClassFitAndLimits")
        _CalloutListTexts(5) = ToolNls.NLTranslate("HoleShaft", "ClassFitHoleShaft")
        _CalloutListTexts(6) = ToolNls.NLTranslate("HoleShaft", "ClassFitHoleShaftTol")
        _CalloutListTexts(7) = ToolNls.NLTranslate("HoleShaft", "ClassFitHoleShaftWithTol")
        _CalloutListTexts(8) = ToolNls.NLTranslate("ToleranceType", "TolUnits")
        _CalloutListTexts(9) = ToolNls.NLTranslate("ToleranceType", "TolLimits")
    End Sub

    ''' <summary>
    ''' Binds the list that fits the function, clamps the saved index into range and selects it; for
    ''' any other function, the drop-down is cleared and disabled. Example: a saved class index of 5
    ''' with 4 entries is reset to 0.
    ''' </summary>
    Private Sub InitToleranceDropDown(ThisCombo As ComboBox, CurrentFunction As Integer)
        Dim ArrLimit As Integer
        Select Case CurrentFunction
            Case DimEdFunctions.EDimFunctions.DimValueTolerance
                ThisCombo.DataSource = _TolListTexts
                ThisCombo.DropDownWidth = DropDwnToleranceDisplay.Width + 50
                ArrLimit = _TolListTexts.Length
                If (PrivateOptions.LastTolFunction < 0) Or (PrivateOptions.LastTolFunction > (ArrLimit - 1)) Then
                    PrivateOptions.LastTolFunction = 0
                End If
                ThisCombo.SelectedIndex = PrivateOptions.LastTolFunction
                ThisCombo.Enabled = True
                ToolTip.SetToolTip(ThisCombo, DropDwnToleranceDisplay.SelectedItem.ToString)
            Case DimEdFunctions.EDimFunctions.DimValueTolClass
                ThisCombo.DataSource = _ClassListTexts
                ThisCombo.DropDownWidth = DropDwnToleranceDisplay.Width + 50
                ArrLimit = _ClassListTexts.Length
                If (PrivateOptions.LastClassFunction < 0) Or (PrivateOptions.LastClassFunction > (ArrLimit - 1)) Then
                    PrivateOptions.LastClassFunction = 0
                End If
                ThisCombo.SelectedIndex = PrivateOptions.LastClassFunction
                ThisCombo.Enabled = True
                ToolTip.SetToolTip(ThisCombo, DropDwnToleranceDisplay.SelectedItem.ToString)
            Case DimEdFunctions.EDimFunctions.DimValueHoleShaft
                ThisCombo.DataSource = _HoleShaftListTexts
                ThisCombo.DropDownWidth = DropDwnToleranceDisplay.Width + 50
                ArrLimit = _HoleShaftListTexts.Length
                If (PrivateOptions.LastHoleShaftFunction < 0) Or (PrivateOptions.LastHoleShaftFunction > (ArrLimit - 1)) Then
                    PrivateOptions.LastHoleShaftFunction = 0
                End If
                ThisCombo.SelectedIndex = PrivateOptions.LastHoleShaftFunction
                ThisCombo.Enabled = True
                ToolTip.SetToolTip(ThisCombo, DropDwnToleranceDisplay.SelectedItem.ToString)
            Case DimEdFunctions.EDimFunctions.HoleCallout
                ThisCombo.DataSource = _CalloutListTexts
                ThisCombo.DropDownWidth = DropDwnToleranceDisplay.Width + 50
                ArrLimit = _CalloutListTexts.Length
                If (PrivateOptions.LastCalloutFunction < 0) Or (PrivateOptions.LastCalloutFunction > (ArrLimit - 1)) Then
                    PrivateOptions.LastCalloutFunction = 0
                End If
                ThisCombo.SelectedIndex = PrivateOptions.LastCalloutFunction
                ThisCombo.Enabled = True
                ToolTip.SetToolTip(ThisCombo, DropDwnToleranceDisplay.SelectedItem.ToString)
            Case Else
                ThisCombo.SelectedIndex = -1
                ThisCombo.Text = ""
                ThisCombo.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' Regenerates count strings at load for the restored function, with the same arguments that
    ''' Buttons_ButtonClick uses, but without showing the count dialog.
    ''' </summary>
    Private Sub InitCountStrings(CurrentFunction As Integer)
        Select Case CurrentFunction
            Case DimEdFunctions.EDimFunctions.MultiplyX2
                PredefinedPräfixOrSuffix_1100.GenerateCountStrings(2, PrivateOptions, False)
            Case DimEdFunctions.EDimFunctions.MultiplyX4
                PredefinedPräfixOrSuffix_1100.GenerateCountStrings(4, PrivateOptions, False)
            Case DimEdFunctions.EDimFunctions.MultiplyXn
                PredefinedPräfixOrSuffix_1100.GenerateCountStrings(PrivateOptions.DimCountNumber, PrivateOptions, False)
            Case DimEdFunctions.EDimFunctions.MultiplyXnFullCircle
                PredefinedPräfixOrSuffix_1100.GenerateCountStrings(PrivateOptions.DimCount360Number, PrivateOptions, True)
        End Select
    End Sub

    ''' <summary>
    ''' Creates a favorite copy of each saved function's home button; a saved ID with no home button
    ''' is set to -1 in its slot.
    ''' </summary>
    Private Sub RestoreFavorites(ThisFlowLayout As FlowLayoutPanel)
        Dim tmpBtn As Button

        For idx As Integer = 0 To PrivateOptions.Favorites.Count - 1
            If PrivateOptions.Favorites(idx) >= 0 Then
                tmpBtn = GetButton(PrivateOptions.Favorites(idx))
                If tmpBtn IsNot Nothing Then
                    ThisFlowLayout.Controls.Add(CreateFavoriteButton(tmpBtn.Text, ImageListButtons, tmpBtn.ImageIndex, CType(tmpBtn.Tag, DimEdFunctions.EDimFunctions)))
                Else
                    PrivateOptions.Favorites(idx) = -1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keeps non-negative IDs in their first-seen order, drops repeats, and pads with -1 to the
    ''' original length. Example: {5, -1, 5, 7} becomes {5, 7, -1, -1}.
    ''' </summary>
    Private Sub ValidateFavorites(ByRef list As List(Of Integer))
        Dim listResult As New List(Of Integer)
        For i As Integer = 0 To list.Count - 1
            If list.Item(i) >= 0 And Not listResult.Contains(list.Item(i)) Then
                listResult.Add(list.Item(i))
            End If
        Next
        For i As Integer = listResult.Count To list.Count - 1
            listResult.Add(-1)
        Next
        ' The caller's list is replaced, not changed in place; callers pass
        ' PrivateOptions.Favorites, which receives the new list.
        list = listResult

    End Sub

End Class
