''' <summary>
''' A push button with a text or a image
''' </summary>
Public Class CommandBarButton
    Inherits CommandBarElement

    Private _Text As CommandBarText

    ''' <summary>
    ''' Constructor with a name
    ''' </summary>
    ''' <param name="Name">Name of the element</param>
    ''' <param name="CBGroup">Parent group of the element</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Name As String, ByVal CBGroup As CommandBarGroup)
        MyBase.New(Name, CBGroup)

        ' The text holder is created before the control because the Text property reads both of
        ' them.
        _Text = New CommandBarText(CBGroup.Parent)
        _WindowsControl = New Button()
        ' The element adds itself to its group only here. The image constructors chain to this
        ' one, so each button is registered exactly once, before any image is set.
        Me.ParentGroup.Elements.Add(Me)

        _WindowsControl.BackColor = SystemColors.Control
        _WindowsControl.TabStop = False

    End Sub

    ''' <summary>
    ''' Constructor with a name and a imagelist
    ''' </summary>
    ''' <param name="Name">Name of the element</param>
    ''' <param name="ImageList">Imagelist containing the images of the buttons</param>
    ''' <param name="ImageKey">Key for the image in the imagelist</param>
    ''' <param name="CBGroup">Parent group of the element</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Name As String, ByVal ImageList As ImageList, ByVal ImageKey As String, ByVal CBGroup As CommandBarGroup)
        Me.New(Name, CBGroup)

        With CType(_WindowsControl, Button)
            .ImageList = ImageList
            .ImageKey = ImageKey
            .UseVisualStyleBackColor = False
            ' An image-list button takes its background from the command bar. The single-image
            ' constructor does not set it, so that button keeps SystemColors.Control until Enabled
            ' is next set.
            .BackColor = CBGroup.Parent.ElementBackColor

            ' The pressed colour is the same as the hover colour, so a click shows no separate
            ' pressed shade.
            .FlatAppearance.MouseDownBackColor = ParentGroup.Parent.ElementMouseOverColor
            .FlatAppearance.MouseOverBackColor = ParentGroup.Parent.ElementMouseOverColor
            .FlatStyle = FlatStyle.Flat
            .FlatAppearance.BorderColor = Color.DarkGray
            .Size = New Size(32, 28)  'Standard button size
        End With

    End Sub

    ''' <summary>
    ''' Constructor with a name and a image
    ''' </summary>
    ''' <param name="Name">Name of the element</param>
    ''' <param name="ElementImage">Image that will be shown on the button</param>
    ''' <param name="CBGroup">Parent group of the commandbarbutton</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Name As String, ByVal ElementImage As Image, ByVal CBGroup As CommandBarGroup)
        Me.New(Name, CBGroup)

        With CType(_WindowsControl, Button)
            .Image = ElementImage
            .UseVisualStyleBackColor = False

            .FlatAppearance.MouseDownBackColor = ParentGroup.Parent.ElementMouseOverColor
            .FlatAppearance.MouseOverBackColor = ParentGroup.Parent.ElementMouseOverColor
            .FlatStyle = FlatStyle.Flat
            .FlatAppearance.BorderColor = Color.DarkGray
            .Size = New Size(32, 28)  'Standard button size
        End With

    End Sub

    ''' <summary>
    ''' Get or set the text of the button
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>The text is only shown when the button has no image</remarks>
    Public Property Text() As String
        Get
            Return _Text.Text
        End Get
        Set(ByVal Value As String)
            ' The caption is only shown when the button has neither an image list nor an image.
            ' Images are set in the constructors, so on image buttons the caption is always
            ' cleared, but the text is still stored for DisplayText.
            _Text.Text = Value
            With CType(_WindowsControl, Button)
                If .ImageList Is Nothing And .Image Is Nothing Then
                    .Text = _Text.LocalText
                Else
                    .Text = ""
                End If
            End With
        End Set
    End Property

    ''' <summary>
    ''' Get the text of the button in the selected language
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DisplayText() As String
        Get
            Return _Text.LocalText
        End Get
    End Property

    ''' <summary>
    ''' Reference to the actual control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ButtonControl() As Button
        Get
            Return CType(_WindowsControl, Button)
        End Get
    End Property

    ''' <summary>
    ''' Get or set the state of the button
    ''' </summary>
    ''' <value>True/False (Enabled/Disabled)</value>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    Public Overrides Property Enabled() As Boolean
        Get
            Return CType(_WindowsControl, Button).Enabled
        End Get
        Set(ByVal Value As Boolean)
            ' The background colour is chosen before Enabled changes. Text-only buttons return to
            ' the system control colour, image buttons to the command bar colour.
            If Value Then
                With CType(_WindowsControl, Button)
                    If .ImageList Is Nothing And .Image Is Nothing Then
                        _WindowsControl.BackColor = SystemColors.Control
                    Else
                        _WindowsControl.BackColor = Me.ParentGroup.Parent.ElementBackColor
                    End If
                End With
            Else
                _WindowsControl.BackColor = Me.ParentGroup.Parent.ElementDisabledColor
            End If

            ' Refreshing both before and after the Enabled change makes the new background paint
            ' at once.
            _WindowsControl.Refresh()

            CType(_WindowsControl, Button).Enabled = Value

            _WindowsControl.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Get or set the width of the button
    ''' </summary>
    ''' <value>Number of pixel</value>
    ''' <returns>Number of pixel</returns>
    ''' <remarks></remarks>
    Public Overrides Property Width() As Integer
        Get
            ' A hidden button reports width 0, so TotalWidth and the group layout leave no room
            ' for it.
            If _WindowsControl IsNot Nothing And Visible Then
                Return CType(_WindowsControl, Button).Width
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If _WindowsControl IsNot Nothing Then
                CType(_WindowsControl, Button).Width = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Calculates the new y offset for the element inside the commandbarcontrol
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property YOffset() As Integer
        Get
            ' Image buttons sit 5 pixels down and text buttons 8, the same offset the combobox
            ' uses.
            If _WindowsControl IsNot Nothing Then
                Dim btn As Button = CType(_WindowsControl, Button)
                If btn.ImageList IsNot Nothing Or btn.Image IsNot Nothing Then
                    Return 5
                Else
                    Return 8
                End If
            Else
                Return 0
            End If
        End Get
    End Property

End Class
