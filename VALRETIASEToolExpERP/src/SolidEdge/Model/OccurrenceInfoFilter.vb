' Decides whether an assembly occurrence or sub-occurrence is kept in the output and whether its
' children are walked further. The base filter runs first, and a rejection there ends the check at
' once. The remaining checks compare the occurrence's BOM, subassembly-display, internal-component
' and weldment settings with the parser options, and each is on its own switch. A rejected item
' returns False and leaves a readable reason in excludeMessage.
Imports VALRETIA.SETool.ExpERP.SolidEdge.Interfaces
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeFramework_VALRETIA

Namespace SolidEdge.Model
    ''' <summary>
    ''' This filters occurrences and documents based on SE options and 
    ''' external application need (index and don't-care).   
    ''' </summary>
    Friend Class OccurrenceInfoFilter
        Inherits OccurrenceBaseFilter
        Implements IOccurenceFilter

        ''' <summary>
        ''' Output options passed in at construction; the checks below read only the parser options.
        ''' </summary>
        Protected _OutOptions As OutputOptions
        Sub New(ByVal options As OutputOptions)
            _OutOptions = options
        End Sub

        Public Overrides Function DoProcessOccurrence(thisOcc As Occurrence, level As Integer, fileKey As String, parentInfo As OccurrenceNodeInfo, ByRef excludeMessage As String) As Boolean
            Dim res As Boolean = MyBase.DoProcessOccurrence(thisOcc, level, fileKey, parentInfo, excludeMessage)
            If Not res Then Return False

            ' When BOM exclusions are enabled, an occurrence the user marked as not in the BOM is
            ' dropped.
            If Not thisOcc.IncludeInBom AndAlso _ParserOptions.EnableBomExclusions Then
                excludeMessage = "Elements 'IncludeInBOM' is false."
                Return False
            End If

            ' Level 0 is the top assembly and level 1 its direct children, so this only drops
            ' deeper items hidden in subassemblies. For example, level 2 with DisplayInSubAssembly
            ' False and the override off gives False.
            If level >= 2 AndAlso Not thisOcc.DisplayInSubAssembly AndAlso Not _ParserOptions.OverrideHigherLevelExclusion Then
                excludeMessage = "Elements 'DisplayInSubassembly' is false."
                Return False
            End If

            ' Internal and special component checks only apply when the configured SE version
            ' number is 221 or higher.
            If _ParserOptions.SEVersion >= 221 Then
                If Not _ParserOptions.EnableInternalComponents AndAlso thisOcc.IsInternalComponent Then
                    excludeMessage = String.Format("Skip internal component: ({0})", thisOcc.Name)
                    Return False
                End If

                ' A special component here is an internal component whose file key begins with
                ' "/". It is tested separately so it can be kept or dropped on its own option.
                If Not _ParserOptions.EnableSpecialComponents AndAlso (thisOcc.IsInternalComponent And fileKey.StartsWith("/")) Then
                    excludeMessage = String.Format("Skip special component: ({0})", thisOcc.Name)
                    Return False
                End If
            End If

            Return res
        End Function
        Public Overrides Function DoProcessOccurrence(thisSubOcc As SubOccurrence, level As Integer, fileKey As String, parentInfo As OccurrenceNodeInfo, ByRef excludeMessage As String) As Boolean
            Dim res = MyBase.DoProcessOccurrence(thisSubOcc, level, fileKey, parentInfo, excludeMessage)
            If Not res Then Return False

            If thisSubOcc.ExcludeFromReports AndAlso _ParserOptions.EnableBomExclusions Then
                excludeMessage = "Elements 'IncludeInBOM' is false."
                Return False
            End If

            ' Unlike the Occurrence overload, this check has no level test, so a hidden
            ' sub-occurrence is dropped at any depth unless the override is set.
            If thisSubOcc.HideInSubassembly AndAlso Not _ParserOptions.OverrideHigherLevelExclusion Then
                excludeMessage = "Elements 'DisplayInSubassembly' is false."
                Return False
            End If

            If _ParserOptions.SEVersion >= 221 Then
                If Not _ParserOptions.EnableInternalComponents AndAlso thisSubOcc.IsInternalComponent Then
                    excludeMessage = String.Format("Skip internal component: ({0})", thisSubOcc.Name)
                    Return False
                End If

                If Not _ParserOptions.EnableSpecialComponents AndAlso (thisSubOcc.IsInternalComponent And fileKey.StartsWith("/")) Then
                    excludeMessage = String.Format("Skip special component: ({0})", thisSubOcc.Name)
                    Return False
                End If
            End If

            Return res
        End Function

        ''' <summary>
        ''' Skip if IsInternalComponent and _ParserOptions.EnableInternalComponents = False
        ''' </summary>
        ''' <param name="occ"></param>
        ''' <param name="level"></param>
        ''' <param name="fileKey"></param>
        ''' <param name="parentInfo"></param>
        ''' <param name="excludeMessage"></param>
        ''' <returns></returns>
        Public Overrides Function DoProcessChildren(occ As Occurrence, level As Integer, fileKey As String, parentInfo As OccurrenceNodeInfo, ByRef excludeMessage As String) As Boolean
            ' filter weldments if needed
            If Not MyBase.DoProcessChildren(occ, level, fileKey, parentInfo, excludeMessage) Then Return False

            ' Internal components return the option value directly and skip the weldment test. No
            ' excludeMessage is set when they are rejected this way.
            If occ.IsInternalComponent Then
                ' skip internal components if not enabled
                Return _ParserOptions.EnableInternalComponents
            End If

            ' TryCast gives Nothing for part documents, so isWeld becomes a nullable Nothing. The
            ' AndAlso then yields Nothing, which If treats as False, so non-assemblies are never
            ' treated as weldments.
            Dim occDoc = TryCast(occ.OccurrenceDocument, AssemblyDocument)
            Dim isWeld = occDoc?.WeldmentAssembly
            If (_ParserOptions.SkipWeldmends AndAlso isWeld) Then
                excludeMessage = "Skip weldment components"
                Return False
            End If
            Return True
        End Function

        Public Overrides Function DoProcessChildren(subOcc As SubOccurrence, level As Integer, fileKey As String, parentInfo As OccurrenceNodeInfo, ByRef excludeMessage As String) As Boolean
            If Not MyBase.DoProcessChildren(subOcc, level, fileKey, parentInfo, excludeMessage) Then Return False

            If subOcc.IsInternalComponent Then
                Return _ParserOptions.EnableInternalComponents
            End If

            Dim occDoc = TryCast(subOcc.SubOccurrenceDocument, AssemblyDocument)
            Dim isWeld = occDoc?.WeldmentAssembly
            If (_ParserOptions.SkipWeldmends AndAlso isWeld) Then
                excludeMessage = "Skip weldment components"
                Return False
            End If
            Return True
        End Function
    End Class
End Namespace
