' Reads identity data from a tool object and decides whether the tool matches the running SE
' version and carries a usable ID. The public constructor hands the object to ReadToolInfo.
' ReadToolInfo either tries the three IPBUToolInfo interface generations from newest to oldest and
' fills fields through the matching GetToolInformation overload, or calls the tool's methods
' late-bound. It then derives HasValidVersion and HasValidID from the version number, the key
' parsed as a braced GUID and the tool index. Finally it fills an empty name or description from
' the short name.
Option Explicit On
Option Infer Off

''' <summary>
''' Class that holds all SE Tool properties
''' </summary>
Friend Class SEToolProperties

#Region " Private Declarations "

    Private _ToolInterfaceVersion As Integer
    Private _ToolIndex As Integer
    Private _ToolKeyIndex As Integer = 0
    ''' <summary>
    ''' Overwritten by TryParseExact in ReadToolInfo whether or not the key parses.
    ''' </summary>
    Private _ToolGUID As System.Guid = New Guid()
    Private _CurrentLanguage As String = ""
    Private _HasValidVersion As Boolean
    Private _HasValidID As Boolean
    Private _ToolShortName As String
    Private _ToolName As String
    Private _ToolDescription As String
    Private _ToolSEVersion As Integer
    Private _DefaultLanguage As String
    Private _Language As String

#End Region

