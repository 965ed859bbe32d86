''' <summary>
''' One name/value row of the tool info dialog (ToolInfo.GlobalInfo).
''' </summary>
Public Class ToolGlobalInfoHelper
    Public Sub New(name As String, value As String)
        Me.Name = name
        Me.Value = value
    End Sub

    Public Property Name As String
    Public Property Value As String
End Class
