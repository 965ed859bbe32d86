' Controls which ends of a dimension show terminators and projection lines, and which terminator
' type is drawn. For linear and radius dimensions, the left and right settings use the direction
' code from GetDimensionLineDirection, with codes 3 to 6 and codes 0 to 2 or 7 getting opposite
' display modes; other types get one fixed setting. The remaining routines apply both-sides,
' no-projection, inside/outside and intersection-point settings regardless of direction. Every
' change is made on the dimension's Style object.
Imports VALRETIA.SETool.DimEdit.DimensionHelper
Imports DimTypeConstants = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants
Imports Dimension = SolidEdgeFrameworkSupport_VALRETIA.Dimension
Module LineArrow_000
  Friend Sub LineArrowLeft(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean)
    Dim DimensionType As DimTypeConstants = selectedDim.DimensionType
    Dim terminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimFilledArrow
    ' The terminator type is read from the document's style of the same name; if that lookup
    ' throws, the filled-arrow default is kept silently.
    Try
      terminatorType = DimensionHelper.GetStyleByName(selectedDim.Document, selectedDim.Style.Name).TerminatorType
    Catch ex As Exception
    End Try
      Select Case DimensionType
      Case DimTypeConstants.igDimLinear, _
           DimTypeConstants.igDimRadius
        Dim DimensionLineDirection = GetDimensionLineDirection(selectedDim, is3dDocument)
        ' Codes 3 to 6 show terminators with extended projection lines, while codes 0 to 2 and 7
        ' get the extension display with automatic projection lines; LineArrowRight swaps these
        ' two settings.
        Select Case DimensionLineDirection
          Case 3 To 6
            selectedDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igDimTerminator
            selectedDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjExtended
          Case 0 To 2, 7
            selectedDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igDimExtension
            selectedDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjAuto
        End Select
                ' Both ends get the looked-up type even when the code matched neither range.
                selectedDim.Style.OriginTerminatorType = terminatorType
                selectedDim.Style.TerminatorType = terminatorType
      ' Other dimension types only change display modes; their terminator types are not touched.
      Case Else
        selectedDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igDimExtension
        selectedDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjAuto
    End Select
  End Sub
  Friend Sub LineArrowRight(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean)
    Dim DimensionType As DimTypeConstants = selectedDim.DimensionType
    ' Unlike LineArrowLeft, no style lookup is made here; linear and radius dimensions get filled
    ' arrows at both ends.
    Dim terminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimFilledArrow
    Select Case DimensionType
      Case DimTypeConstants.igDimLinear, _
           DimTypeConstants.igDimRadius
        Dim DimensionLineDirection = GetDimensionLineDirection(selectedDim, is3dDocument)
        Select Case DimensionLineDirection
          Case 3 To 6
            selectedDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igDimExtension
            selectedDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjAuto
          Case 0 To 2, 7
            selectedDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igDimTerminator
            selectedDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjExtended
        End Select
        selectedDim.Style.OriginTerminatorType = terminatorType
        selectedDim.Style.TerminatorType = terminatorType
      Case Else
        selectedDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igDimTerminator
        selectedDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjExtended
    End Select
  End Sub

  ''' <summary>
  ''' Applies to every dimension type: terminators and projection lines on both sides, with filled
  ''' arrows at both ends.
  ''' </summary>
  Friend Sub lineArrowBoth(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean)
    Dim DimensionType As DimTypeConstants = selectedDim.DimensionType
    Dim terminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimFilledArrow
    selectedDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igDimBothTermAndProjLines
    selectedDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjBoth
        selectedDim.Style.OriginTerminatorType = terminatorType
        selectedDim.Style.TerminatorType = terminatorType
    End Sub

    ''' <summary>
    ''' Keeps the both-terminators display mode but hides all projection lines, with filled arrows
    ''' at both ends.
    ''' </summary>
    Friend Sub LineArrowNone(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean)
        Dim DimensionType As DimTypeConstants = selectedDim.DimensionType
        Dim terminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimFilledArrow
        selectedDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igDimBothTermAndProjLines
        selectedDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjNone
        selectedDim.Style.OriginTerminatorType = terminatorType
        selectedDim.Style.TerminatorType = terminatorType
    End Sub

    ''' <summary>
    ''' Diameter, tangent and angular coordinate dimensions return False unchanged. Every other type
    ''' gets the both-sides display with filled arrows and has TerminatorPosition flipped, returning
    ''' True either way.
    ''' </summary>
    Friend Function LineArrowsInside(selectedDim As Dimension, ByVal is3dDocument As Boolean) As Boolean
        Select Case selectedDim.DimensionType
            Case DimTypeConstants.igDimDiameter, DimTypeConstants.igDimTangent, _
                 DimTypeConstants.igDimAngularCoordinate
                Return False
        End Select
        Dim terminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimFilledArrow
        selectedDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igDimBothTermAndProjLines
        selectedDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjBoth
        selectedDim.Style.OriginTerminatorType = terminatorType
        selectedDim.Style.TerminatorType = terminatorType
        If selectedDim.TerminatorPosition Then
            selectedDim.TerminatorPosition = False
            Return True
        Else
            selectedDim.TerminatorPosition = True
            Return True
        End If
    End Function

    ''' <summary>
    ''' Toggles intersection-point projection lines between both and none; any other current value
    ''' is left as it is. An exception while reading or writing the setting is swallowed, so the
    ''' routine returns quietly.
    ''' </summary>
    Friend Sub ShowIntersection(selectedDim As Dimension, ByVal is3dDocument As Boolean)
        Try
            If selectedDim.Style.ProjectionLineDisplayForIntersectionPoint = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjBoth Then
                selectedDim.Style.ProjectionLineDisplayForIntersectionPoint = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjNone
            ElseIf selectedDim.Style.ProjectionLineDisplayForIntersectionPoint = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjNone Then
                selectedDim.Style.ProjectionLineDisplayForIntersectionPoint = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjBoth
            End If
        Catch ex As Exception

        End Try
    End Sub


End Module
