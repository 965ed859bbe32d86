''' <summary>
''' Closes the message boxes the tool shows (MsgBox) and keeps their texts, so a test can check them.
''' </summary>
Friend Class MessageBoxWatcher
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Private WithEvents _Timer As New System.Windows.Forms.Timer With {.Interval = 100}

    Public Sub New()
        _Timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles _Timer.Tick
        For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList
            If Not f.GetType.Name.Contains("MessageBox") Then Continue For
            Dim fi = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Messages.Add(If(fi Is Nothing, f.Text, CStr(fi.GetValue(f))))
            f.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Timer.Stop()
        _Timer.Dispose()
    End Sub
End Class
