' Places a tool form either as a floating top-level window in screen coordinates or as a child of
' the Solid Edge main window, and reads back the position to store. SetFormMode switches mode and
' restores a stored position, clamping it to a screen working area or to the application window.
' GetCurrentLocation returns the position to save and corrects for movement of the parent window
' and for changes between full-screen and normal state. Shared fields carry the offsets between
' these calls, so the docked branch of GetCurrentLocation relies on an earlier docked SetFormMode
' call. The Win32 functions are reached through P/Invoke.
Imports System.Drawing
Imports System.Runtime.InteropServices 'to use Dllimport and declare functions

Friend NotInheritable Class WindowsFormHelper

#Region "Declaration"

    ''' <summary>
    ''' Set to True by the floating branch of SetFormMode and to False by the docked branch.
    ''' </summary>
    Friend Shared UseScreenCoordinates As Boolean
    ''' <summary>
    ''' xOff and yOff combine the location correction with the application window origin; they are
    ''' zero in floating mode and are used when the full-screen state changes.
    ''' </summary>
    Private Shared xOff As Integer
    Private Shared yOff As Integer
    ''' <summary>
    ''' Full-screen state of the application when the offsets were last computed; GetCurrentLocation
    ''' compares it with the current state.
    ''' </summary>
    Private Shared ParentFullScreen As Boolean
    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function GetForegroundWindow() As IntPtr
    End Function

    ''' <summary>
    ''' A new parent handle of 0 makes the window top-level again.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    End Function

    ''' <summary>
    ''' Returns 0 on failure, which GetWindowRectangle checks.
    ''' </summary>
    <DllImport("user32.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Shared Function GetWindowRect(ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    End Function

    <DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function GetWindowInfo(hwnd As IntPtr, ByRef pwi As WINDOWINFO) As Boolean
    End Function

    ''' <summary>
    ''' Right and Bottom are edge coordinates, not sizes; GetWindowRectangle subtracts to get width
    ''' and height.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Private Structure WINDOWINFO
        Public cbSize As Integer
        Public rcWindow As RECT
        Public rcClient As RECT
        Public dwStyle As Integer
        Public dwExStyle As Integer
        Public dwWindowStatus As UInt32
        Public cxWindowBorders As UInt32
        Public cyWindowBorders As UInt32
        Public atomWindowType As UInt16
        Public wCreatorVersion As Int16
    End Structure

#End Region

#Region "Set Form Location"
    ''' <summary>
    ''' TopDelta and LeftDelta are added to the form's Top and Left to give the stored position.
    ''' </summary>
    Friend Shared TopDelta As Integer = 0
    Friend Shared LeftDelta As Integer = 0
    ''' <summary>
    ''' Screen position of the application window when the deltas were last computed.
    ''' </summary>
    Friend Shared ParentTop As Integer = 0
    Friend Shared ParentLeft As Integer = 0
    ''' <summary>
    ''' Used whenever a computed docked position comes out as exactly (0,0).
    ''' </summary>
    Friend Shared DefaultTopOffset As Integer = 0
    Friend Shared DefaultLeftOffset As Integer = 0
    ''' <summary>
    ''' True only when the application's main window handle equals the foreground window handle.
    ''' </summary>
    Public Shared Function IsActiveWindow(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Boolean
        Dim foregroundHandle As IntPtr = GetForegroundWindow()
        Return CType(SEAppl.hWnd, IntPtr) = foregroundHandle
    End Function

    Public Shared Sub SetFormMode(ByRef ThisForm As Form, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal Change As Boolean,
                                  ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)


        'change - if true: make parent and
        Dim FrmPosScr As Rectangle
        If FrmFloating = True Then
            If Change = True Then
                ' With Change set, the current location is taken as the start value before the
                ' form is detached.
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
                SetParent(ThisForm.Handle, 0)
            End If
            UseScreenCoordinates = True
            FrmPosScr = WindowsFormHelper.GetWindowRectangle(ThisForm.Handle)
            ' Resets both deltas; if the top-left point lies in no screen's working area, it is
            ' clamped into the primary screen's working area.
            GetFormScreenPosition(FrmLeft, FrmTop, FrmPosScr)
            ThisForm.Location = New Point(FrmLeft, FrmTop)
            xOff = 0
            yOff = 0
        Else
            Dim fxP, fyP, axP, ayP As Integer 'Form and application positions in X and Y
            If Not SEAppl Is Nothing Then
                GetAppPosition(SEAppl, axP, ayP)
                ' Saved so that GetCurrentLocation can detect a later switch into or out of full
                ' screen.
                ParentFullScreen = SEAppl.WindowState = SolidEdgeConstants.SolidEdgeFramework.WindowState.igWinStateFullScreen
                If Change = True Then
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
                UseScreenCoordinates = False
                ' After reparenting, Location is measured relative to the application window.
                Call SetParent(ThisForm.Handle, SEAppl.hWnd)
                FrmPosScr = WindowsFormHelper.GetWindowRectangle(ThisForm.Handle)
                If Change = False Then
                    ' Clamps the stored position into the application window; a result of (0,0),
                    ' such as a clamp to the top-left corner, falls back to the defaults.
                    GetFormAppPosition(SEAppl, FrmPosScr, FrmLeft, FrmTop)
                    If FrmLeft = 0 And FrmTop = 0 Then
                        FrmLeft = DefaultLeftOffset
                        FrmTop = DefaultTopOffset
                    End If
                End If
                ThisForm.Location = New Point(FrmLeft, FrmTop)
                ' Records how the read-back location differs from the requested one: requesting
                ' Left 100 and reading back 92 gives LeftDelta 8.
                LeftDelta = 0 - (ThisForm.Left - FrmLeft)
                TopDelta = 0 - (ThisForm.Top - FrmTop)
                ' Example: LeftDelta 8 and an application left edge of 50 give xOff -58.
                xOff = 0 - LeftDelta - axP
                yOff = 0 - TopDelta - ayP
                ParentLeft = axP
                ParentTop = ayP
                ' The start value came from the undocked location; the delta is applied, the point
                ' is clamped into the application window, and the actual location is read back as
                ' the new stored value.
                If Change = True Then
                    Dim newTop As Integer = FrmTop + TopDelta
                    Dim newLeft As Integer = FrmLeft + LeftDelta
                    GetFormAppPosition(SEAppl, FrmPosScr, newLeft, newTop)
                    If newLeft = 0 And newTop = 0 Then
                        newLeft = DefaultLeftOffset
                        newTop = DefaultTopOffset
                    End If
                    ThisForm.Location = New Point(newLeft, newTop)
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
            End If
        End If
    End Sub

    Public Shared Sub RemoveFormFromParent(ByRef ThisForm As Form)
        If ThisForm Is Nothing Then Exit Sub
        Call SetParent(ThisForm.Handle, 0)
    End Sub
    ''' <summary>
    ''' Floating forms return Left and Top unchanged; docked forms first compensate for changes to
    ''' the application window since the last computation.
    ''' </summary>
    Public Shared Sub GetCurrentLocation(ThisForm As Form, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal FrmFloating As Boolean,
                                         ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        If FrmFloating = True Then
            FrmLeft = ThisForm.Left
            FrmTop = ThisForm.Top
        Else
            Dim winRect As Rectangle = GetWindowRectangle(SEAppl.hWnd)
            Dim LeftDiff, TopDiff, xFull, yFull As Integer
            LeftDiff = winRect.X - ParentLeft
            TopDiff = winRect.Y - ParentTop
            xFull = 0 : yFull = 0
            ' Nothing is moved unless the application window has moved since ParentLeft and
            ' ParentTop were recorded.
            If LeftDiff <> 0 Or TopDiff <> 0 Then
                ' With the same full-screen state, only the move is subtracted: if the window
                ' moved 20 pixels right, LeftDiff is 20 and LeftDelta drops by 20.
                If ParentFullScreen = (SEAppl.WindowState = SolidEdgeConstants.SolidEdgeFramework.WindowState.igWinStateFullScreen) Then
                    LeftDelta -= LeftDiff
                    TopDelta -= TopDiff
                Else
                    ' On a switch into full screen, the offsets are counted twice in the new
                    ' deltas; on a switch back, they are reversed through xFull and yFull.
                    If SEAppl.WindowState = SolidEdgeConstants.SolidEdgeFramework.WindowState.igWinStateFullScreen Then
                        xFull = xOff
                        yFull = yOff
                        LeftDelta = 0 - (winRect.X + 2 * xFull)
                        TopDelta = 0 - (winRect.Y + 2 * yFull)
                        ParentFullScreen = True
                    Else
                        xFull = 0 - xOff
                        yFull = 0 - yOff
                        LeftDelta = 0 - (winRect.X + xOff)
                        TopDelta = 0 - (winRect.Y + yOff)
                        ParentFullScreen = False
                    End If
                End If
                ParentLeft = winRect.X
                ParentTop = winRect.Y
                ' The location is first set one pixel right of the target and then to the target,
                ' so the form is moved twice even when the target equals its current place.
                Dim newP As Point = New Point(ThisForm.Left + LeftDelta + LeftDiff + xFull + 1, ThisForm.Top + TopDelta + TopDiff + yFull)
                ThisForm.Location = newP
                newP.X -= 1
                ThisForm.Location = newP
            End If
            ' The stored position is the read-back location plus the current deltas.
            FrmLeft = ThisForm.Left + LeftDelta
            FrmTop = ThisForm.Top + TopDelta
        End If
    End Sub
    ''' <summary>
    ''' Returns an empty rectangle when GetWindowRect fails.
    ''' </summary>
    Public Shared Function GetWindowRectangle(ByVal WinHandle As Integer) As Rectangle
        Dim rct As WindowsFormHelper.RECT
        If WindowsFormHelper.GetWindowRect(WinHandle, rct) = 0 Then
            Return New Rectangle
        End If
        Return New Rectangle(rct.Left, rct.Top, rct.Right - rct.Left, rct.Bottom - rct.Top)
    End Function
    Private Shared Function GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer, ByVal FormRect As Rectangle) As Boolean
        Dim addinFormPosition As New Point(xPos, yPos)
        TopDelta = 0 : LeftDelta = 0
        Dim bIsInsideWorkArea As Boolean = False

        ' Check that the form position is within screen boundaries
        For Each scr As Screen In Screen.AllScreens
            ' Only the form's top-left point is tested, not its whole rectangle.
            If scr.WorkingArea.Contains(addinFormPosition) Then
                bIsInsideWorkArea = True
            End If
        Next

        If Not bIsInsideWorkArea Then
            MoveBackToWorkingArea(xPos, yPos, Screen.PrimaryScreen.WorkingArea, FormRect.Width, FormRect.Height)
            Return False
        Else
            Return True
        End If
    End Function

    Private Shared Sub GetAppPosition(oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPosScreen As Integer, ByRef yPosScreen As Integer)
        Dim rct As Rectangle = GetWindowRectangle(oApp.hWnd)
        xPosScreen = rct.Left : yPosScreen = rct.Top
    End Sub
    ''' <summary>
    ''' Positions are relative to the application window. When minimized, they are left unchanged
    ''' and False is returned. In normal state they are clamped into the window rectangle. In full
    ''' screen they are clamped into the working area of the screen under the window's centre. Any
    ''' other state leaves them unchanged and returns False.
    ''' </summary>
    Private Shared Function GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, ByVal FormRect As Rectangle,
                                               ByRef xInAppWindow As Integer, ByRef yInAppWindow As Integer) As Boolean
        Dim bIsInsideWorkArea As Boolean = False
        If oApp.WindowState() = SolidEdgeConstants.SolidEdgeFramework.WindowState.igWinStateMinimized Then
            Return bIsInsideWorkArea
        End If
        Dim appRect As Rectangle = GetWindowRectangle(oApp.hWnd)
        If oApp.WindowState() = SolidEdgeConstants.SolidEdgeFramework.WindowState.igWinStateNoState Then
            bIsInsideWorkArea = True
            Dim absPos As New Point(xInAppWindow + appRect.Left, yInAppWindow + appRect.Top)
            If Not appRect.Contains(absPos) Then
                Dim xPos, yPos As Integer
                xPos = absPos.X
                yPos = absPos.Y
                MoveBackToWorkingArea(xPos, yPos, appRect, FormRect.Width, FormRect.Height)
                absPos.Y = yPos
                absPos.X = xPos
            End If
            xInAppWindow = absPos.X - appRect.Left
            yInAppWindow = absPos.Y - appRect.Top
        ElseIf oApp.WindowState() = SolidEdgeConstants.SolidEdgeFramework.WindowState.igWinStateFullScreen Then
            bIsInsideWorkArea = True
            ' Example: a window with Left 1920 and Width 1920 has its centre x at 2880, which
            ' selects the screen whose working area contains that point.
            Dim currentScreen As Rectangle = GetScreenRectangleFromPoint(New Point(appRect.Left + appRect.Width \ 2, appRect.Y + appRect.Height \ 2))
            Dim diffY As Integer = appRect.Top - currentScreen.Top
            Dim diffX As Integer = appRect.Left - currentScreen.Left
            Dim absPos As New Point(xInAppWindow + appRect.Left, yInAppWindow + appRect.Top)
            If Not currentScreen.Contains(absPos) Then
                Dim xPos, yPos As Integer
                xPos = absPos.X
                yPos = absPos.Y
                MoveBackToWorkingArea(xPos, yPos, currentScreen, FormRect.Width, FormRect.Height)
                absPos.Y = yPos
                absPos.X = xPos
            End If
            xInAppWindow = absPos.X - appRect.Left
            yInAppWindow = absPos.Y - appRect.Top
        End If
        Return bIsInsideWorkArea
    End Function

    ''' <summary>
    ''' A point past the right edge is moved so that the form's right edge meets the area's right
    ''' edge: Left 0, Width 1920, form width 300 and xPos 2000 give 1620. Points between the edges
    ''' are kept even when the form reaches past the right or bottom edge.
    ''' </summary>
    Private Shared Sub MoveBackToWorkingArea(ByRef xPos As Integer, ByRef yPos As Integer, ByVal workingArea As Rectangle, ByVal formWidth As Integer, ByVal formHeight As Integer)
        ' moves formPosition within screen working area
        If xPos > workingArea.Left + workingArea.Width Then
            xPos = workingArea.Left + workingArea.Width - formWidth
        End If
        If xPos < workingArea.Left Then
            xPos = workingArea.Left
        End If
        If yPos > workingArea.Top + workingArea.Height Then
            yPos = workingArea.Top + workingArea.Height - formHeight
        End If
        If yPos < workingArea.Top Then
            yPos = workingArea.Top
        End If
    End Sub

    ''' <summary>
    ''' Falls back to the primary working area when no screen contains the point.
    ''' </summary>
    Private Shared Function GetScreenRectangleFromPoint(ByVal pt As Point) As Rectangle
        For Each scr As Screen In Screen.AllScreens
            If scr.WorkingArea.Contains(pt) Then
                Return scr.WorkingArea
            End If
        Next

        Return Screen.PrimaryScreen.WorkingArea
    End Function
#End Region

End Class
