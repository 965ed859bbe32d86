''' <summary>
''' Base class for a element in a commandbar/group
''' </summary>
''' <remarks></remarks>
Public MustInherit Class CommandBarElement

    Private _ParentGrp As CommandBarGroup
    ''' <summary>
    ''' Reference to the actual control
    ''' </summary>
    ''' <remarks></remarks>
    Protected _WindowsControl As System.Windows.Forms.Control
    Private _Name As String
    ''' <summary>
    ''' Visibility is kept here as well as on the control, so Visible and TotalWidth still answer
    ''' when no control exists.
    ''' </summary>
    Private _VisibleInCommandbar As Boolean = True   'Default value visible
    ''' <summary>
    ''' WithEvents lets the TextChanged handlers below push new text into the tooltip.
    ''' </summary>
    Private WithEvents _ToolTipTitle As CommandBarText
    Private WithEvents _ToolTipText As CommandBarText

    ''' <summary>
    ''' Tooltip getting shown
    ''' </summary>
    ''' <remarks></remarks>
    Private _ToolTip As ToolTip
    Private _IsPredefined As Boolean = False

    ''' <summary>
    ''' Gap in pixels between the previous element and this element
    ''' </summary>
    ''' <remarks>By default 0</remarks>
    Private _PreGap As Integer

    ''' <summary>
    ''' Calculates the new y offset for the element inside the commandbarcontrol
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride ReadOnly Property YOffset() As Integer

    ''' <summary>
    ''' Get or set the width of the element
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Property Width() As Integer

    ''' <summary>
    ''' The private parameterless constructor means a subclass can only be built with a name and a
    ''' group.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Constructor with a name
    ''' </summary>
    ''' <param name="Name">Name of the element</param>
    ''' <param name="TBGroup">Parent of the commandbar element</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Name As String, ByVal TBGroup As CommandBarGroup)
        MyBase.New()

        ' TBGroup must not be Nothing, because its Parent is read right below.
        _ParentGrp = TBGroup
        _Name = Name

        ' If setting these texts raises TextChanged, the handlers find _ToolTip still Nothing and
        ' do nothing. Only later changes reach the tooltip.
        _ToolTipTitle = New CommandBarText(_ParentGrp.Parent)
        _ToolTipText = New CommandBarText(_ParentGrp.Parent)

        _ToolTipTitle.Text = Name
        _ToolTipText.Text = ""
        _ToolTip = New ToolTip()
        ' ShowAlways shows the tooltip even when the floating form is not the active window.
        _ToolTip.ShowAlways = True
    End Sub

    ''' <summary>
    ''' Get the parent group
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ParentGroup() As CommandBarGroup
        Get
            Return _ParentGrp
        End Get
    End Property

    ''' <summary>
    ''' Gets the name of the element
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    ''' <summary>
    ''' Get a reference to the windows forms control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property WindowsControl() As System.Windows.Forms.Control
        Get
            Return _WindowsControl
        End Get
    End Property

    ''' <summary>
    ''' Get or set the location of the element
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property Location() As System.Drawing.Point
        Get
            If _WindowsControl IsNot Nothing Then
                Return _WindowsControl.Location
            Else
                Return New Point(0, 0)
            End If
        End Get
        Set(ByVal Value As System.Drawing.Point)
            If _WindowsControl IsNot Nothing Then
                _WindowsControl.Location = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get or sets if the element is visible
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property Visible() As Boolean
        Get
            Return _VisibleInCommandbar
        End Get
        Set(ByVal Value As Boolean)
            ' The flag is stored even when there is no control yet, so TotalWidth still respects
            ' it.
            _VisibleInCommandbar = Value

            If _WindowsControl IsNot Nothing Then
                _WindowsControl.Visible = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get or set the state of the element
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property Enabled() As Boolean
        Get
            If _WindowsControl IsNot Nothing Then
                Return _WindowsControl.Enabled
            Else
                ' An element without a control reports itself as disabled.
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If _WindowsControl IsNot Nothing Then
                _WindowsControl.Enabled = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get the title of the tooltip
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Based on the selected language</remarks>
    Public ReadOnly Property ToolTipTitle() As CommandBarText
        Get
            Return Me._ToolTipTitle
        End Get
    End Property

    ''' <summary>
    ''' Get the text of the tooltip
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Based on the selected language</remarks>
    Public ReadOnly Property ToolTipText() As CommandBarText
        Get
            Return Me._ToolTipText
        End Get
    End Property

    ''' <summary>
    ''' Get a reference to the tooltip
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ToolTip() As System.Windows.Forms.ToolTip
        Get
            Return _ToolTip
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets if the button was predefined and must be reused
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Used when predefining commands in the configfile</remarks>
    Public Property IsPredefined() As Boolean
        Get
            Return Me._IsPredefined
        End Get
        Set(ByVal Value As Boolean)
            Me._IsPredefined = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the gap in pixels in front of the element
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PreGap() As Integer
        Get
            Return Me._PreGap
        End Get
        Set(ByVal Value As Integer)
            Me._PreGap = value
        End Set
    End Property

    ''' <summary>
    ''' Calculates the total width: Width + Pregap
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property TotalWidth() As Integer
        Get
            ' A hidden element takes no space, not even its gap. Example: Width 32 and PreGap 4
            ' give 36, and give 0 when hidden.
            If _VisibleInCommandbar Then
                Return Me.Width + _PreGap
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Implement ToString to get the name of the element when debugging
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Return String.Format("CommandBarElement {0} ({1})", Name, _WindowsControl.GetType().Name)
    End Function

    ''' <summary>
    ''' Updates the tooltiptitle
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TTipTitle_TextChanged() Handles _ToolTipTitle.TextChanged
        If _ToolTip IsNot Nothing Then
            ' Each element owns its own ToolTip, so setting this title affects only this element.
            _ToolTip.ToolTipTitle = _ToolTipTitle.LocalText
        End If
    End Sub

    ''' <summary>
    ''' Updates the tooltiptext
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TTipText_TextChanged() Handles _ToolTipText.TextChanged
        If _ToolTip IsNot Nothing Then
            ' The tooltip is bound to the control the subclass created. A control replaced later
            ' would not carry it.
            _ToolTip.SetToolTip(_WindowsControl, _ToolTipText.LocalText)
        End If
    End Sub

End Class
