Option Strict Off

''' <summary>
''' Asks for the count of the "n x" functions (FrmMainGroups calls New, PrivateOptions, XPos,
''' YPos, Func, ShowDialog). Func MultiplyXn edits
''' DimCountNumber, MultiplyXnFullCircle edits DimCount360Number; both also edit ShowSum. OK stores
''' the values in PrivateOptions, Cancel leaves them as they were.
''' </summary>
Friend Class frmDimCount
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must be set before ShowDialog, because Load reads the stored count and ShowSum from it and
    ''' OK writes them back.
    ''' </summary>
    Friend Property PrivateOptions As ToolPrivatePreferences
    Friend Property XPos As Integer
    Friend Property YPos As Integer
    ''' <summary>
    ''' Only MultiplyXnFullCircle selects DimCount360Number; any other value reads and writes
    ''' DimCountNumber.
    ''' </summary>
    Friend Property Func As Integer

    Friend WithEvents NumCount As NumericUpDown
    Friend WithEvents ChkShowSum As CheckBox
    Friend WithEvents BtnOK As Button
    Friend WithEvents BtnCancel As Button
    Private LblCount As Label

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.LblCount = New Label()
        Me.NumCount = New NumericUpDown()
        Me.ChkShowSum = New CheckBox()
        Me.BtnOK = New Button()
        Me.BtnCancel = New Button()
        Me.SuspendLayout()
        Me.LblCount.AutoSize = True
        Me.LblCount.Location = New Point(10, 14)
        Me.LblCount.Name = "LblCount"
        Me.NumCount.Location = New Point(150, 10)
        Me.NumCount.Minimum = 1
        Me.NumCount.Maximum = 999
        Me.NumCount.Size = New Size(60, 20)
        Me.NumCount.Name = "NumCount"
        Me.ChkShowSum.AutoSize = True
        Me.ChkShowSum.Location = New Point(10, 42)
        Me.ChkShowSum.Name = "ChkShowSum"
        Me.BtnOK.DialogResult = DialogResult.OK
        Me.BtnOK.Location = New Point(54, 72)
        Me.BtnOK.Size = New Size(75, 24)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnCancel.DialogResult = DialogResult.Cancel
        Me.BtnCancel.Location = New Point(135, 72)
        Me.BtnCancel.Size = New Size(75, 24)
        Me.BtnCancel.Name = "BtnCancel"
        Me.AcceptButton = Me.BtnOK
        Me.CancelButton = Me.BtnCancel
        Me.ClientSize = New Size(222, 106)
        Me.Controls.AddRange(New Control() {Me.LblCount, Me.NumCount, Me.ChkShowSum, Me.BtnOK, Me.BtnCancel})
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.Name = "frmDimCount"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' Looks up "DimCount." &amp; key and keeps the English text when ToolNls is Nothing or the
    ''' lookup returns a nonzero rc.
    ''' </summary>
    Private Function NlsText(key As String, english As String) As String
        Dim rc As Integer
        Dim value As String = english
        If VALRETIATool.ToolNls IsNot Nothing Then value = VALRETIATool.ToolNls.GetNLString("DimCount." & key, rc)
        If rc <> 0 Then value = english
        Return value
    End Function

    Private Sub frmDimCount_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' StartPosition is Manual, so this position is used as given.
        Me.Location = New Point(XPos, YPos)
        Me.Text = NlsText("Title", "Count")
        LblCount.Text = NlsText("Count", "Number of elements")
        ChkShowSum.Text = NlsText("ShowSum", "Show the sum")
        BtnOK.Text = NlsText("OK", "OK")
        BtnCancel.Text = NlsText("Cancel", "Cancel")
        Dim count As Integer = If(Func = DimEdFunctions.EDimFunctions.MultiplyXnFullCircle, PrivateOptions.DimCount360Number, PrivateOptions.DimCountNumber)
        ' Clamps the stored count to 1..999 because a NumericUpDown value outside its range
        ' throws; a stored 0 shows 1 and 1500 shows 999.
        NumCount.Value = System.Math.Min(System.Math.Max(count, CInt(NumCount.Minimum)), CInt(NumCount.Maximum))
        ChkShowSum.Checked = PrivateOptions.ShowSum
        ' Selects the number so that typing replaces it.
        NumCount.Select(0, NumCount.Text.Length)
    End Sub

    ''' <summary>
    ''' Enter also runs this through AcceptButton, while Cancel and Esc skip it.
    ''' </summary>
    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click
        If Func = DimEdFunctions.EDimFunctions.MultiplyXnFullCircle Then
            PrivateOptions.DimCount360Number = CInt(NumCount.Value)
        Else
            PrivateOptions.DimCountNumber = CInt(NumCount.Value)
        End If
        PrivateOptions.ShowSum = ChkShowSum.Checked
    End Sub
End Class
