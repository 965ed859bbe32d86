Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

''' <summary>
''' Each sub clears part of the selected dimension's text or style and returns nothing, ranging from
''' a single string in ResetPrefix and ResetPostfix up to ResetAll, which covers both strings plus
''' display, style and tolerance settings.
''' </summary>
Module ResetPrefix_1300

    ''' <summary>
    ''' Only the text is emptied; EnablePrefix is not touched.
    ''' </summary>
    Friend Sub ResetPrefix(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean)
        selectedDim.PrefixString = ""
    End Sub

    ''' <summary>
    ''' Prefix, suffix and tolerance text are left unchanged. ResetAll clears those.
    ''' </summary>
    Friend Sub ResetDim(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean)
        ' Display type returns to normal and background fill is turned off, the same two settings
        ' ResetAll restores.
        selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal
        selectedDim.Style.TextAutoFillBackground = False
        selectedDim.OverrideString = ""
    End Sub

    Friend Sub ResetPostfix(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean)
        selectedDim.SuffixString = ""
    End Sub

    ''' <summary>
    ''' This is the only reset that also clears SubfixString2, terminator style, symbol position and
    ''' the primary tolerances.
    ''' </summary>
    Friend Sub ResetAll(ByVal selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, is3dDocument As Boolean)

        ' One local holds the still arrow type, so end and origin terminators are set to the same
        ' value.
        Dim Stille As DimTermTypeConstants = DimTermTypeConstants.igDimArrowStill

        selectedDim.SuperfixString = ""
        selectedDim.SubfixString = ""
        selectedDim.SubfixString2 = ""
        selectedDim.PrefixString = ""
        selectedDim.SuffixString = ""
        selectedDim.DisplayType = DimDispTypeConstants.igDimDispNormal
        selectedDim.Inspection = False
        selectedDim.OverrideString = ""

        ' Style settings follow the text fields: symbol, terminator display and projection lines
        ' go back to their basic or default constants.
        selectedDim.Style.NTSSymbol = DimNTSTypeConstants.igDimNTSBasic
        selectedDim.Style.TerminatorType = Stille
        selectedDim.Style.OriginTerminatorType = Stille
        selectedDim.Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayOriginAndEnd
        selectedDim.Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayDefault
        selectedDim.Style.OriginTerminatorType = Stille
        selectedDim.Style.TerminatorType = Stille
        selectedDim.Style.SymbolPosition = DimSymbolPositionConstants.igDimSymDefault
        selectedDim.Style.TextAutoFillBackground = False

        ' This also undoes RadiusLineConnInside.
        selectedDim.TerminatorPosition = False

        ' Tolerance strings are emptied last; only the primary ones are cleared.
        selectedDim.PrimaryUpperTolerance = ""
        selectedDim.PrimaryToleranceSymbol = ""
        selectedDim.PrimaryLowerTolerance = ""
    End Sub

End Module
