''' <summary>
''' A group of elements on the command bar. The elements add themselves to Elements when they are
''' created.
''' </summary>
Public Class CommandBarGroup

    Private _Parent As CommandBar
    Private _Name As String
    Private _Elements As New List(Of CommandBarElement)
    Private _Control As New CommandBarGroupControl

    ''' <summary>
    ''' The group adds itself to the command bar's groups.
    ''' </summary>
    Public Sub New(ByVal parent As CommandBar, Optional ByVal name As String = "")
        _Parent = parent
        _Name = name
        _Control.BackColor = parent.ElementBackColor
        parent.Groups.Add(Me)
    End Sub

    Public ReadOnly Property Parent() As CommandBar
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

    Public ReadOnly Property Elements() As List(Of CommandBarElement)
        Get
            Return _Elements
        End Get
    End Property

    ''' <summary>
    ''' The control that shows the group (the form is dragged by it).
    ''' </summary>
    Public ReadOnly Property PBUCBControl() As CommandBarGroupControl
        Get
            Return _Control
        End Get
    End Property

End Class
