''' <summary>
''' WindowsFormHelper on the native user32 replacement (out/libuser32.so): rectangles come from the
''' window system, there is no parent window to dock into.
''' </summary>
Public Class WindowPlacementTests
    Implements IDisposable

    Private ReadOnly _Form As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Drawing.Point(100, 120), .Size = New Drawing.Size(300, 200), .ShowInTaskbar = False}

    Public Sub Dispose() Implements IDisposable.Dispose
        _Form.Close()
    End Sub

    <Fact>
    Public Sub BoundForm_WithNoParentToDockInto_GetsTheDefaultOffsetOnScreen()
        Dim app As New SEStandIn.Application
        _Form.Show()
        Application.DoEvents()
        Dim left As Integer = 0
        Dim top As Integer = 0
        WindowsFormHelper.DefaultLeftOffset = 10
        WindowsFormHelper.DefaultTopOffset = 120

        WindowsFormHelper.SetFormMode(_Form, app, False, False, left, top)

        Assert.Equal(New Drawing.Point(10, 120), _Form.Location)
        Assert.True(_Form.Visible)
    End Sub

End Class
