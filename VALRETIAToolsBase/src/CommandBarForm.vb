''' <summary>
''' Hosts a command bar in a small form that shows translated tooltips and restores its saved screen
''' position on load. It saves that position again on close and on hide. While the form is visible,
''' it hooks the mouse events of each group's PBUCBControl so the user can drag the form. MouseDown
''' records the cursor's offset from the form, MouseMove repositions the form, and MouseUp ends the
''' drag. MyCommandBar must be assigned before the form loads or becomes visible, because every
''' handler dereferences it.
''' </summary>
Public Class CommandBarForm
    Friend Property MyCommandBar() As CommandBar

    Private Sub CommandBarForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Force the height of the form to that of a command bar control
        Me.Height = 40
        ' The translation key is the command's NLS section joined to a fixed suffix with a dot, so
        ' a section "Foo" gives "Foo.CmdStatusText".
        Dim FormSection As String = String.Format("{0}.{1}", MyCommandBar.Parent.CmdDefinition.CommandNLSSection, "CmdStatusText")
        Me.ToolTipTool.SetToolTip(ValretiaCommandBarControl1.ToolImage, MyCommandBar.Translate(FormSection))

        FormSection = String.Format("{0}.{1}", MyCommandBar.Parent.CmdDefinition.CommandNLSSection, "CmdToolTip")
        Me.ToolTipTool.ToolTipTitle = MyCommandBar.Translate(FormSection)
        Me.ToolTipTool.ShowAlways = True

        ' Move the dialog box to its saved location on screen
        MoveToSavedPosition()

    End Sub

    Private Sub CommandBarForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SaveCurrentValues()
    End Sub

    ''' <summary>
    ''' Add or remove the mouse event handlers used for dragging the form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CommandBarForm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Handlers are added on show and removed on hide, so repeated show/hide cycles do not
        ' stack duplicate subscriptions on the group controls.
        If Me.Visible Then
            ' Add event handlers
            For iCntr As Integer = 0 To MyCommandBar.Groups.Count - 1
                AddHandler MyCommandBar.Groups(iCntr).PBUCBControl.MouseDown, AddressOf CommandBarControl1_MouseDown
                AddHandler MyCommandBar.Groups(iCntr).PBUCBControl.MouseUp, AddressOf CommandBarControl1_MouseUp
                AddHandler MyCommandBar.Groups(iCntr).PBUCBControl.MouseMove, AddressOf CommandBarControl1_MouseMove
            Next
        Else
            ' Remove event handlers
            For iCntr As Integer = 0 To MyCommandBar.Groups.Count - 1
                RemoveHandler MyCommandBar.Groups(iCntr).PBUCBControl.MouseDown, AddressOf CommandBarControl1_MouseDown
                RemoveHandler MyCommandBar.Groups(iCntr).PBUCBControl.MouseUp, AddressOf CommandBarControl1_MouseUp
                RemoveHandler MyCommandBar.Groups(iCntr).PBUCBControl.MouseMove, AddressOf CommandBarControl1_MouseMove
            Next
            SaveCurrentValues()
        End If
    End Sub

#Region "Form dragging"
    ''' <summary>
    ''' Form dragging code
    ''' </summary>
    ''' <remarks></remarks>
    Dim Dragging As Boolean

    Dim MouseOffsetX As Integer
    Dim MouseOffsetY As Integer

    Private Sub CommandBarControl1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dragging = True
        Dim MouseX As Integer = Windows.Forms.Cursor.Position.X
        Dim MouseY As Integer = Windows.Forms.Cursor.Position.Y

        Dim FormLeft As Integer
        Dim FormTop As Integer

        ' When floating, the offset is the cursor position minus the form's screen corner. For
        ' example, cursor X 500 and Left 300 give an offset of 200.
        If MyCommandBar.DisplayInfo.DialogFloating Then
            MouseOffsetX = MouseX - Me.Left
            MouseOffsetY = MouseY - Me.Top

        Else
            ' When not floating, GetCurrentLocation runs first, and the offset also subtracts
            ' WindowsFormHelper.LeftDelta and TopDelta; FormLeft and FormTop are not used
            ' afterwards.
            WindowsFormHelper.GetCurrentLocation(Me, MyCommandBar.MyApplication, _
                MyCommandBar.DisplayInfo.DialogFloating, FormLeft, FormTop)

            MouseOffsetX = MouseX - (Me.Left + WindowsFormHelper.LeftDelta)
            MouseOffsetY = MouseY - (Me.Top + WindowsFormHelper.TopDelta)
        End If
    End Sub

    Private Sub CommandBarControl1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Continuing the example, moving the cursor to X 550 with offset 200 puts the form's Left
        ' at 350, so the grab point stays under the cursor.
        If (Dragging = True) Then
            Dim Location As New System.Drawing.Point( _
                Windows.Forms.Cursor.Position.X - MouseOffsetX, _
                Windows.Forms.Cursor.Position.Y - MouseOffsetY)

            Me.Location = Location
        End If
    End Sub

    Private Sub CommandBarControl1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' When docked, the helper is queried again at the end of a drag, but the returned
        ' coordinates are discarded.
        If Not MyCommandBar.DisplayInfo.DialogFloating Then
            Dim FormLeft As Integer
            Dim FormTop As Integer

            WindowsFormHelper.GetCurrentLocation(Me, MyCommandBar.MyApplication, _
                MyCommandBar.DisplayInfo.DialogFloating, FormLeft, FormTop)
        End If

        ' Clearing the flag makes later mouse moves without a pressed button leave the form where
        ' it is.
        Dragging = False
    End Sub
#End Region

#Region "Handle position of document windows forms"
    Private Sub MoveToSavedPosition()
        Dim diParams As IDialog.DialogDisplayInformation = MyCommandBar.DisplayInfo

        ' The default offsets are set on the helper before SetFormMode, which receives the saved
        ' Left and Top and the floating flag from DisplayInfo.
        WindowsFormHelper.DefaultLeftOffset = 10
        WindowsFormHelper.DefaultTopOffset = 120

        WindowsFormHelper.SetFormMode(Me, MyCommandBar.MyApplication, False, _
                            diParams.DialogFloating, diParams.Left, diParams.Top)

        diParams = Nothing
    End Sub

    Private Sub SaveCurrentValues()
        Dim diParams As IDialog.DialogDisplayInformation = MyCommandBar.DisplayInfo

        Dim iLeft As Integer, iTop As Integer
        ' The location is read through the helper using the floating flag. It is then stored in
        ' DisplayInfo's Left and Top, both on FormClosing and whenever the form is hidden.
        WindowsFormHelper.GetCurrentLocation(Me, MyCommandBar.MyApplication, _
                diParams.DialogFloating, iLeft, iTop)

        diParams.Left = iLeft
        diParams.Top = iTop

        diParams = Nothing
    End Sub
#End Region

End Class
