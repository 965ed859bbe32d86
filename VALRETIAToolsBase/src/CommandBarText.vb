''' <summary>
''' A text of the command bar:
''' Text holds a language key or a plain text, LocalText the text in the tool's language.
''' </summary>
Public Class CommandBarText

    Private _Parent As CommandBar
    Private _Text As String = ""

    ''' <summary>
    ''' Raised on every set of Text.
    ''' </summary>
    Public Event TextChanged()

    Public Sub New(ByVal parent As CommandBar)
        _Parent = parent
    End Sub

    Public Sub New(ByVal parent As CommandBar, ByVal text As String)
        Me.New(parent)
        _Text = If(text, "")
    End Sub

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = If(value, "")
            RaiseEvent TextChanged()
        End Set
    End Property

    ''' <summary>
    ''' Text translated through the command bar; a text that is no language key comes back as it is.
    ''' </summary>
    Public ReadOnly Property LocalText() As String
        Get
            If _Parent Is Nothing OrElse _Text = "" Then Return _Text
            Return _Parent.Translate(_Text)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return LocalText
    End Function

End Class
