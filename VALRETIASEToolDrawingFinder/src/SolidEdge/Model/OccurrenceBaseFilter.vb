' Decides, for both top-level Occurrence and nested SubOccurrence objects, whether an assembly
' walk should handle an occurrence and whether it should descend into its children.
' SetParserOptions must be called before either DoProcessChildren overload, because both read the
' depth limit from the stored options. An empty file key rejects the occurrence outright.
' Otherwise every occurrence is accepted, and children are followed until the configured depth is
' reached, with the reason passed back through ExcludeMessage.
Imports SolidEdgeAssembly_VALRETIA

Namespace SolidEdge.Model

    Friend Class OccurrenceBaseFilter
        Implements IOccurenceFilter

        Protected _ParserOptions As AssemblyParserOptions


        'Implement generic versions, derived classes may override the Document versions to get specific information
        Public Sub New()
        End Sub
        Public Sub SetParserOptions(parserOptions As AssemblyParserOptions) Implements IOccurenceFilter.SetParserOptions

            _ParserOptions = parserOptions

        End Sub

        ''' <summary>
        ''' When the key is empty and False is returned, ExcludeMessage is left untouched, so the
        ''' caller gets no reason text for that case.
        ''' </summary>
        Public Overridable Function DoProcessOccurrence(occ As Occurrence, level As Integer, fileKey As String, parentInfo As OccurrenceNodeInfo, ByRef ExcludeMessage As String) As Boolean Implements IOccurenceFilter.DoProcessOccurrence

            If fileKey = "" Then
                Return False
            End If
            DoProcessOccurrence = True

        End Function

        Public Overridable Function DoProcessOccurrence(subOcc As SubOccurrence, level As Integer, fileKey As String, parentInfo As OccurrenceNodeInfo, ByRef ExcludeMessage As String) As Boolean Implements IOccurenceFilter.DoProcessOccurrence

            If fileKey = "" Then
                Return False
            End If
            DoProcessOccurrence = True

        End Function

        Public Overridable Function DoProcessChildren(occ As Occurrence, level As Integer, fileKey As String, parentInfo As OccurrenceNodeInfo, ByRef ExcludeMessage As String) As Boolean Implements IOccurenceFilter.DoProcessChildren

            If fileKey = "" Then
                Return False
            End If
            ' A MaximumAssemblyLevel of 0 means no limit. Otherwise, with a limit of 3, levels 1
            ' and 2 return True and level 3 returns False, which sets the message "Maximum Level
            ' of 3 reached".
            DoProcessChildren = (_ParserOptions.MaximumAssemblyLevel = 0 Or level < _ParserOptions.MaximumAssemblyLevel)
            If Not DoProcessChildren Then
                ExcludeMessage = String.Format("Maximum Level of {0} reached", _ParserOptions.MaximumAssemblyLevel)
            End If

        End Function

        Public Overridable Function DoProcessChildren(subOcc As SubOccurrence, level As Integer, fileKey As String, parentInfo As OccurrenceNodeInfo, ByRef ExcludeMessage As String) As Boolean Implements IOccurenceFilter.DoProcessChildren

            If fileKey = "" Then
                Return False
            End If
            ' The same depth rule applies here as in the Occurrence overload, but the message says
            ' "level" in lowercase.
            DoProcessChildren = (_ParserOptions.MaximumAssemblyLevel = 0 Or level < _ParserOptions.MaximumAssemblyLevel)
            If Not DoProcessChildren Then
                ExcludeMessage = String.Format("Maximum level of {0} reached", _ParserOptions.MaximumAssemblyLevel)
            End If

        End Function
    End Class
End Namespace
