' Switches a dimension between special display kinds: reference, raw part with brackets,
' inspection, overlap and equal-sign overrides. Several functions first leave a competing state,
' such as overlap display or brackets, so that two markings do not stack. Most are toggles, so
' calling one twice brings the display state back, while the Equal variants and RawPartDim only
' set values.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Module Special_800

    Friend Function ReferenceDim(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension,
                                                                  is3dDocument As Boolean) As Boolean

        If selectedDim.DisplayType = DimDispTypeConstants.igDimDispReference Then
            selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal
        Else
            selectedDim.DisplayType = DimDispTypeConstants.igDimDispReference
        End If
        ' Runs after either branch, so brackets are switched off both when reference display is
        ' turned on and when it is turned off.
        DimensionHelper.SwitchBracketsOff(selectedDim, "[", "]")
        Return True
    End Function

    Friend Function RawPartDim(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean
        DimensionHelper.SwitchBrackets(selectedDim, "[", "]")
        ' Inspection is cleared and the display is forced to Normal, so a raw part dimension never
        ' keeps reference, overlap or inspection marking.
        selectedDim.Inspection = False
        selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal

        Return True
    End Function

    Friend Function InspectionDim(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean
        ' Overlap display is left first, then brackets are switched off, and only then is the
        ' inspection flag inverted.
        If selectedDim.DisplayType = DimDispTypeConstants.igDimDispOverlap Then selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal
        DimensionHelper.SwitchBracketsOff(selectedDim, "[", "]")
        selectedDim.Inspection = Not selectedDim.Inspection
        Return True
    End Function

    ''' <summary>
    ''' Clears all four text parts and inspection, then toggles between Overlap and Normal display.
    ''' A display type other than Overlap, such as Reference, ends up as Overlap.
    ''' </summary>
    Friend Sub BaseDim(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean)
        selectedDim.SuperfixString = ""
        selectedDim.SubfixString = ""
        selectedDim.PrefixString = ""
        selectedDim.SuffixString = ""
        selectedDim.Inspection = False

        If selectedDim.DisplayType = DimDispTypeConstants.igDimDispOverlap Then
            selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal
        Else
            selectedDim.DisplayType = DimDispTypeConstants.igDimDispOverlap
        End If
    End Sub

    Friend Function Equal(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean

        Select Case selectedDim.DimensionType
            ' Radial and diameter dimensions return False here. Spherical diameter is accepted,
            ' unlike in ReferenceEqual.
            Case DimTypeConstants.igLinearDimension,
                     DimTypeConstants.igAngularDimension,
                     DimTypeConstants.igArcLengthDimension,
                     DimTypeConstants.igCoordinateDimension,
                     DimTypeConstants.igSphericalDiameterDimension
                selectedDim.SuperfixString = ""
                selectedDim.SubfixString = ""
                selectedDim.PrefixString = ""
                selectedDim.SuffixString = ""
                ' The override replaces the shown value with "=", and the four text parts are
                ' cleared first so only "=" remains.
                selectedDim.OverrideString = "="
                selectedDim.Style.NTSSymbol = DimNTSTypeConstants.igDimNTSBasic
            Case Else
                Return False
        End Select
        Return True
    End Function

    Friend Function ReferenceEqual(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean

        Select Case selectedDim.DimensionType
            Case DimTypeConstants.igLinearDimension,
                     DimTypeConstants.igAngularDimension,
                     DimTypeConstants.igArcLengthDimension,
                     DimTypeConstants.igCoordinateDimension
                selectedDim.SuperfixString = ""
                selectedDim.SubfixString = ""
                selectedDim.PrefixString = ""
                selectedDim.SuffixString = ""
                ' Same as Equal, except the override is "(=)" and spherical diameter dimensions
                ' are rejected.
                selectedDim.OverrideString = "(=)"
                selectedDim.Style.NTSSymbol = DimNTSTypeConstants.igDimNTSBasic
            Case Else
                Return False
        End Select
        Return True
    End Function

End Module
