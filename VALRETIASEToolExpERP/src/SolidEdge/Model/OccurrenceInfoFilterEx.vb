' Adds exclusion by document custom property to the base occurrence filter. The constructor turns
' each "name=value" pattern from the output options into a pair of parallel name and value lists,
' one pair for single elements and one for subtrees. Each override asks the base filter first and
' tests the property lists only when the base accepts. The first matching property rejects the
' node and writes a message naming that property.
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeConstants_VALRETIA

Namespace SolidEdge.Model
''' <summary>
'''  Ausschlussliste für Bäume und einzelne Nodes
''' </summary>
Friend Class OccurrenceInfoFilterEx
  Inherits OccurrenceInfoFilter

#Region "Attributes"

  ''' <summary>
  ''' Index i of the names list pairs with index i of the values list. A value of Nothing means any
  ''' non-empty value, "" means an empty value, and any other string means exactly that value.
  ''' </summary>
  Private _ExcludeElementNames As List(Of String)
  Private _ExcludeElementValues As List(Of String)
  ''' <summary>
  ''' Same layout as the element lists, but these are consulted only by DoProcessChildren.
  ''' </summary>
  Private _ExcludeChildrenNames As List(Of String)
  Private _ExcludeChildrenValues As List(Of String)
  Private PropReader As CustomPropertyReader
#End Region

#Region "Construktor"
  Public Sub New(Options As OutputOptions)

    MyBase.New(Options)

    PropReader = New CustomPropertyReader

    InitExcludeLists(Options)

  End Sub

#End Region

#Region "Overrides"
  ''' <summary>
  ''' The base filter's rejection and its message stand unchanged. The element exclude lists are
  ''' tested only after the base accepts, and a property match turns the result to False.
  ''' </summary>
  Public Overrides Function DoProcessOccurrence(thisOcc As Occurrence, level As Integer, fileKey As String,
                                                parentInfo As OccurrenceNodeInfo,
                                                ByRef excludeMessage As String) As Boolean

    If Not MyBase.DoProcessOccurrence(thisOcc, level, fileKey, parentInfo, excludeMessage) Then
      Return False
    End If

    Return (Not TestExcludeList(thisOcc, _ExcludeElementNames, _ExcludeElementValues, excludeMessage))

  End Function
  Public Overrides Function DoProcessOccurrence(thisSubOcc As SubOccurrence, level As Integer, fileKey As String,
                                                parentInfo As OccurrenceNodeInfo,
                                                ByRef excludeMessage As String) As Boolean

    If Not MyBase.DoProcessOccurrence(thisSubOcc, level, fileKey, parentInfo, excludeMessage) Then
      Return False
    End If

    Return (Not TestExcludeList(thisSubOcc, _ExcludeElementNames, _ExcludeElementValues, excludeMessage))

  End Function
  ''' <summary>
  ''' Same order as DoProcessOccurrence, but it tests the children lists, so a match only affects
  ''' whether the subtree is accepted.
  ''' </summary>
  Public Overrides Function DoProcessChildren(thisOcc As Occurrence, level As Integer, fileKey As String,
                                                parentInfo As OccurrenceNodeInfo, ByRef excludeMessage As String) As Boolean

    If Not MyBase.DoProcessChildren(thisOcc, level, fileKey, parentInfo, excludeMessage) Then
      Return False
    End If

    Return (Not TestExcludeList(thisOcc, _ExcludeChildrenNames, _ExcludeChildrenValues, excludeMessage))

  End Function

  Public Overrides Function DoProcessChildren(thisSubOcc As SubOccurrence, level As Integer, fileKey As String,
                                                parentInfo As OccurrenceNodeInfo, ByRef excludeMessage As String) As Boolean

    If Not MyBase.DoProcessChildren(thisSubOcc, level, fileKey, parentInfo, excludeMessage) Then
      Return False
    End If

    Return (Not TestExcludeList(thisSubOcc, _ExcludeChildrenNames, _ExcludeChildrenValues, excludeMessage))

  End Function

#End Region