#Region " New "
    ''' <summary>
    ''' Initializes a new instance of the <see cref="SEToolProperties"/> class.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SEToolProperties"/> class.
    ''' </summary>
    ''' <param name="toolInfoObject">The tool information object.</param>
    ''' <param name="currentSEVersion">The current se version.</param>
    ''' <param name="culture">The culture.</param>
    ''' <param name="useExactType">if set to <c>true</c> [use exact type].</param>
    Public Sub New(ByVal toolInfoObject As Object, ByVal currentSEVersion As Integer, ByVal culture As String, ByVal useExactType As Boolean)
        ReadToolInfo(toolInfoObject, currentSEVersion, culture, useExactType)
    End Sub


#End Region

#Region " Public Properties "

    Public ReadOnly Property ToolInterfaceVersion As Integer
        Get
            Return _ToolInterfaceVersion
        End Get
    End Property

    Public ReadOnly Property ToolIndex As Integer
        Get
            Return _ToolIndex
        End Get
    End Property

    Public Property ToolKeyIndex As Integer
        Get
            Return _ToolKeyIndex
        End Get
        Set(value As Integer)
            _ToolKeyIndex = value
        End Set
    End Property
    Public ReadOnly Property ToolGUID As String
        Get
            ' Format "B" gives the braced form, the same form ReadToolInfo requires of the key.
            Return _ToolGUID.ToString("B")
        End Get
    End Property


    Public ReadOnly Property CurrentLanguage As Object
        Get
            Return _CurrentLanguage
        End Get
    End Property

    Public ReadOnly Property HasValidVersion() As Boolean
        Get
            Return _HasValidVersion
        End Get
    End Property

    Public ReadOnly Property HasValidID() As Boolean
        Get
            Return _HasValidID
        End Get
    End Property

    Public ReadOnly Property ToolShortName() As String
        Get
            Return _ToolShortName
        End Get
    End Property

    Public ReadOnly Property ToolName() As String
        Get
            Return _ToolName
        End Get
    End Property

    Public ReadOnly Property ToolDescription() As String
        Get
            Return _ToolDescription
        End Get
    End Property

    Public ReadOnly Property ToolSEVersion() As Integer
        Get
            Return _ToolSEVersion
        End Get
    End Property

    Public ReadOnly Property DefaultLanguage() As String
        Get
            Return _DefaultLanguage
        End Get
    End Property

    Public ReadOnly Property Language() As String
        Get
            Return _Language
        End Get
    End Property

#End Region

#Region " Methods "

    Private Sub ReadToolInfo(ByVal ToolInfoObject As Object, ByVal currentSEVersion As Integer, ByVal Culture As String, ByVal useExactType As Boolean)
        Dim exactToolInstance As Object = Nothing
        Dim toolKey As String = ""
        If useExactType Then
            ' TryCast returns Nothing instead of throwing, so the chain falls through from
            ' interface version 2 to 1 to 0. A value of -1 marks an object implementing none of
            ' them.
            exactToolInstance = TryCast(ToolInfoObject, VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo)
            If exactToolInstance IsNot Nothing Then
                _ToolInterfaceVersion = 2
                ' exactToolInstance is typed Object, so the DirectCast is what selects this
                ' overload at compile time rather than by late binding.
                toolKey = GetToolInformation(DirectCast(exactToolInstance, VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo), Culture)
            Else
                exactToolInstance = TryCast(ToolInfoObject, VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo)
                If exactToolInstance IsNot Nothing Then
                    _ToolInterfaceVersion = 1
                    toolKey = GetToolInformation(DirectCast(exactToolInstance, VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo), Culture)
                Else
                    exactToolInstance = TryCast(ToolInfoObject, VALRETIATool.VALRETIAToolInterfaces.IPBUToolInfo)
                    If exactToolInstance IsNot Nothing Then
                        _ToolInterfaceVersion = 0
                        toolKey = GetToolInformation(DirectCast(exactToolInstance, VALRETIATool.VALRETIAToolInterfaces.IPBUToolInfo), Culture)
                    Else
                        _ToolInterfaceVersion = -1
                    End If
                End If
            End If

            ' Reached when no interface matched, or when the overload threw before setting the
            ' short name. Nothing compares equal to "" in VB, so an unset field counts as empty.
            ' The late-bound calls on Object rely on Option Strict being Off in this file.
            If (Me.ToolShortName = "") Then
                ' Second Try
                Try
                    '' check only for Name, as earlier interfaces did not contain them
                    _ToolIndex = ToolInfoObject.GetToolIndex()
                    _ToolShortName = CStr(ToolInfoObject.GetToolShortName())
                    _ToolSEVersion = ToolInfoObject.GetToolSEVersion()
                    toolKey = ToolInfoObject.GetToolKey()
                Catch ex As Exception
                    '#Error, so no Tool Interface
                End Try
            End If
        Else
            ' On this path only index, short name, SE version and key are read, in that order. A
            ' call that throws leaves the later ones unset; e.g. a failing GetToolSEVersion keeps
            ' version 0 and an empty key.
            Try
                _ToolIndex = ToolInfoObject.GetToolIndex()
                _ToolShortName = CStr(ToolInfoObject.GetToolShortName())
                _ToolSEVersion = ToolInfoObject.GetToolSEVersion()
                toolKey = ToolInfoObject.GetToolKey()
            Catch ex As Exception
                '#Error, so no Tool Interface
            End Try
        End If

        ' With a running version of 220, a tool reporting 0 or 220 is valid and one reporting 219
        ' is not; a running version of 0 skips the comparison.
        If (currentSEVersion = 0) Then
            ' Startscreen zeigt immer alle anieten Tools an.
            Me._HasValidVersion = True
        Else
        ' Tool toolVersion check
            Me._HasValidVersion = (Me._ToolSEVersion = 0) Or (Me._ToolSEVersion = currentSEVersion)
        End If

        ' a real tool id check
        If (System.Guid.TryParseExact(toolKey, "B", _ToolGUID)) Then
            ' Key parsed: any index of 0 or more is valid, provided a short name was read.
            If (Me.ToolIndex >= 0) Then
                Me._HasValidID = (Me.ToolShortName <> String.Empty)
            Else
                ' a negative tool index is not valid
                Me._HasValidID = False
            End If
        Else
            ' a tool with tool index = 0 is a dummy tool just containing menus
            If (Me.ToolIndex = 0) Then
                ' Without a parseable key, such as the empty key returned after an exception, only
                ' index 0 with a short name passes; index 5 with an empty key is invalid.
                Me._HasValidID = (Me.ToolShortName <> String.Empty)
            Else
                Me._HasValidID = False
            End If
        End If

        ' Set values if not available
        If _ToolName = "" Then
            ' The late-bound paths never read a name or description, so these fallbacks give them
            ' at least the short name.
            Me._ToolName = Me._ToolShortName
        End If
        If _ToolDescription = "" Then
            Me._ToolDescription = Me._ToolShortName
        End If
    End Sub

    ''' <summary>
    ''' The three overloads differ only in interface type. The default language is read before
    ''' SetLanguage switches the tool to the requested culture, so DefaultLanguage and
    ''' CurrentLanguage can differ afterwards. Any exception returns an empty key and keeps the
    ''' fields already assigned.
    ''' </summary>
    Private Function GetToolInformation(ByVal toolInfo As VALRETIATool.VALRETIAToolInterfaces.IPBUToolInfo, ByVal culture As String) As String
        Try
            _DefaultLanguage = toolInfo.GetLanguage()

            toolInfo.SetLanguage(culture)

            _ToolIndex = toolInfo.GetToolIndex()
            _ToolShortName = toolInfo.GetToolShortName()
            _ToolSEVersion = toolInfo.GetToolSEVersion()
            _ToolName = toolInfo.GetToolName()
            _ToolDescription = toolInfo.GetToolDescription()
            _CurrentLanguage = toolInfo.GetLanguage()

            Return toolInfo.GetToolKey()

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Same steps as the other overloads, for the interface generation 1 type.
    ''' </summary>
    Private Function GetToolInformation(ByVal ToolInfo As VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo, ByVal culture As String) As String
        Try
            _DefaultLanguage = ToolInfo.GetLanguage()

            ToolInfo.SetLanguage(culture)

            _ToolIndex = ToolInfo.GetToolIndex()
            _ToolShortName = ToolInfo.GetToolShortName()
            _ToolSEVersion = ToolInfo.GetToolSEVersion()
            _ToolName = ToolInfo.GetToolName()
            _ToolDescription = ToolInfo.GetToolDescription()
            _CurrentLanguage = ToolInfo.GetLanguage()

            Return ToolInfo.GetToolKey()

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Same steps for the interface generation 2 type, the first one ReadToolInfo tries.
    ''' </summary>
    Private Function GetToolInformation(ByVal ToolInfo As VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo, ByVal culture As String) As String
        Try
            _DefaultLanguage = ToolInfo.GetLanguage()

            ToolInfo.SetLanguage(culture)

            _ToolIndex = ToolInfo.GetToolIndex()
            _ToolShortName = ToolInfo.GetToolShortName()
            _ToolSEVersion = ToolInfo.GetToolSEVersion()
            _ToolName = ToolInfo.GetToolName()
            _ToolDescription = ToolInfo.GetToolDescription()
            _CurrentLanguage = ToolInfo.GetLanguage()

            Return ToolInfo.GetToolKey()

        Catch ex As Exception
            Return ""
        End Try
    End Function


#End Region

End Class
