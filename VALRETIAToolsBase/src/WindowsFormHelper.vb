Imports SolidEdgeFramework_VALRETIA

''' <summary>
''' Places a tool form either floating in screen coordinates or as a child of the application
''' window. All state is shared, so it describes only the form placed most recently.
''' </summary>
Public NotInheritable Class WindowsFormHelper

#Region " Windows API Calls"

  Private Declare Function GetForegroundWindow Lib "user32.dll" () As IntPtr

  Private Declare Auto Function SetParent Lib "user32.dll" (ByVal hWndChild As Integer, _
                                                            ByVal hWndNewParent As Integer) As Integer

  Private Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, _
                                                       ByRef lpRect As RECT) As Integer

  Private Declare Function GetWindowInfo Lib "user32.dll" (ByVal hwnd As IntPtr, _
                                                           ByRef pwi As WINDOWINFO) As Boolean

  Private Structure RECT
    Dim Left As Integer
    Dim Top As Integer
    Dim Right As Integer
    Dim Bottom As Integer
  End Structure

  Private Structure WINDOWINFO
    Dim cbSize As Integer
    Dim rcWindow As RECT
    Dim rcClient As RECT
    Dim dwStyle As Integer
    Dim dwExStyle As Integer
    Dim dwWindowStatus As UInt32
    Dim cxWindowBorders As UInt32
    Dim cyWindowBorders As UInt32
    Dim atomWindowType As UInt16
    Dim wCreatorVersion As Int16
  End Structure