#Region "Exclude - Utility Methoden"
  Private Sub InitExcludeLists(options As OutputOptions)

    _ExcludeElementNames = New List(Of String)
    _ExcludeElementValues = New List(Of String)
    _ExcludeChildrenNames = New List(Of String)
    _ExcludeChildrenValues = New List(Of String)

    ' A pattern that cannot be parsed is dropped without any message.
    For Each _ex As String In options.ExcludePatternsForElements
      AddElementPattern(_ex)
    Next

    For Each _ex As String In options.ExcludePatternsForChildren
      AddChildrenPattern(_ex)
    Next

  End Sub
  Private Sub AddElementPattern(pattern As String)
    Dim _value As String = ""
    Dim _propname As String

    _propname = GetPropertyText(pattern, _value)
    ' GetPropertyText returns "" for a malformed pattern, so nothing is added. This keeps the
    ' names and values lists the same length.
    If Not String.IsNullOrEmpty(_propname.Trim()) Then
      _ExcludeElementNames.Add(_propname)
      _ExcludeElementValues.Add(_value)

    End If

  End Sub
  Private Sub AddChildrenPattern(Pattern As String)
    Dim _value As String = ""
    Dim _propname As String

    _propname = GetPropertyText(Pattern, _value)
    If Not String.IsNullOrEmpty(_propname.Trim()) Then
      _ExcludeChildrenNames.Add(_propname)
      _ExcludeChildrenValues.Add(_value)

    End If

  End Sub

  ''' <summary>
  ''' Returns True when the node should be excluded. From SEVersion 221 on, internal components
  ''' never match, whatever the lists contain.
  ''' </summary>
  Private Function TestExcludeList(thisOcc As Occurrence, excludeNames As List(Of String), excludeValues As List(Of String),
                                   ByRef excludeMessage As String) As Boolean

    If _ParserOptions.SEVersion >= 221 AndAlso
       thisOcc.IsInternalComponent Then
      Return False
    End If

    ' If the document is not a SolidEdgeDocument, TryCast passes Nothing on to the property test.
    Dim _doc As SolidEdgeDocument = TryCast(thisOcc.OccurrenceDocument, SolidEdgeDocument)
    Dim _ret As Boolean = TestExcludeList(excludeNames, excludeValues, _doc, excludeMessage)

    ' The document object is fetched on every call, so it is released here, once its properties
    ' have been read.
    Call ToolBase.ReleaseCOM(_doc)

    Return _ret

  End Function
  Private Function TestExcludeList(thisSubOcc As SubOccurrence, excludeNames As List(Of String), excludeValues As List(Of String),
                                   ByRef excludeMessage As String) As Boolean

    If _ParserOptions.SEVersion >= 221 AndAlso
       thisSubOcc.IsInternalComponent Then
      Return False
    End If

    Dim _doc As SolidEdgeDocument = TryCast(thisSubOcc.SubOccurrenceDocument, SolidEdgeDocument)
    Dim _ret As Boolean = TestExcludeList(excludeNames, excludeValues, _doc, excludeMessage)

    Call ToolBase.ReleaseCOM(_doc)

    Return _ret

  End Function

  ''' <summary>
  ''' Checks the pairs in list order and stops at the first match. The message then gets the
  ''' property name as a prefix, for example "Property Status: found matching value 'Old'". Empty
  ''' lists always give False.
  ''' </summary>
  Private Function TestExcludeList(excludeNames As List(Of String), excludeValues As List(Of String),
                                   OccDoc As SolidEdgeDocument, ByRef excludeMessage As String) As Boolean

    Dim _ret As Boolean

    For i As Integer = 0 To excludeNames.Count - 1
      _ret = TestPropertyValue(OccDoc, excludeNames(i), excludeValues(i), excludeMessage)
      If _ret Then
        excludeMessage = String.Format("Property {0}: {1}", excludeNames(i), excludeMessage)
        Exit For

      End If
    Next

    Return _ret

  End Function
  ''' <summary>
  ''' Splits on "=" and drops empty parts. "Status=\"Rel\"" gives name "Status" and value "Rel".
  ''' "Status=*" gives Nothing, meaning any value. "Status=\"\"" gives "". "Status", "Status=" and
  ''' "A=B=C" give name "". The value is not trimmed, so spaces after "=" become part of the
  ''' compared text.
  ''' </summary>
  Private Function GetPropertyText(pattern As String, ByRef testValue As String) As String
    Dim _token As String() = New String() {"="}
    Dim _pattern As String() = pattern.Split(_token, StringSplitOptions.RemoveEmptyEntries)

    testValue = Nothing
    If _pattern.Count = 2 Then
      testValue = _pattern(1).Replace("""", "")
      If testValue = "*" Then
        testValue = Nothing
      End If
      GetPropertyText = _pattern(0).Trim()
    Else
      GetPropertyText = ""
    End If

  End Function
  ''' <summary>
  ''' Excludes only when the reader succeeds in reading the property. A property that cannot be read
  ''' never excludes.
  ''' </summary>
  Private Function TestPropertyValue(occDocument As SolidEdgeDocument,
                                     propname As String, testValue As String, ByRef excludeMessage As String) As Boolean
    Dim _retvalue As Boolean = False
    Dim _propvalue As String = ""

    If PropReader.GetDocCustomStringProperty(occDocument, propname, _propvalue) Then
      ' VB compares a Nothing string as equal to "". So a Nothing test value with a blank property
      ' falls through to Case "" and also excludes, which means "*" matches whenever the property
      ' can be read.
      If testValue Is Nothing AndAlso (_propvalue.Trim.Length > 0) Then
        excludeMessage = String.Format("found any value '{0}'", _propvalue)
        _retvalue = True

      Else
        Select Case testValue
          Case ""
            If _propvalue.Trim.Length = 0 Then
              excludeMessage = "found empty value"
              _retvalue = True

            End If

          Case Else
            ' The comparison is exact and case-sensitive against the untrimmed property text.
            If testValue.Equals(_propvalue) Then
              excludeMessage = String.Format("found matching value '{0}'", _propvalue)
              _retvalue = True

            End If

        End Select
      End If
    End If

    Return _retvalue

  End Function
#End Region

End Class
End Namespace
