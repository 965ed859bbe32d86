' Builds prefix and suffix texts that show a dimension as a count times one part, and toggles
' simple min, max and x45° suffixes. GenerateCountStrings fills the module-level Prefix,
' PrefixFormat, PrefixFormatAng and Suffix fields, which every Multiply function then reads. So it
' must run first, with the same ShowSum and full-circle choice. Each Multiply function returns
' False and changes nothing for dimension types it does not handle. Because of Option Compare
' Text, the "min" and "max" checks ignore letter case.
Option Compare Text

Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Module PredefinedPräfixOrSuffix_1100

    ''' <summary>
    ''' Module-level field that is shared by every caller.
    ''' </summary>
    Public CurrentCount As Integer

    Private Prefix As String
    Friend PrefixFormat As String
    Friend PrefixFormatAng As String
    Friend Suffix As String

    ''' <summary>
    ''' With ShowSum on and count 2, a linear dimension later gets "2 x 12.5 ( =" before its shown
    ''' value of 25, and ")" after it. With ShowSum off, both formats become "{0} x", so the part
    ''' value is dropped and only "2 x" appears. In the full-circle branch, PrefixFormat stays "{0}
    ''' x" and only the angular format and suffix change.
    ''' </summary>
    Public Sub GenerateCountStrings(ByVal count As Integer, ByVal pOptions As ToolPrivatePreferences, IsFullCircle As Boolean)
        ' Radial and diameter dimensions use this fixed text, so their count comes from this call
        ' and not from each function's own multiplier.
        Prefix = count.ToString + " x"
        PrefixFormat = "{0} x"
        PrefixFormatAng = ""
        Suffix = ""
        If pOptions.ShowSum Then
            If IsFullCircle Then
                PrefixFormatAng = "{0} x {1:0.#}°"
                Suffix = "( = 360° )"
            Else
                PrefixFormat = "{0} x {1:0.#} ("
                PrefixFormatAng = "{0} x {1:0.#}° ("
                Suffix = ")"
                PrefixFormat += " ="
                PrefixFormatAng += " ="
            End If
        Else
            PrefixFormat = "{0} x"
            PrefixFormatAng = "{0} x"
            Suffix = ""
        End If
    End Sub

    Friend Sub MinDim(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean)
        ' When "min" is already set, it is removed and the prefix is left alone. Otherwise "min"
        ' is set and any count prefix is cleared.
        If selectedDim.SuffixString = "min" Then
            selectedDim.SuffixString = ""
        Else
            selectedDim.SuffixString = "min"
            selectedDim.PrefixString = ""
        End If
    End Sub

    Friend Sub MaxDim(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean)
        ' This toggles "max" the same way MinDim toggles "min".
        If selectedDim.SuffixString = "max" Then
            selectedDim.SuffixString = ""
        Else
            selectedDim.SuffixString = "max"
            selectedDim.PrefixString = ""
        End If
    End Sub

    Friend Sub X45Deg(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean)
        selectedDim.SuffixString = "x45°"
    End Sub

    Friend Function MultiplyX2(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean
        ' The Select Case below sets the prefix and suffix. The If chain after it writes the same
        ' values again, so the visible result is that of a single pass.
        Dim type As DimTypeConstants = selectedDim.DimensionType
        Dim Multi As Integer = 2

        Select Case selectedDim.DimensionType
            Case DimTypeConstants.igAngularDimension
                ' The value is converted from radians to degrees after dividing by the count. For
                ' example, π/2 with count 2 gives 45, which formats as "2 x 45° ( =".
                selectedDim.PrefixString = String.Format(PrefixFormatAng, Multi, selectedDim.Value / Multi * 180 / Math.PI)
                selectedDim.SuffixString = Suffix
                ' Only a Basic display is switched to Normal; any other display type is kept.
                If selectedDim.DisplayType = DimDispTypeConstants.igDimDispBasic Then selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal

            Case DimTypeConstants.igLinearDimension
                ' The value is multiplied by 1000 and then split by the count. For example, 0.025
                ' with count 2 gives 12.5.
                selectedDim.PrefixString = String.Format(PrefixFormat, Multi, selectedDim.Value * 1000 / Multi)
                selectedDim.SuffixString = Suffix
                If selectedDim.DisplayType = DimDispTypeConstants.igDimDispBasic Then selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal

            Case DimTypeConstants.igRadialDimension,
                     DimTypeConstants.igDiameterDimension,
                     DimTypeConstants.igSphericalDiameterDimension
                selectedDim.PrefixString = Prefix
                If selectedDim.DisplayType = DimDispTypeConstants.igDimDispBasic Then selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal

            Case Else
                Return False
        End Select

        If type = DimTypeConstants.igAngularDimension Then
            selectedDim.PrefixString = String.Format(PrefixFormatAng, Multi, selectedDim.Value / Multi * 180 / Math.PI)
            selectedDim.SuffixString = Suffix
            If selectedDim.DisplayType = DimDispTypeConstants.igDimDispBasic Then selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal

        ElseIf type = DimTypeConstants.igLinearDimension Then
            selectedDim.PrefixString = String.Format(PrefixFormat, Multi, selectedDim.Value * 1000 / Multi)
            selectedDim.SuffixString = Suffix
            If selectedDim.DisplayType = DimDispTypeConstants.igDimDispBasic Then selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal

        ElseIf (type = DimTypeConstants.igRadialDimension) Or
                    (type = DimTypeConstants.igDiameterDimension) Or
                    (type = DimTypeConstants.igSphericalDiameterDimension) Then

            selectedDim.PrefixString = Prefix
            If selectedDim.DisplayType = DimDispTypeConstants.igDimDispBasic Then selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal

        Else
            Return False
        End If
        Return True

    End Function

    Friend Function MultiplyX4(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean
        Dim type As DimTypeConstants = selectedDim.DimensionType
        Dim Multi As Integer = 4

        If type = DimTypeConstants.igAngularDimension Then
            selectedDim.PrefixString = String.Format(PrefixFormatAng, Multi, selectedDim.Value / Multi * 180 / Math.PI)
            selectedDim.SuffixString = Suffix
            If selectedDim.DisplayType = DimDispTypeConstants.igDimDispBasic Then selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal

        ElseIf type = DimTypeConstants.igLinearDimension Then
            selectedDim.PrefixString = String.Format(PrefixFormat, Multi, selectedDim.Value * 1000 / Multi)
            selectedDim.SuffixString = Suffix
            If selectedDim.DisplayType = DimDispTypeConstants.igDimDispBasic Then selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal

        ElseIf (type = DimTypeConstants.igRadialDimension) Or
                        (type = DimTypeConstants.igDiameterDimension) Or
                        (type = DimTypeConstants.igSphericalDiameterDimension) Then

            selectedDim.PrefixString = Prefix
            If selectedDim.DisplayType = DimDispTypeConstants.igDimDispBasic Then selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal

        Else
            Return False
        End If
        Return True
    End Function

    Friend Function MultiplyXn(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean, ByVal pOptions As ToolPrivatePreferences) As Boolean
        Dim type As DimTypeConstants = selectedDim.DimensionType
        ' The count comes from the user preference, so it can differ from the count that was used
        ' to build Prefix for radial dimensions.
        Dim Multi As Integer = pOptions.DimCountNumber

        If type = DimTypeConstants.igAngularDimension Then
            selectedDim.PrefixString = String.Format(PrefixFormatAng, Multi, selectedDim.Value / Multi * 180 / Math.PI)
            selectedDim.SuffixString = Suffix
            If selectedDim.DisplayType = DimDispTypeConstants.igDimDispBasic Then selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal

        ElseIf type = DimTypeConstants.igLinearDimension Then
            selectedDim.PrefixString = String.Format(PrefixFormat, Multi, selectedDim.Value * 1000 / Multi)
            selectedDim.SuffixString = Suffix
            If selectedDim.DisplayType = DimDispTypeConstants.igDimDispBasic Then selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal

        ElseIf (type = DimTypeConstants.igRadialDimension) Or
                        (type = DimTypeConstants.igDiameterDimension) Or
                        (type = DimTypeConstants.igSphericalDiameterDimension) Then

            selectedDim.PrefixString = Prefix
            If selectedDim.DisplayType = DimDispTypeConstants.igDimDispBasic Then selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal

        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' This is only meant for angular dimensions. It ignores the measured value and shows 360 split
    ''' evenly.
    ''' </summary>
    Friend Function MultiplyXnFullCircle(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean, ByVal pOptions As ToolPrivatePreferences) As Boolean
        Dim type As DimTypeConstants = selectedDim.DimensionType
        Dim MultNr As Integer = pOptions.DimCount360Number

        If type = DimTypeConstants.igAngularDimension Then
            ' For example, 8 gives "8 x 45°", and 7 gives 51.428…, which shows as "7 x 51.4°".
            ' With the full-circle strings the suffix reads "( = 360° )".
            selectedDim.PrefixString = String.Format(PrefixFormatAng, MultNr, 360 / MultNr)
            selectedDim.SuffixString = Suffix
            ' Unlike the other Multiply functions, this one forces the Basic display.
            selectedDim.DisplayType = DimDispTypeConstants.igDimDispBasic
            ' center lines
            selectedDim.Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayNone
            selectedDim.Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplay
        Else
            Return False
        End If
        Return True
    End Function

End Module
