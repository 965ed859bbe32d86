' Sets how radial and diameter dimensions are laid out: text orientation, whether the leader line
' connects, and where the terminator sits. Each function changes the dimension's style or
' terminator in place. It returns True when the dimension type is supported and False otherwise,
' so the caller can tell whether anything was applied.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Module Radius_400

    Friend Function RadiusTextOrientation(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean

        Select Case selectedDim.DimensionType
            Case DimTypeConstants.igRadialDimension,
                         DimTypeConstants.igDiameterDimension
                ' Any orientation other than horizontal, including aligned inside, is switched
                ' back to horizontal, so repeated calls alternate between the two.
                If selectedDim.Style.TextOrientation = DimTextOrientationConstants.igDimTextOrientHorizontal Then
                    selectedDim.Style.TextOrientation = DimTextOrientationConstants.igDimTextOrientAlignedInside
                    Return True
                Else
                    selectedDim.Style.TextOrientation = DimTextOrientationConstants.igDimTextOrientHorizontal
                    Return True
                End If

            Case Else
                Return False
        End Select
    End Function

    Friend Function RadiusLineNotConnect(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean

        If selectedDim.DimensionType = DimTypeConstants.igRadialDimension Then
            ' This differs from RadiusLineConnect only in LineConnect. Both also reset
            ' TerminatorPosition to False.
            selectedDim.Style.LineConnect = False
            selectedDim.TerminatorPosition = False
            Return True
        Else
            Return False
        End If
    End Function

    Friend Function RadiusLineConnect(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean

        If selectedDim.DimensionType = DimTypeConstants.igRadialDimension Then
            selectedDim.Style.LineConnect = True
            selectedDim.TerminatorPosition = False
            Return True
        Else
            Return False
        End If
    End Function

    Friend Function RadiusLineConnInside(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean

        If selectedDim.DimensionType = DimTypeConstants.igRadialDimension Then
            ' LineConnect is left as it is, so this combines with whichever connect state was set
            ' before.
            selectedDim.TerminatorPosition = True

        Else
            Return False
        End If
        Return True
    End Function

End Module
