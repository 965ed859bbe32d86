Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

''' <summary>
''' Each command takes the selected dimension and returns True when it changed it, or False when its
''' dimension type is not handled, leaving the dimension untouched; every prefix edit goes through
''' DimensionHelper.AddOrRemoveSubStringAfter with the shared ReplaceList.
''' </summary>
Module Prefix_600

    ''' <summary>
    ''' Every prefix command passes this list to the helper. Tokens that contain another entry
    ''' ("S%DI", "SW", "Sys") are listed before that entry.
    ''' </summary>
    Dim ReplaceList As String() = {"S%DI", "%DI", "%SQ", "SW", "~", "Sys", "S", "%AL", "%IL"}

    ''' <summary>
    ''' Chooses how to add the diameter mark from the dimension type: linear dimensions get the
    ''' "%DI" token in their prefix text, while the other accepted types get a style flag flipped,
    ''' so a second call restores the original look.
    ''' </summary>
    Friend Function PrefixDiameter(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean
        Select Case selectedDim.DimensionType
            Case DimTypeConstants.igLinearDimension
                ' For linear dimensions the token is toggled in the prefix text, and EnablePrefix
                ' is set to True afterwards.
                selectedDim.PrefixString = DimensionHelper.AddOrRemoveSubStringAfter(selectedDim.PrefixString, "%DI", ReplaceList)
                ' No other command in this module sets EnablePrefix, so for the other tokens it
                ' keeps whatever value it already had.
                selectedDim.EnablePrefix = True
                Return True

            Case DimTypeConstants.igRadialDimension,
                 DimTypeConstants.igDiameterDimension,
                 DimTypeConstants.igSphericalDiameterDimension
                ' Radial and diameter types have no text token here. Instead the style flag is
                ' flipped, so each click alternates the symbol.
                selectedDim.Style.AutoSuppressDiameter = Not selectedDim.Style.AutoSuppressDiameter
                Return True

            Case DimTypeConstants.igCylindricalDiameterDimension
                ' Cylindrical diameters flip a different style flag,
                ' SuppressSymmetricDiameterSymbol, rather than AutoSuppressDiameter; a second call
                ' sets it back.
                selectedDim.Style.SuppressSymmetricDiameterSymbol = Not selectedDim.Style.SuppressSymmetricDiameterSymbol
                Return True

            Case Else
                ' Any other type, such as an arc length dimension, is rejected with no change.
                Return False

        End Select

    End Function

    ''' <summary>
    ''' Linear dimensions always accept the square token; cylindrical diameters accept it only when
    ''' their style puts the symbol before the value, so with any other symbol position the call
    ''' returns False and the prefix stays as it was.
    ''' </summary>
    Friend Function PrefixSquare(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean
        Dim type As DimTypeConstants = selectedDim.DimensionType

        If type = DimTypeConstants.igLinearDimension Then
            selectedDim.PrefixString = DimensionHelper.AddOrRemoveSubStringAfter(selectedDim.PrefixString, "%SQ", ReplaceList)
            Return True

        ElseIf type = DimTypeConstants.igCylindricalDiameterDimension And selectedDim.Style.SymbolPosition = DimSymbolPositionConstants.igDimSymBefore Then
            selectedDim.PrefixString = DimensionHelper.AddOrRemoveSubStringAfter(selectedDim.PrefixString, "%SQ", ReplaceList)
            Return True

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Only linear dimensions take the "SW" token; every other type returns False.
    ''' </summary>
    Friend Function PrefixWidthFlats(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean

        If selectedDim.DimensionType = DimTypeConstants.igLinearDimension Then
            selectedDim.PrefixString = DimensionHelper.AddOrRemoveSubStringAfter(selectedDim.PrefixString, "SW", ReplaceList)
            Return True

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Accepted for every dimension type, so this command always returns True.
    ''' </summary>
    Friend Function PrefixTilde(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean
        ' There is no type check here, so the tilde is toggled even on dimension kinds that the
        ' other commands reject.
        selectedDim.PrefixString = DimensionHelper.AddOrRemoveSubStringAfter(selectedDim.PrefixString, "~", ReplaceList)
        Return True
    End Function

    ''' <summary>
    ''' Like PrefixTilde, this toggles "Sys" on any dimension type and always returns True.
    ''' </summary>
    Friend Function PrefixSystem(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean
        selectedDim.PrefixString = DimensionHelper.AddOrRemoveSubStringAfter(selectedDim.PrefixString, "Sys", ReplaceList)
        Return True
    End Function

    ''' <summary>
    ''' Radial dimensions are not in the accepted list; they use PrefixSphereRadius and its "S"
    ''' token instead.
    ''' </summary>
    Friend Function PrefixSphereDiameter(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean

        Select Case selectedDim.DimensionType
            Case DimTypeConstants.igLinearDimension,
                         DimTypeConstants.igDiameterDimension,
                         DimTypeConstants.igSphericalDiameterDimension,
                         DimTypeConstants.igCylindricalDiameterDimension
                ' Linear dimensions are accepted both here and by PrefixDiameter, which passes
                ' "%DI" instead of "S%DI".
                selectedDim.PrefixString = DimensionHelper.AddOrRemoveSubStringAfter(selectedDim.PrefixString, "S%DI", ReplaceList)
                Return True

            Case Else
                Return False
        End Select
    End Function

    Friend Function PrefixSphereRadius(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean

        If selectedDim.DimensionType = DimTypeConstants.igRadialDimension Then
            ' Only radial dimensions take this token, while diameter kinds use "S%DI" instead.
            selectedDim.PrefixString = DimensionHelper.AddOrRemoveSubStringAfter(selectedDim.PrefixString, "S", ReplaceList)
            Return True

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' PrefixArcLength, PrefixTilde and PrefixSystem are the only commands here that change an arc
    ''' length dimension.
    ''' </summary>
    Friend Function PrefixArcLength(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean

        If selectedDim.DimensionType = DimTypeConstants.igArcLengthDimension Then
            selectedDim.PrefixString = DimensionHelper.AddOrRemoveSubStringAfter(selectedDim.PrefixString, "%AL", ReplaceList)
            Return True

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Developed length "%IL" is limited to linear dimensions, like "SW"; other types return False.
    ''' </summary>
    Friend Function PrefixDevelopedLength(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean) As Boolean

        If selectedDim.DimensionType = DimTypeConstants.igLinearDimension Then
            selectedDim.PrefixString = DimensionHelper.AddOrRemoveSubStringAfter(selectedDim.PrefixString, "%IL", ReplaceList)
            Return True

        Else
            Return False
        End If
    End Function

End Module