#End Region

  ''' <summary>
  ''' Indicate if we are using screen coordinates or parent(SE) coordinates
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared UseScreenCoordinates As Boolean
  ''' <summary>
  ''' Offsets saved by SetFormMode for bound forms. GetCurrentLocation uses them when the parent
  ''' changes between maximized and normal. They are zero while floating.
  ''' </summary>
  Private Shared xOff As Integer
  Private Shared yOff As Integer
  ''' <summary>
  ''' Whether the parent was maximized at the last measurement. GetCurrentLocation compares it
  ''' with the current state.
  ''' </summary>
  Private Shared ParentFullScreen As Boolean
  ''' <summary>
  ''' The gap between the requested position and the Location the form actually got. Adding it to
  ''' Location gives the stored position back. Example: requested 100, read back 104, delta -4.
  ''' </summary>
  Public Shared TopDelta As Integer = 0
  Public Shared LeftDelta As Integer = 0
  ''' <summary>
  ''' Parent screen position at the last measurement. It is subtracted later to find how far the
  ''' parent moved.
  ''' </summary>
  Public Shared ParentTop As Integer = 0
  Public Shared ParentLeft As Integer = 0

  ''' <summary>
  ''' Default value to be added to the form's StartUp Position if it can't be determined.
  ''' Prevents the form from appearing partially offscreen.
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared DefaultTopOffset As Integer = 0
  ''' <summary>
  ''' Default value to be added to the form's StartUp Position if it can't be determined.
  ''' Prevents the form from appearing partially offscreen.
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared DefaultLeftOffset As Integer = 0

  ''' <summary>
  ''' Check if Solid Edge is the active process
  ''' </summary>
  ''' <param name="SEAppl">The Solid Edge application object</param>
  ''' <returns>True is SE is the active window, False otherwise</returns>
  ''' <remarks></remarks>
  Public Shared Function IsActiveWindow(ByVal SEAppl As Application) As Boolean

    'Get the mainwindow to check against
    Dim hWnd As IntPtr = GetForegroundWindow()

    ' Compares raw window handles. Any other foreground window gives False.
    If SEAppl.hWnd = hWnd Then
      Return True
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' Handler for parent popup window.
  ''' Coordinates are in Windows Screen coordinates with (0,0) at the upper left corner of the primary screen.
  ''' </summary>
  ''' <param name="ThisForm">The form being moved/set</param>
  ''' <param name="SEAppl">The application window for parent reference/pinning/sizing (if any)</param>
  ''' <param name="Change">True if this is the intial call to tell the helper "This form" is being assigned a new location
  '''                      False if this is being called when initialising or adjusting the form to look after the parent
  '''                      (e.g., closing and reopening a parent until the app does not tell you where it is after closing when using GetCurrentLocation()</param>
  ''' <param name="FrmFloating">True to show the form as floating, false to show it connected to the app</param>
  ''' <param name="FrmLeft">OUT: X pos of the upper lef corner of the form</param>
  ''' <param name="FrmTop">OUT: Y pos of the upper lef corner of the form</param>
  ''' <remarks></remarks>
  Public Shared Sub SetFormMode(ByVal ThisForm As System.Windows.Forms.Form, _
                                ByVal SEAppl As Application, _
                                ByVal Change As Boolean, _
                                ByVal FrmFloating As Boolean, _
                                ByRef FrmLeft As Integer, _
                                ByRef FrmTop As Integer)

    'If we are floating then the coordinates are absolute (and the paarent handle should be cleared)
    If FrmFloating Then

      ' Only on a change is the current Location taken as the new position and the form
      ' detached. Otherwise the passed-in position is kept.
      If Change Then

        FrmLeft = ThisForm.Left
        FrmTop = ThisForm.Top
        ' A null parent handle makes the form top-level again, so Location is in screen
        ' coordinates.
        SetParent(ThisForm.Handle, 0)

      End If

      ' This shared flag records the mode of the last form placed, not a per-form mode.
      UseScreenCoordinates = True

      Dim FormRect As System.Drawing.Rectangle = GetWindowRectangle(ThisForm.Handle)

      ' Only the top-left corner is checked. If no screen contains it, it is pulled onto the
      ' primary working area.
      GetFormScreenPosition(FrmLeft, FrmTop, FormRect)

      ThisForm.Location = New System.Drawing.Point(FrmLeft, FrmTop)

      ' Floating forms need no parent offsets.
      xOff = 0
      yOff = 0


      'Otherwise the coordinates are relative to the parent (and the paarent handle should be set)
    Else

      Dim SEPosX, SEPosY As Integer

      ' Without an application object the form is neither moved nor reparented, and the out
      ' values stay unchanged.
      If Not SEAppl Is Nothing Then

        GetAppPosition(SEAppl, SEPosX, SEPosY)
        ParentFullScreen = (SEAppl.WindowState = WindowState.WdwStateMaximize)

        If Change Then
          FrmLeft = ThisForm.Left
          FrmTop = ThisForm.Top
        End If

        UseScreenCoordinates = False

        ' From here on, Location is relative to the parent window.
        SetParent(ThisForm.Handle, SEAppl.hWnd)

        Dim FormRect As System.Drawing.Rectangle = GetWindowRectangle(ThisForm.Handle)

        ' On restore the stored position is clamped against the parent. A result of (0,0) is
        ' treated as unset and replaced by the default offsets.
        If Not Change Then
          GetFormAppPosition(SEAppl, FormRect, FrmLeft, FrmTop)

          If FrmLeft = 0 And FrmTop = 0 Then
            FrmLeft = DefaultLeftOffset
            FrmTop = DefaultTopOffset
          End If

        End If

        ThisForm.Location = New System.Drawing.Point(FrmLeft, FrmTop)

        ' Measured after the assignment, because the form may not land exactly where it was
        ' asked to.
        LeftDelta = -(ThisForm.Left - FrmLeft)
        TopDelta = -(ThisForm.Top - FrmTop)

        xOff = (-LeftDelta - SEPosX)
        yOff = (-TopDelta - SEPosY)
        ParentLeft = SEPosX
        ParentTop = SEPosY

        ' On a change the measured deltas are applied first. The position is then clamped
        ' against the parent, and the final Location becomes the new stored position.
        If Change Then

          Dim NewTop As Integer = FrmTop + TopDelta
          Dim NewLeft As Integer = FrmLeft + LeftDelta

          GetFormAppPosition(SEAppl, FormRect, NewLeft, NewTop)

          ' A result of (0,0) is again treated as unset.
          If NewLeft = 0 And NewTop = 0 Then
            NewLeft = DefaultLeftOffset
            NewTop = DefaultTopOffset
          End If

          ThisForm.Location = New System.Drawing.Point(NewLeft, NewTop)
          FrmLeft = ThisForm.Left
          FrmTop = ThisForm.Top

        End If

      End If

    End If

  End Sub

  ''' <summary>
  ''' Remove a form from the parent as needed
  ''' </summary>
  ''' <param name="ThisForm">The form to remove from the parent</param>
  ''' <remarks></remarks>
  Public Shared Sub RemoveFormFromParent(ByRef ThisForm As System.Windows.Forms.Form)

    ' Detaches by setting a null parent. A Nothing form is ignored.
    If ThisForm IsNot Nothing Then
      SetParent(ThisForm.Handle, 0)
    End If

  End Sub

  ''' <summary>
  ''' Get the current location of the form
  ''' Coordinates are in Windows Screen coordinates with (0,0) at the upper left corner of the primary screen.
  ''' </summary>
  ''' <param name="ThisForm">The form in question</param>
  ''' <param name="SEAppl">Application window</param>
  ''' <param name="FrmFloating">The floating state of the form</param>
  ''' <param name="FrmLeft">OUt: X pos of the top left corner of this form window</param>
  ''' <param name="FrmTop">OUt: Y pos of the top left corner of this form window</param>
  ''' <remarks></remarks>
  Public Shared Sub GetCurrentLocation(ByVal ThisForm As System.Windows.Forms.Form, _
                                       ByVal SEAppl As Application, _
                                       ByVal FrmFloating As Boolean, _
                                       ByRef FrmLeft As Integer, _
                                       ByRef FrmTop As Integer)

    ' Floating forms report Location directly. Bound forms are corrected by how far the parent
    ' moved since the last measurement.
    If FrmFloating Then

      FrmLeft = ThisForm.Left
      FrmTop = ThisForm.Top

    Else

      Dim r As System.Drawing.Rectangle = GetWindowRectangle(SEAppl.hWnd)

      ' Parent movement since the last measurement. Example: the parent was at (200,100) and is
      ' now at (250,100), giving Xscreen 50 and Yscreen 0.
      Dim Xscreen As Integer = r.X - ParentLeft
      Dim Yscreen As Integer = r.Y - ParentTop

      Dim addx As Integer = 0
      Dim addy As Integer = 0

      ' A parent that did not move leaves the form in place. Location is only converted using
      ' the deltas.
      If Not (Xscreen = 0 And Yscreen = 0) Then

        ' If the maximize state is unchanged, only the shift is removed from the deltas. A
        ' change of state rebuilds the deltas from the offsets saved by SetFormMode.
        If ParentFullScreen = (SEAppl.WindowState = WindowState.WdwStateMaximize) Then
          LeftDelta -= Xscreen
          TopDelta -= Yscreen
        ElseIf SEAppl.WindowState = WindowState.WdwStateMaximize Then
          addx = xOff
          addy = yOff
          LeftDelta = -(r.X + (2 * addx))
          TopDelta = -(r.Y + (2 * addy))
          ParentFullScreen = True
        Else
          addx = (-xOff)
          addy = (-yOff)
          LeftDelta = -(r.X + xOff)
          TopDelta = -(r.Y + yOff)
          ParentFullScreen = False
        End If

        ' The new parent position becomes the reference for the next call.
        ParentLeft = r.X
        ParentTop = r.Y

        ' The form is moved one pixel right and then back, so the last assignment always changes
        ' Location and reaches the window.
        Dim p As Point = New Point(ThisForm.Left + LeftDelta + Xscreen + addx + 1, _
                                   ThisForm.Top + TopDelta + Yscreen + addy)
        ThisForm.Location = p
        p.X -= 1
        ThisForm.Location = p

        ' The returned position is parent-relative again, with the deltas removed.
        FrmLeft = ThisForm.Left + LeftDelta
        FrmTop = ThisForm.Top + TopDelta

      Else

        FrmLeft = ThisForm.Left + LeftDelta
        FrmTop = ThisForm.Top + TopDelta

      End If

    End If

  End Sub

  ''' <summary>
  ''' Return a rectangle describing a window control in terms of XLeft, YTop, Width, Height
  ''' </summary>
  ''' <param name="WinHandle">The window handle</param>
  ''' <returns>Rectangle representing the window ssize and location</returns>
  ''' <remarks></remarks>
  Public Shared Function GetWindowRectangle(ByVal WinHandle As Integer) As Rectangle

    Dim WinRect As RECT

    ' A failed GetWindowRect, for example on an invalid handle, yields an empty rectangle at
    ' (0,0).
    If GetWindowRect(WinHandle, WinRect) = 0 Then
      Return New Rectangle()
    Else
      ' RECT holds edges, but Rectangle needs a size. Example: Left 10 and Right 310 give Width
      ' 300.
      Return New Rectangle(WinRect.Left, WinRect.Top, _
                           WinRect.Right - WinRect.Left, _
                           WinRect.Bottom - WinRect.Top)
    End If

  End Function

  ''' <summary>
  ''' Derive an acceptable form location given the current requested start location
  ''' </summary>
  ''' <param name="xPos">INOUT: X Pos of the top left corner of the form</param>
  ''' <param name="yPos">INOUT: Y Pos of the top left corner of the form</param>
  ''' <param name="FormRect">The rectangle describing the form</param>
  ''' <returns>True if this seems like a reasonable location otherwise False</returns>
  ''' <remarks></remarks>
  Private Shared Function GetFormScreenPosition(ByRef xPos As Integer, _
                                                ByRef yPos As Integer, _
                                                ByVal FormRect As Rectangle) As Boolean

    ' A floating form's stored position equals its Location, so the deltas are reset.
    Dim FormAppCoord As New Point(xPos, yPos)
    TopDelta = 0
    LeftDelta = 0

    'Unbound window generally floats anywhere more or less...but the good old start button must still be available!
    'If a unbound window is asked to be placed partially off screen...then at lease try the TL corner off screen
    'Actual window update can hand this
    Dim isInWorkingArea As Boolean = False
    ' The corner is accepted if any screen's working area contains it, not only the primary
    ' screen's.
    For Each s As Screen In Screen.AllScreens

      If s.WorkingArea.Contains(FormAppCoord) Then
        isInWorkingArea = True
      End If

    Next

    If Not isInWorkingArea Then
      ' An off-screen position is moved onto the primary screen, not onto the nearest one.
      MoveBackToWorkingArea(xPos, yPos, Screen.PrimaryScreen.WorkingArea, FormRect.Width, FormRect.Height)
      Return False
    End If

    Return True

  End Function

  ''' <summary>
  ''' Get the screen location of Solid Edge (for bound object, so this would be a reference to pin from)
  ''' </summary>
  ''' <param name="oApp">The SE application object</param>
  ''' <param name="xPosScreen">(Ref) to X pos to get </param>
  ''' <param name="yPosScreen">(Ref) to Y pos to get</param>
  ''' <remarks></remarks>
  Private Shared Sub GetAppPosition(ByVal oApp As Application, _
                                    ByRef xPosScreen As Integer, _
                                    ByRef yPosScreen As Integer)

    ' The window rectangle is in screen coordinates. It is empty if the handle is invalid.
    Dim AppRect As System.Drawing.Rectangle = GetWindowRectangle(oApp.hWnd)

    'Return the application screen location if it was set
    xPosScreen = AppRect.Left
    yPosScreen = AppRect.Top

  End Sub

  ''' <summary>
  ''' Return the desired form location in relation to the Parent application 
  ''' </summary>
  ''' <param name="oApp">The SE abplication object (the parent)</param>
  ''' <param name="FormRect">The rectangle describing the form</param>
  ''' <param name="xInAppWindow">(Ref) to x coord</param>
  ''' <param name="yInAppWindow">(Ref) to Y coord</param>
  ''' <returns>True if the points seem valid False if we have detected odd startup parameters (such as form offscreen)</returns>
  ''' <remarks></remarks>
  Private Shared Function GetFormAppPosition(ByRef oApp As Application, _
                                             ByVal FormRect As Rectangle, _
                                             ByRef xInAppWindow As Integer, _
                                             ByRef yInAppWindow As Integer) As Boolean

    Dim foundpoint As Boolean = False
    Dim AppRect As System.Drawing.Rectangle

    ' A minimized parent leaves the coordinates unchanged and returns False.
    If oApp.WindowState = WindowState.WdwStateMinimize Then
      Return foundpoint
    End If

    AppRect = GetWindowRectangle(oApp.hWnd)
    Dim tRect As Integer
    Dim lRect As Integer

    'Return the application screen location if it was set
    If oApp.WindowState = WindowState.WdwStateNormal Then 'Normal window location

      foundpoint = True

      ' Converted to screen coordinates for the test and back to parent-relative afterwards.
      Dim FormScreenPoint As New Point(xInAppWindow + AppRect.Left, yInAppWindow + AppRect.Top)

      'Unbound window generally floats anywhere more or less...but the good old start button must still be available!
      'If a unbound window is asked to be placed partially off screen...then at lease try the TL corner off screen
      'Actual window update can hand this
      If Not AppRect.Contains(FormScreenPoint) Then
        lRect = FormScreenPoint.X
        tRect = FormScreenPoint.Y
        MoveBackToWorkingArea(lRect, tRect, AppRect, FormRect.Width, FormRect.Height)
        FormScreenPoint.Y = tRect
        FormScreenPoint.X = lRect
      End If

      xInAppWindow = FormScreenPoint.X - AppRect.Left
      yInAppWindow = FormScreenPoint.Y - AppRect.Top

    ElseIf oApp.WindowState = WindowState.WdwStateMaximize Then 'Maximized, Return the screen point
      foundpoint = True


      ' When maximized, the position is clamped to the working area of the screen holding the
      ' window centre, so the form stays on the monitor the parent fills.
      Dim appMidPoint As New System.Drawing.Point(AppRect.Left + AppRect.Width \ 2, AppRect.Y + AppRect.Height \ 2)

      Dim screenRect As Rectangle = GetScreenRectangleFromPoint(appMidPoint)
      Dim yDiff As Integer = AppRect.Top - screenRect.Top
      Dim xDiff As Integer = AppRect.Left - screenRect.Left

      Dim FormScreenPoint As New Point(xInAppWindow + AppRect.Left, yInAppWindow + AppRect.Top)

      'Unbound window generally floats anywhere more or less...but the good old start button must still be available!
      'If a unbound window is asked to be placed partially off screen...then at lease try the TL corner off screen
      'Actual window update can hand this
      If Not screenRect.Contains(FormScreenPoint) Then
        lRect = FormScreenPoint.X
        tRect = FormScreenPoint.Y
        MoveBackToWorkingArea(lRect, tRect, screenRect, FormRect.Width, FormRect.Height)
        FormScreenPoint.Y = tRect
        FormScreenPoint.X = lRect
      End If

      xInAppWindow = FormScreenPoint.X - AppRect.Left
      yInAppWindow = FormScreenPoint.Y - AppRect.Top

    End If

    ' True only for normal or maximized state. Any other state leaves the coordinates unchanged.
    Return foundpoint

  End Function


  ''' <summary>
  ''' If xpos/ypos if outside the working area then do our best to put it inside
  ''' </summary>
  ''' <param name="xPos">(Ref) to X pos</param>
  ''' <param name="yPos">(Ref) to Y pos</param>
  ''' <param name="workingArea">The screen rectangle we want the (upper left corner of ) the form to be in</param>
  ''' <param name="formWidth">Width of the form</param>
  ''' <param name="formHeight">Height of the form</param>
  ''' <remarks></remarks>
  Private Shared Sub MoveBackToWorkingArea(ByRef xPos As Integer, _
                                           ByRef yPos As Integer, _
                                           ByVal workingArea As Rectangle, _
                                           ByVal formWidth As Integer, _
                                           ByVal formHeight As Integer)

    ' Overflow is tested against the edge minus the default offset, but the fix keeps the whole
    ' form inside. Example: area 0 to 1920 and a form 400 wide at X 2000 move to 1520.
    If (xPos > workingArea.Left + workingArea.Width - DefaultLeftOffset) Then
      xPos = workingArea.Left + workingArea.Width - formWidth
    End If
    ' This runs after the right-edge fix, so a form wider than the area ends up aligned to the
    ' left edge.
    If (xPos < workingArea.Left) Then
      xPos = workingArea.Left
    End If
    If (yPos > workingArea.Top + workingArea.Height - DefaultTopOffset) Then
      yPos = workingArea.Top + workingArea.Height - formHeight
    End If
    If (yPos < workingArea.Top) Then
      yPos = workingArea.Top
    End If

  End Sub

  ''' <summary>
  ''' Get the size and location of the working screen for a point
  ''' </summary>
  ''' <param name="pt">A point that you want the screen for</param>
  ''' <returns>A rectangle representing the screen the point is found on</returns>
  ''' <remarks></remarks>
  Private Shared Function GetScreenRectangleFromPoint(pt As Point) As Rectangle

    ' Falls back to the primary working area when no screen contains the point.
    GetScreenRectangleFromPoint = Nothing

    For Each s As Screen In Screen.AllScreens
      If s.WorkingArea.Contains(pt) Then
        Return s.WorkingArea
      End If
    Next

    Return Screen.PrimaryScreen.WorkingArea

  End Function


End Class
