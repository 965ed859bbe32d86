''' <summary>
''' One row of the general tolerance table in frmMain: a size range and the tolerance of each class
''' (texts as shown, "-" where the class gives none). The grid makes one column per property, in
''' this order.
''' </summary>
Public Class Tolerance
    Public Sub New(range As String, fine As String, middle As String, rough As String, veryRough As String)
        Me.Range = range
        Me.Fine = fine
        Me.Middle = middle
        Me.Rough = rough
        Me.VeryRough = veryRough
    End Sub

    Public ReadOnly Property Range As String
    Public ReadOnly Property Fine As String
    Public ReadOnly Property Middle As String
    Public ReadOnly Property Rough As String
    Public ReadOnly Property VeryRough As String
End Class
