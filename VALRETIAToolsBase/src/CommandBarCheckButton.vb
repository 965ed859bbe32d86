''' <summary>
''' A Toggle button with a text or a image
''' </summary>
Public Class CommandBarCheckButton
    Inherits CommandBarElement

    ''' <summary>
    ''' Constructor with a name
    ''' </summary>
    ''' <param name="Name">Name of the element</param>
    ''' <param name="CBGroup">Parent group of the element</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Name As String, ByVal CBGroup As CommandBarGroup)
        MyBase.New(Name, CBGroup)

        ' The CheckBox is created before TabStop is set through WindowsControl, which simply
        ' returns this field.
        _WindowsControl = New CheckBox()
        ' The element registers itself only here, so the chained image constructors never add it
        ' to the group twice.
        Me.ParentGroup.Elements.Add(Me)

        CType(WindowsControl, CheckBox).TabStop = False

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

        CType(WindowsControl, CheckBox).ImageList = ImageList
        CType(WindowsControl, CheckBox).ImageKey = ImageKey
        ' Button appearance makes the CheckBox look like a toggle button rather than a box with a
        ' tick.
        CType(WindowsControl, CheckBox).Appearance = Appearance.Button
        CType(WindowsControl, CheckBox).UseVisualStyleBackColor = True
        CType(WindowsControl, CheckBox).BackColor = CBGroup.Parent.ElementBackColor

        ' CheckedBackColor is what shows the checked state in flat style, because the image does
        ' not change.
        CType(WindowsControl, CheckBox).FlatAppearance.CheckedBackColor = ParentGroup.Parent.ElementSelectedColor
        ' The pressed colour is the same as the hover colour, so pressing looks the same as
        ' hovering.
        CType(WindowsControl, CheckBox).FlatAppearance.MouseDownBackColor = ParentGroup.Parent.ElementMouseOverColor
        CType(WindowsControl, CheckBox).FlatAppearance.MouseOverBackColor = ParentGroup.Parent.ElementMouseOverColor
        CType(WindowsControl, CheckBox).FlatStyle = FlatStyle.Flat
        CType(WindowsControl, CheckBox).FlatAppearance.BorderColor = Color.DarkGray
        CType(WindowsControl, CheckBox).Size = New Size(32, 28)  'Standard button size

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

        CType(WindowsControl, CheckBox).Image = ElementImage
        CType(WindowsControl, CheckBox).Appearance = Appearance.Button
        CType(WindowsControl, CheckBox).UseVisualStyleBackColor = False
        CType(WindowsControl, CheckBox).BackColor = CBGroup.Parent.ElementBackColor

        CType(WindowsControl, CheckBox).FlatAppearance.CheckedBackColor = ParentGroup.Parent.ElementSelectedColor
        CType(WindowsControl, CheckBox).FlatAppearance.MouseDownBackColor = ParentGroup.Parent.ElementMouseOverColor
        CType(WindowsControl, CheckBox).FlatAppearance.MouseOverBackColor = ParentGroup.Parent.ElementMouseOverColor
        CType(WindowsControl, CheckBox).FlatStyle = FlatStyle.Flat
        CType(WindowsControl, CheckBox).FlatAppearance.BorderColor = Color.DarkGray
        CType(WindowsControl, CheckBox).Size = New Size(32, 28)  'Standard button size

    End Sub

    ''' <summary>
    ''' Reference to the actual control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CheckBoxControl() As CheckBox
        Get
            Return CType(_WindowsControl, CheckBox)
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
            Return CType(_WindowsControl, CheckBox).Enabled
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                _WindowsControl.BackColor = Me.ParentGroup.Parent.ElementBackColor
                ' The selected colour has to be restored on enable because disabling overwrote
                ' CheckedBackColor.
                CType(_WindowsControl, CheckBox).FlatAppearance.CheckedBackColor = ParentGroup.Parent.ElementSelectedColor
            Else
                _WindowsControl.BackColor = Me.ParentGroup.Parent.ElementDisabledColor
                ' CheckedBackColor is set to the disabled colour as well, so a disabled checked
                ' button does not still show the selected colour.
                CType(_WindowsControl, CheckBox).FlatAppearance.CheckedBackColor = Me.ParentGroup.Parent.ElementDisabledColor
            End If

            _WindowsControl.Refresh()

            CType(_WindowsControl, CheckBox).Enabled = Value

            'Little trick: update the control again and the disabled effect vanishes.
            _WindowsControl.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Get or set the width of the buton
    ''' </summary>
    ''' <value>Number of pixel</value>
    ''' <returns>Number of pixel</returns>
    ''' <remarks></remarks>
    Public Overrides Property Width() As Integer
        Get
            ' A hidden toggle button reports width 0, so TotalWidth and the layout skip it.
            If _WindowsControl IsNot Nothing And Visible Then
                Return CType(_WindowsControl, CheckBox).Width
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If _WindowsControl IsNot Nothing Then
                CType(_WindowsControl, CheckBox).Width = Value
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
            ' Image buttons sit 5 pixels down and text buttons 8, the same as the push button.
            If _WindowsControl IsNot Nothing Then
                If CType(_WindowsControl, CheckBox).ImageList IsNot Nothing Or _
                    CType(Me._WindowsControl, CheckBox).Image IsNot Nothing Then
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
