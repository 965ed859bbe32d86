' Drives the dialog of a language-switch command and ties it to the command currently held by
' MyCommands. OK advances the command's behavior state to its next step, and so does picking a
' language while the auto-apply box is checked. Cancel or Escape hides the form and ends the
' command. Load fills captions and tooltips from ToolNls and restores the window position and
' auto-apply choice from ToolOptions.PrivateConfig, and closing or any visibility change writes
' them back. Dragging the top panel moves the window, with the grab offset depending on whether
' the dialog floats.
#Region "Namespaces"
Imports General = VALRETIA.Framework.General
Imports WindowsFormHelper = VALRETIA.Framework.WindowsFormHelper
Imports VALRETIATool

Imports SolidEdgeFramework
#End Region

Public Class LngSelect

#Region "Buttons"

    Private Sub OK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click
        MyCommands.CurrentCommand.BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles BtnAbort.Click
        Me.Hide()
        MyCommands.CurrentCommand.TerminateCommand()
    End Sub

    Private Sub LngSelect_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Keys.Escape has the value 27, the same as the ESC character code, so comparing KeyChar
        ' catches the Escape key.
        If e.KeyChar = Convert.ToChar(CInt(Keys.Escape)) Then
            Me.Hide()
            MyCommands.CurrentCommand.TerminateCommand()
        End If
    End Sub

#End Region


#Region "Form Events"

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ret As Integer

        Me.Text = ToolNls.GetNLString("Cmd1.CmdText", ret)
        ' Only the caption has a fixed fallback when the lookup reports a positive ret; the other
        ' lookups use whatever text comes back.
        If ret > 0 Then Me.Text = "Language Switch"

        BtnAbort.Text = ToolNls.GetNLString("Form1.ButtonAbort", ret)

        BtnOK.Text = ToolNls.GetNLString("Form1.ButtonOK", ret)

        ' GrowOnly lets the buttons widen for longer translated labels but never shrink below
        ' their designed size.
        BtnAbort.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowOnly
        BtnAbort.AutoSize = True

        BtnOK.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowOnly
        BtnOK.AutoSize = True


        'Set Help texts
        ToolTipTool.SetToolTip(ToolImage, ToolNls.GetNLString("Cmd1.CmdStatusText", ret))
        ToolTipTool.ToolTipTitle = ToolNls.GetNLString("Cmd1.CmdToolTip", ret)
        ToolTipTool.ShowAlways = True

        ToolTip1.SetToolTip(BtnOK, ToolNls.GetNLString("Form1.ButtonOKTip", ret))
        ToolTip1.SetToolTip(BtnAbort, ToolNls.GetNLString("Form1.ButtonAbortTip", ret))
        ToolTip1.SetToolTip(CheckBox1, ToolNls.GetNLString("Form1.CheckAutoApplyTip", ret))
        ToolTip1.ShowAlways = True
        ' Retreive parameters of the form
        With ToolOptions.PrivateConfig
            WindowsFormHelper.DefaultLeftOffset = ToolBase.FORM_DEF_X
            WindowsFormHelper.DefaultTopOffset = ToolBase.FORM_DEF_Y
            ' The default offsets are set just before, so SetFormMode has them when it places the
            ' form from the stored ToolForm1Left/ToolForm1Top.
            WindowsFormHelper.SetFormMode(Me, SEApplication, False, MyCommands.CurrentCommand.CmdDefinition.DialogFloating, .ToolForm1Left, .ToolForm1Top)
            ' Setting of checkbox save in preference is done here, after positionning
            CheckBox1.Checked = .AutoApply
        End With

    End Sub

    ''' <summary>
    ''' Records the window position and the auto-apply choice when the form closes.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Save parameters of the form
        With ToolOptions.PrivateConfig
            WindowsFormHelper.GetCurrentLocation(Me, SEApplication, MyCommands.CurrentCommand.CmdDefinition.DialogFloating, .ToolForm1Left, .ToolForm1Top)
            ' Save state of CheckBox
            .AutoApply = CheckBox1.Checked
        End With
    End Sub

    ''' <summary>
    ''' Cancel and Escape only hide the form, so saving on visibility change also keeps the settings
    ''' when the form is never closed.
    ''' </summary>
    Private Sub Form1_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Save parameters of the form
        With ToolOptions.PrivateConfig
            WindowsFormHelper.GetCurrentLocation(Me, SEApplication, MyCommands.CurrentCommand.CmdDefinition.DialogFloating, .ToolForm1Left, .ToolForm1Top)
            ' Save state of CheckBox
            .AutoApply = CheckBox1.Checked
        End With
    End Sub


