' Gives a dimension a dot terminator at one end and a filled arrow at the other, or dots at both
' ends, by changing its style's TerminatorType and OriginTerminatorType. For linear and radius
' dimensions, which style end gets the dot depends on the direction code from
' GetDimensionLineDirection, so left and right refer to where the end appears; other types use a
' fixed assignment. Each routine reads TerminatorPosition before touching the style and writes the
' same value back afterwards, so that order of steps has to be kept.
Imports VALRETIA.SETool.DimEdit.DimensionHelper
Imports DimTypeConstants = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants
Imports Dimension = SolidEdgeFrameworkSupport_VALRETIA.Dimension
Module Dot_200
  Friend Sub PointRight(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean)
    Dim DimensionType As DimTypeConstants = selectedDim.DimensionType
    Dim terminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimFilledArrow
    Dim currentTermPosition As Boolean
    If (DimensionType = DimTypeConstants.igDimLinear _
      Or DimensionType = DimTypeConstants.igDimRadius) Then
      currentTermPosition = selectedDim.TerminatorPosition
      Dim DimensionLineDirection As Short = GetDimensionLineDirection(selectedDim, is3dDocument)
      ' Codes 3 to 6 put the dot on the origin end, and codes 0 to 2 and 7 on the terminator end;
      ' any other code changes no terminator, but the position is still written back.
      Select Case DimensionLineDirection
        Case 3 To 6
          selectedDim.Style.TerminatorType = terminatorType
          selectedDim.Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimDot
        Case 0 To 2, 7
          selectedDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimDot
          selectedDim.Style.OriginTerminatorType = terminatorType
      End Select
      selectedDim.TerminatorPosition = currentTermPosition
    Else
      currentTermPosition = selectedDim.TerminatorPosition
      selectedDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimDot
      selectedDim.Style.OriginTerminatorType = terminatorType
      selectedDim.TerminatorPosition = currentTermPosition
    End If
  End Sub
  Friend Sub PointLeft(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean)
    Dim DimensionType As DimTypeConstants = selectedDim.DimensionType
    Dim terminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimFilledArrow
    Dim currentTermPosition As Boolean
    If (DimensionType = DimTypeConstants.igDimLinear _
      Or DimensionType = DimTypeConstants.igDimRadius) Then
      currentTermPosition = selectedDim.TerminatorPosition
      Dim DimensionLineDirection As Short = GetDimensionLineDirection(selectedDim, is3dDocument)
      ' This mirrors PointRight: codes 3 to 6 put the dot on the terminator end, and codes 0 to 2
      ' and 7 on the origin end.
      Select Case DimensionLineDirection
        Case 3 To 6
          selectedDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimDot
          selectedDim.Style.OriginTerminatorType = terminatorType
        Case 0 To 2, 7
          selectedDim.Style.TerminatorType = terminatorType
          selectedDim.Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimDot
      End Select
      selectedDim.TerminatorPosition = currentTermPosition
    Else
      currentTermPosition = selectedDim.TerminatorPosition
      selectedDim.Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimDot
      selectedDim.Style.TerminatorType = terminatorType
      selectedDim.TerminatorPosition = currentTermPosition
    End If
  End Sub
  Friend Sub PointBoth(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean)

    Dim DimensionType As DimTypeConstants = selectedDim.DimensionType
    Dim currentTermPosition = selectedDim.TerminatorPosition
    selectedDim.Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimDot
    selectedDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igDimDot
    ' Besides dotting both ends, it shows terminators and projection lines on both sides, for any
    ' dimension type.
    selectedDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igDimBothTermAndProjLines
    selectedDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igDimProjBoth

    selectedDim.TerminatorPosition = currentTermPosition
  End Sub

End Module
