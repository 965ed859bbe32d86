''' <summary>
''' Holds seven values describing a tool command as plain read/write properties, each stored in a
''' private field without validation or change notification.
''' </summary>
Public Class ToolCommandInfoHelper
    ''' <summary>
    ''' Until assigned, the two Integer fields read as 0 and the five String fields as Nothing, so
    ''' consumers must handle unset values.
    ''' </summary>
    Private _ID As Integer
    Private _Command As String
    Private _Message As String
    Private _Description As String
    Private _Group As String
    Private _Icon As String
    Private _Style As Integer
    ''' <summary>
    ''' Uniqueness across instances is not checked; duplicate IDs are stored as given.
    ''' </summary>
    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property
    Public Property Command As String
        Get
            Return _Command
        End Get
        Set(value As String)
            _Command = value
        End Set
    End Property
    Public Property Message As String
        Get
            Return _Message
        End Get
        Set(value As String)
            _Message = value
        End Set
    End Property
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
        End Set
    End Property
    Public Property Group As String
        Get
            Return _Group
        End Get
        Set(value As String)
            _Group = value
        End Set
    End Property
    Public Property Icon As String
        Get
            Return _Icon
        End Get
        Set(value As String)
            _Icon = value
        End Set
    End Property
    ''' <summary>
    ''' Any Integer is accepted, including negatives; no range or allowed set is enforced.
    ''' </summary>
    Public Property Style As Integer
        Get
            Return _Style
        End Get
        Set(value As Integer)
            _Style = value
        End Set
    End Property
End Class
