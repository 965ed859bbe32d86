''' <summary>
''' The control of one command bar group: a strip holding the group's element controls, led by the
''' tool image when one is set.
''' </summary>
Public Class CommandBarGroupControl
    Inherits UserControl

    Private ReadOnly _ToolImage As PictureBox

    Public Sub New()
        MyBase.New()
        _ToolImage = New PictureBox With {
            .Name = "ToolImage",
            .Location = New Point(4, 4),
            .Size = New Size(32, 32),
            .SizeMode = PictureBoxSizeMode.Zoom,
            .Visible = False}
        Me.Controls.Add(_ToolImage)
        Me.Height = 40
    End Sub

    ''' <summary>
    ''' The tool's image at the left end of the strip (shown once an image is set).
    ''' </summary>
    Public ReadOnly Property ToolImage() As PictureBox
        Get
            Return _ToolImage
        End Get
    End Property

    ''' <summary>
    ''' Sets the tool image from a file; a missing or unreadable file leaves no image.
    ''' </summary>
    Public Sub SetToolImage(ByVal fileName As String)
        Try
            If Not String.IsNullOrEmpty(fileName) AndAlso IO.File.Exists(fileName) Then
                _ToolImage.Image = Image.FromFile(fileName)
                _ToolImage.Visible = True
            End If
        Catch ex As Exception
            _ToolImage.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' Places the controls left to right (each after its element's PreGap) and sizes the strip.
    ''' </summary>
    Friend Sub LayoutElements(ByVal elements As List(Of CommandBarElement))
        Dim x As Integer = If(_ToolImage.Visible, _ToolImage.Right + 4, 2)
        For Each element As CommandBarElement In elements
            If element.WindowsControl Is Nothing Then Continue For
            If Not Me.Controls.Contains(element.WindowsControl) Then Me.Controls.Add(element.WindowsControl)
            If element.Visible Then
                x += element.PreGap
                element.Location = New Point(x, element.YOffset)
                x += element.Width
            End If
        Next
        Me.Width = x + 2
    End Sub

End Class
