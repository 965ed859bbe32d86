' Positions the dimension's value text along its line by setting the break position and distance,
' and toggles the text's background fill. Left and right placement depend on a direction code.
' Linear and radius dimensions get it from GetDimensionLineDirection, while other types use fixed
' codes. Codes 3 to 6 versus 0 to 2 and 7 choose the side, and ValueLeft maps each range to the
' opposite side from ValueRight.
Imports VALRETIA.SETool.DimEdit.DimensionHelper
Imports Dimension = SolidEdgeFrameworkSupport_VALRETIA.Dimension
Module Dimension_500
  ''' <summary>
  ''' Centred text uses a fixed break distance of 0.5 rather than one derived from the style height.
  ''' </summary>
  Friend Sub ValueCenter(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean)
    selectedDim.BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.igDimBreakCenter
    selectedDim.BreakDistance = 0.5
  End Sub
  Friend Sub ValueRight(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean)
    ' -1 marks an unhandled dimension type; it falls in neither range below, so the break settings
    ' stay as they were.
    Dim DimensionLineDirection As Short = -1
    Select Case selectedDim.DimensionType
      Case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimLinear, _
           SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimRadius
        DimensionLineDirection = GetDimensionLineDirection(selectedDim, is3dDocument)

      Case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimDiameter
        DimensionLineDirection = 0
      Case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimCenterPoint
        DimensionLineDirection = 0
      Case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimAngular
        DimensionLineDirection = 3
    End Select

    ' The gap is a quarter of the style's text height, e.g. a height of 0.004 gives 0.001.
    Select Case DimensionLineDirection
      Case 3 To 6
        selectedDim.BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.igDimBreakRight
        selectedDim.BreakDistance = selectedDim.Style.Height / 4.0R
      Case 0 To 2, 7
        selectedDim.BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.igDimBreakLeft
        selectedDim.BreakDistance = selectedDim.Style.Height / 4.0R
    End Select
  End Sub
  Friend Sub ValueLeft(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean)
    Dim DimensionLineDirection As Short = -1
    Select Case selectedDim.DimensionType
      Case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimLinear, _
           SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimRadius
        DimensionLineDirection = GetDimensionLineDirection(selectedDim, is3dDocument)

      Case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimDiameter
        DimensionLineDirection = 3
      ' Center point and angular dimensions use code 3 when DisplayHalf is set, and 0 otherwise.
      Case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimCenterPoint
        If selectedDim.DisplayHalf Then
          DimensionLineDirection = 3
        Else
          DimensionLineDirection = 0
        End If
      Case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimAngular
        If selectedDim.DisplayHalf Then
          DimensionLineDirection = 3
        Else
          DimensionLineDirection = 0
        End If
    End Select

    Select Case DimensionLineDirection
      Case 3 To 6
        selectedDim.BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.igDimBreakLeft
        selectedDim.BreakDistance = selectedDim.Style.Height / 4.0R
      Case 0 To 2, 7
        selectedDim.BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.igDimBreakRight
        selectedDim.BreakDistance = selectedDim.Style.Height / 4.0R
    End Select
  End Sub
  ''' <summary>
  ''' Flips auto-fill on the dimension's style, so calling it twice restores the original setting.
  ''' </summary>
  Friend Sub ValueBackground(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean)
    selectedDim.Style.TextAutoFillBackground = Not (selectedDim.Style.TextAutoFillBackground)
    selectedDim.BringToFront()
  End Sub
End Module