#End Region


#Region "Checkboxes"

    ''' <summary>
    ''' Runs when Form_Load restores the checkbox as well, which is why that happens after
    ''' positioning. With auto-apply on, the OK button is hidden, and the width set last fits the
    ''' form to 10 px past Abort's right edge, e.g. Left 150 and Width 75 give 235.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        Dim w As Integer

        w = Width
        BtnOK.Visible = (CheckBox1.Checked = False)
        Width = w + BtnOK.Width + 10
        Width = BtnAbort.Left + BtnAbort.Width + 10
    End Sub

#End Region


    ''' <summary>
    ''' With auto-apply checked, choosing a language acts at once, just as OK would.
    ''' </summary>
    Private Sub CboLanguages_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboLanguages.SelectedIndexChanged
        If CheckBox1.Checked Then
            MyCommands.CurrentCommand.BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)
        End If
    End Sub

#Region "Move window"
    ''' <summary>
    ''' Shared by the three panel mouse handlers: Dragging is true between press and release, and
    ''' the offsets keep the cursor's distance from the window origin at press time.
    ''' </summary>
    Dim Dragging As Boolean
    Dim MouseOffsetX As Integer
    Dim MouseOffsetY As Integer

    Private Sub FlowLayoutPanel1_MouseDown(sender As Object, e As MouseEventArgs) Handles FlowLayoutPanel1.MouseDown
        Dim cx As Integer
        Dim cy As Integer

        Dragging = True
        cx = Cursor.Position.X
        cy = Cursor.Position.Y

        ' When floating, the offset is measured from the window's own Left/Top, e.g. cursor X 500
        ' and Left 100 give 400. Otherwise LeftDelta/TopDelta, read after GetCurrentLocation, are
        ' subtracted as well, and currentLeft/currentTop are not used.
        If MyCommands.CurrentCommand.CmdDefinition.DialogFloating Then

            MouseOffsetX = cx - Me.Left
            MouseOffsetY = cy - Me.Top

        Else
            Dim currentLeft As Integer
            Dim currentTop As Integer

            WindowsFormHelper.GetCurrentLocation(Me, SEApplication, MyCommands.CurrentCommand.CmdDefinition.DialogFloating, currentLeft, currentTop)

            MouseOffsetX = cx - Me.Left - WindowsFormHelper.LeftDelta
            MouseOffsetY = cy - Me.Top - WindowsFormHelper.TopDelta
        End If
    End Sub

    'Moves the window while dragging.
    Private Sub FlowLayoutPanel1_MouseMove(sender As Object, e As MouseEventArgs) Handles FlowLayoutPanel1.MouseMove
        Dim newLocation As Point

        If Dragging Then
            ' The window follows the cursor minus the grab offset, e.g. offset 400 and cursor X
            ' 510 put Location.X at 110.
            newLocation = New Point(Cursor.Position.X - MouseOffsetX, Cursor.Position.Y - MouseOffsetY)
            Me.Location = newLocation
        End If
    End Sub

    'Releases the mouse.
    Private Sub FlowLayoutPanel1_MouseUp(sender As Object, e As MouseEventArgs) Handles FlowLayoutPanel1.MouseUp
        ' Ends the drag so further mouse moves leave the window in place.
        Dragging = False
    End Sub

#End Region

End Class
