''' <summary>
''' A combobox with a list of options
''' </summary>
Public Class CommandBarComboBox
    Inherits CommandBarElement

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="Name">Name of the element</param>
    ''' <param name="CBGroup">Parent of the element</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Name As String, ByVal CBGroup As CommandBarGroup)
        MyBase.New(Name, CBGroup)

        ' The control exists before registration, so the group sees a complete element.
        _WindowsControl = New ComboBox()
        Me.ParentGroup.Elements.Add(Me)

        ' Each item is kept as a CommandBarText, so the list can show it in the selected language.
        _Items = New ArrayList
    End Sub

    ''' <summary>
    ''' Reference to the actual control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ComboBoxControl() As ComboBox
        Get
            Return CType(_WindowsControl, ComboBox)
        End Get
    End Property

    ''' <summary>
    ''' List containing the text of the elements that will be shown in the combobox
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ListElements() As System.Collections.Generic.List(Of String)
        Get
            Dim lst As New System.Collections.Generic.List(Of String)
            ' A new list is built on every call, so changes to the returned list never reach the
            ' combobox.
            For Each it As CommandBarText In _Items
                lst.Add(it.LocalText)
            Next
            Return lst
        End Get
    End Property

    ''' <summary>
    ''' Get or set the selected element
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SelectedElement() As Integer
        Get
            If _WindowsControl IsNot Nothing Then
                ' -1 means no item is selected, or no control exists.
                Return CType(_WindowsControl, ComboBox).SelectedIndex
            Else
                Return -1
            End If
        End Get
        Set(ByVal Value As Integer)
            If _WindowsControl IsNot Nothing Then
                ' A value outside -1 to Items.Count - 1 makes ComboBox throw
                ' ArgumentOutOfRangeException.
                CType(_WindowsControl, ComboBox).SelectedIndex = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get or set the state of the combobox
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property Enabled() As Boolean
        Get
            Return CType(_WindowsControl, ComboBox).Enabled
        End Get
        Set(ByVal Value As Boolean)
            ' Unlike the buttons, the combobox keeps its colours when disabled and only refreshes
            ' around the change.
            _WindowsControl.Refresh()

            CType(_WindowsControl, ComboBox).Enabled = Value

            _WindowsControl.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Get or set the width of the combobox
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property Width() As Integer
        Get
            If _WindowsControl IsNot Nothing And Visible Then
                Return CType(_WindowsControl, ComboBox).Width
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If _WindowsControl IsNot Nothing Then
                CType(_WindowsControl, ComboBox).Width = Value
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
            If _WindowsControl IsNot Nothing Then
                ' The combobox always sits 8 pixels down, whatever its contents.
                Return 8
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Add a new value to the combobox
    ''' </summary>
    ''' <param name="Value">Value of the new element</param>
    ''' <remarks></remarks>
    Public Sub AddElement(ByVal Value As String)
        ' Duplicates are allowed. The whole list is rebuilt, and Items.Clear resets the selection
        ' to -1.
        _Items.Add(New CommandBarText(Me.ParentGroup.Parent, Value))
        Me.ComboBoxControl.Items.Clear()
        Me.ComboBoxControl.Items.AddRange(Me.ListElements.ToArray)
    End Sub
    Private _Items As ArrayList

End Class
