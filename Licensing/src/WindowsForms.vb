Imports System.Windows.Forms

Friend NotInheritable Class WindowsForms

    ''' <summary>
    ''' Screen location of the form may not be out of reach
    ''' </summary>
    ''' <param name="Top">New top position of the left corner</param>
    ''' <param name="Left">New left position</param>
    ''' <param name="Width">Width of the screen, if bigger than the
    ''' working area than the width is decreased by 50 pixels</param>
    ''' <param name="Height">Height of the screen, if bigger than the
    ''' working area than the height is decreased by 50 pixels</param>
    ''' <returns>True when the input locations and size where adapted</returns>
    Friend Shared Function CorrectWindowPositions(ByVal TheForm As Form,
        ByRef Top As Integer, ByRef Left As Integer, ByRef Width As Integer, ByRef Height As Integer) As Boolean
        Dim theScreen As Screen = My.Computer.Screen
        ' These defaults only apply when no screen is reported.
        Dim minX = 0
        Dim maxX = 1
        Dim minY = 0
        Dim maxY = 1
        Dim Changes As Boolean = False

        ' Builds one box around all working areas. With monitors of different sizes or gaps
        ' between them, the box includes area that no screen shows.
        For i As Integer = 0 To Screen.AllScreens.Count - 1
            Dim theScr As Screen = Screen.AllScreens(i)
            If i = 0 Then
                minX = theScr.WorkingArea.Left
                maxX = theScr.WorkingArea.Right
                minY = theScr.WorkingArea.Top
                maxY = theScr.WorkingArea.Bottom
            Else
                If minX > theScr.WorkingArea.Left Then minX = theScr.WorkingArea.Left
                If maxX < theScr.WorkingArea.Right Then maxX = theScr.WorkingArea.Right
                If minY > theScr.WorkingArea.Top Then minY = theScr.WorkingArea.Top
                If maxY < theScr.WorkingArea.Bottom Then maxY = theScr.WorkingArea.Bottom
            End If
        Next i

        If Height > maxY - minY Then
            ' An oversized window ends up 50 pixels smaller than the span, e.g. a height of 1200
            ' on a 1040-pixel span becomes 990.
            Height = maxY - minY - 50
            Changes = True
        End If
        If Width > maxX - minX Then
            Width = maxX - minX - 50
            Changes = True
        End If
        If Top < minY Then
            Top = minY
            Changes = True
        ElseIf Top >= maxY - 50 Then
            Top = maxY - 50
            Changes = True
        End If
        If Left < minX Then
            Left = minX
            Changes = True
        ElseIf Left >= maxX - 50 Then
            Left = maxX - 50
            Changes = True
        End If

        Return Changes

    End Function

End Class
