Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeFramework_VALRETIA

Namespace SolidEdge.Model

    ''' <summary>
    ''' Processes any occurrence that resolves to a document, and stops descending at
    ''' MaximumAssemblyLevel. Overridable, so derived filters can add rules.
    ''' </summary>
    Friend Class OccurrenceBaseFilter
        Implements IOccurenceFilter

        Protected _ParserOptions As AssemblyParserOptions

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Must be called before DoProcessChildren, which reads _ParserOptions without a check.
        ''' </summary>
        Public Sub SetParserOptions(ByVal parserOptions As AssemblyParserOptions) Implements IOccurenceFilter.SetParserOptions

            _ParserOptions = parserOptions

        End Sub

        ''' <summary>
        ''' An empty fileKey means there is no document, so the node is skipped. A Nothing fileKey
        ''' also equals "" in VB. ExcludeMessage is left unchanged in both cases.
        ''' </summary>
        Public Overridable Function DoProcessOccurrence(ByVal occ As Occurrence,
                                                        ByVal level As Integer,
                                                        ByVal fileKey As String,
                                                        ByVal parentInfo As OccurrenceNodeInfo,
                                                        ByRef ExcludeMessage As String) As Boolean Implements IOccurenceFilter.DoProcessOccurrence

            ' this method will be called primed for all Occurrences including the root occurrence (level = 0)
            ' we can set ExcludeMessage to a suitable text if the processing should NOT procceed

            If fileKey = "" Then
                ' no doc
                Return False
            Else
                ' we want to process to go ahead
                Return True
            End If

        End Function

        ''' <summary>
        ''' Same rule as the Occurrence overload, applied to sub-occurrences.
        ''' </summary>
        Public Overridable Function DoProcessOccurrence(ByVal subOcc As SubOccurrence,
                                                        ByVal level As Integer,
                                                        ByVal fileKey As String,
                                                        ByVal parentInfo As OccurrenceNodeInfo,
                                                        ByRef ExcludeMessage As String) As Boolean Implements IOccurenceFilter.DoProcessOccurrence

            If fileKey = "" Then
                ' no doc
                Return False
            Else
                ' we want to process to go ahead
                Return True
            End If

        End Function

        ''' <summary>
        ''' A MaximumAssemblyLevel of 0 means no limit. With a maximum of 2, children of levels 0
        ''' and 1 are processed but those of level 2 are not, so level 2 is the deepest reached.
        ''' </summary>
        Public Overridable Function DoProcessChildren(ByVal occ As Occurrence,
                                                      ByVal level As Integer,
                                                      ByVal fileKey As String,
                                                      ByVal parentInfo As OccurrenceNodeInfo,
                                                      ByRef ExcludeMessage As String) As Boolean Implements IOccurenceFilter.DoProcessChildren

            ' this method will be called primed for all Occurrences, level will range from 1

            If fileKey = "" Then
                ' no doc
                Return False
            Else
                Dim res As Boolean

                ' check to see if we have reached the max
                ' user options may have a max set
                res = _ParserOptions.MaximumAssemblyLevel = 0 Or level < _ParserOptions.MaximumAssemblyLevel
                If Not res Then
                    ' The message is set only for the depth stop. An empty fileKey returns False
                    ' without a message.
                    ExcludeMessage = $"Maximum Level of {_ParserOptions.MaximumAssemblyLevel} reached"
                End If
                Return res
            End If

        End Function

        ''' <summary>
        ''' Mirrors the Occurrence overload, including the depth rule, for sub-occurrences.
        ''' </summary>
        Public Overridable Function DoProcessChildren(ByVal subOcc As SubOccurrence, ByVal level As Integer, ByVal fileKey As String, ByVal parentInfo As OccurrenceNodeInfo, ByRef ExcludeMessage As String) As Boolean Implements IOccurenceFilter.DoProcessChildren

            ' this method will be called primed for all Occurrences, level will range from 1

            If fileKey = "" Then
                ' no doc
                Return False
            Else
                Dim res As Boolean

                ' check to see if we have reached the max
                ' user options may have a max set
                res = _ParserOptions.MaximumAssemblyLevel = 0 Or level < _ParserOptions.MaximumAssemblyLevel
                If Not res Then
                    ExcludeMessage = $"Maximum level of {_ParserOptions.MaximumAssemblyLevel} reached"
                End If
                Return res
            End If

        End Function


    End Class

End Namespace
