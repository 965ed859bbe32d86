' Maps each dimension-editing function code to the handler that changes the selected dimension,
' and builds the few tooltips whose text depends on user preferences. A caller passes an
' EDimFunctions value, an optional sub-function number and the preferences to SetDim. SetDim works
' out the document flag once, dispatches through a single Select Case and reports whether the
' dimension text counts as changed. The multiply cases also set the shared
' PredefinedPräfixOrSuffix_1100.CurrentCount before their handler runs.
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Text
Imports VALRETIA.SETool.DimEdit.LineArrow_000
Imports VALRETIA.SETool.DimEdit.Dot_200
Imports VALRETIA.SETool.DimEdit.Radius_400
Imports VALRETIA.SETool.DimEdit.Dimension_500
Imports VALRETIA.SETool.DimEdit.Prefix_600
Imports VALRETIA.SETool.DimEdit.Special_800
Imports VALRETIA.SETool.DimEdit.PredefinedPräfixOrSuffix_1100
Imports VALRETIA.SETool.DimEdit.ResetPrefix_1300
Imports VALRETIA.SETool.DimEdit.DimensionType_1400

Module DimEdFunctions
  ''' <summary>
  ''' Gruppen Zuordnung Order by Function Code and Group Code: Weiß - grau Ovale = förderlich - Gelbe 4 eck = Abmaße
  ''' </summary>
  ''' <remarks></remarks>
  Public Enum ENavGroups
    NGFavorites
    NGLinesAndSymbols
    NGArrows
    NGPosition
    NGPrefix
    NGSpecial
    NGReset
    NGDimType
  End Enum

  ''' <summary>
  ''' Sollte in Namensgebung und Reihenfolge mit der Order by function code übereinstimmen
  ''' </summary>
  ''' <remarks></remarks>
  Public Enum EDimFunctions
    NoFunction = -1   'No Function...!!!

    LineArrowLeft
    LineArrowRight
    LineArrowBoth
    LineArrowNone

    '100

    LineArrowsInside = 100

    ShowIntersection = 102

    '200

    PointRight = 200
    PointLeft
    PointBoth

    '300

    DiameterBent = 300

    RadiusLineNotConnect = 400
    RadiusLineConnect
    RadiusLineConnInside
    SymbolRadiusLine

    ValueCenter = 500
    ValueRight
    ValueLeft
    ValueBackground

    PrefixDiameter = 600
    PrefixSquare = 602
    PrefixWidthFlats

    PrefixTilde = 700
    PrefixSystem
    PrefixSphereDiameter
    PrefixSphereRadius

    PrefixArcLength = 800
    PrefixDevelopedLength
    ReferenceDim
    BaseSizeDim

    InspectionDim = 900
    Equal
    ReferenceEqual
    BaseDim = 1003

    MinDim = 1100
    MaxDim
    ''' <summary>
    ''' Dummy1102 occupies 1102, so X45Deg is 1103. SetDim has no case for Dummy1102 or for
    ''' SymbolRadiusLine, so both reach Case Else.
    ''' </summary>
    Dummy1102
    X45Deg

    MultiplyX2 = 1200
    MultiplyX4
    MultiplyXn
    MultiplyXnFullCircle

    ResetPrefix = 1300
    ResetDim
    ResetPostfix
    ResetAll

    DimValueNominal = 1400
    DimValueTolerance
    DimValueTolClass
    DimValueHoleShaft
    HoleCallout

  End Enum

  ''' <summary>
  ''' Runs the handler for functionNumber on selectedDim and returns whether the text counts as
  ''' changed. The result is False for NoFunction and unknown codes, the handler's own result for
  ''' the four multiply functions, and True otherwise. subFunction is read only by the DimValue and
  ''' HoleCallout cases, and privateOptions only by the two Xn cases.
  ''' </summary>
  Public Function SetDim(functionNumber As EDimFunctions, subFunction As Integer, selectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, privateOptions As ToolPrivatePreferences) As Boolean


    ' True for any active document type other than a draft document; every handler receives this
    ' same flag.
    Dim IsDrawingDoc As Boolean = (VALRETIATool.SEApplication.ActiveDocumentType <> SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument)
    Dim ChangingText As Boolean = True

    Select Case functionNumber

      Case EDimFunctions.NoFunction
        ChangingText = False
      '100

      Case EDimFunctions.LineArrowLeft
        LineArrowLeft(selectedDim, IsDrawingDoc)

      Case EDimFunctions.LineArrowRight
        LineArrowRight(selectedDim, IsDrawingDoc)

      Case EDimFunctions.LineArrowBoth
        lineArrowBoth(selectedDim, IsDrawingDoc)

      Case EDimFunctions.LineArrowNone
        LineArrowNone(selectedDim, IsDrawingDoc)

      Case EDimFunctions.LineArrowsInside
        LineArrowsInside(selectedDim, IsDrawingDoc)

      Case EDimFunctions.ShowIntersection
        ShowIntersection(selectedDim, IsDrawingDoc)

      '200

      Case EDimFunctions.PointRight
        PointRight(selectedDim, IsDrawingDoc)

      Case EDimFunctions.PointLeft
        PointLeft(selectedDim, IsDrawingDoc)

      Case EDimFunctions.PointBoth
        PointBoth(selectedDim, IsDrawingDoc)

      '300

      Case EDimFunctions.DiameterBent
        ' Handler names do not always match the enum: DiameterBent is served by
        ' RadiusTextOrientation, BaseSizeDim by RawPartDim and HoleCallout by FeatureCallout.
        RadiusTextOrientation(selectedDim, IsDrawingDoc)

      '400

      Case EDimFunctions.RadiusLineNotConnect
        RadiusLineNotConnect(selectedDim, IsDrawingDoc)

      Case EDimFunctions.RadiusLineConnect
        RadiusLineConnect(selectedDim, IsDrawingDoc)

      Case EDimFunctions.RadiusLineConnInside
        RadiusLineConnInside(selectedDim, IsDrawingDoc)

      '500

      Case EDimFunctions.ValueCenter
        ValueCenter(selectedDim, IsDrawingDoc)

      Case EDimFunctions.ValueRight
        ValueRight(selectedDim, IsDrawingDoc)

      Case EDimFunctions.ValueLeft
        ValueLeft(selectedDim, IsDrawingDoc)

      Case EDimFunctions.ValueBackground
        ValueBackground(selectedDim, IsDrawingDoc)


      '600
      Case EDimFunctions.PrefixDiameter
        PrefixDiameter(selectedDim, IsDrawingDoc)

      Case EDimFunctions.PrefixSquare
        PrefixSquare(selectedDim, IsDrawingDoc)

      Case EDimFunctions.PrefixWidthFlats
        PrefixWidthFlats(selectedDim, IsDrawingDoc)
      '700
      Case EDimFunctions.PrefixTilde
        PrefixTilde(selectedDim, IsDrawingDoc)
      Case EDimFunctions.PrefixSystem
        PrefixSystem(selectedDim, IsDrawingDoc)
      Case EDimFunctions.PrefixSphereDiameter
        PrefixSphereDiameter(selectedDim, IsDrawingDoc)
      Case EDimFunctions.PrefixSphereRadius
        PrefixSphereRadius(selectedDim, IsDrawingDoc)

      '800
      Case EDimFunctions.PrefixArcLength
        PrefixArcLength(selectedDim, IsDrawingDoc)
      Case EDimFunctions.PrefixDevelopedLength
        PrefixDevelopedLength(selectedDim, IsDrawingDoc)
      Case EDimFunctions.ReferenceDim
        ReferenceDim(selectedDim, IsDrawingDoc)
      Case EDimFunctions.BaseSizeDim
        RawPartDim(selectedDim, IsDrawingDoc)


      '900
      Case EDimFunctions.InspectionDim
        InspectionDim(selectedDim, IsDrawingDoc)
      Case EDimFunctions.Equal
        [Equal](selectedDim, IsDrawingDoc)
      Case EDimFunctions.ReferenceEqual
        ReferenceEqual(selectedDim, IsDrawingDoc)

      '1003
      Case EDimFunctions.BaseDim
        BaseDim(selectedDim, IsDrawingDoc)

      '1100
      Case EDimFunctions.MinDim
        MinDim(selectedDim, IsDrawingDoc)

      Case EDimFunctions.MaxDim
        MaxDim(selectedDim, IsDrawingDoc)

      Case EDimFunctions.X45Deg
        X45Deg(selectedDim, IsDrawingDoc)


      '1200
      Case EDimFunctions.MultiplyX2
        ' The shared count is assigned before the handler is called. X2 and X4 use fixed counts,
        ' while Xn and XnFullCircle take DimCountNumber and DimCount360Number from the
        ' preferences.
        PredefinedPräfixOrSuffix_1100.CurrentCount = 2
        ChangingText = MultiplyX2(selectedDim, IsDrawingDoc)

      Case EDimFunctions.MultiplyX4
        PredefinedPräfixOrSuffix_1100.CurrentCount = 4
        ChangingText = MultiplyX4(selectedDim, IsDrawingDoc)

      Case EDimFunctions.MultiplyXn
        PredefinedPräfixOrSuffix_1100.CurrentCount = privateOptions.DimCountNumber
        ChangingText = MultiplyXn(selectedDim, IsDrawingDoc, privateOptions)

      Case EDimFunctions.MultiplyXnFullCircle
        PredefinedPräfixOrSuffix_1100.CurrentCount = privateOptions.DimCount360Number
        ChangingText = MultiplyXnFullCircle(selectedDim, IsDrawingDoc, privateOptions)

      '1300
      Case EDimFunctions.ResetPrefix
        ResetPrefix(selectedDim, IsDrawingDoc)

      Case EDimFunctions.ResetDim
        ResetDim(selectedDim, IsDrawingDoc)

      Case EDimFunctions.ResetPostfix
        ResetPostfix(selectedDim, IsDrawingDoc)

      Case EDimFunctions.ResetAll
        ResetAll(selectedDim, IsDrawingDoc)


      Case EDimFunctions.DimValueNominal
        DimValueNominal(selectedDim, IsDrawingDoc)

      Case EDimFunctions.DimValueTolerance
        DimValueTolerance(selectedDim, IsDrawingDoc, subFunction)

      Case EDimFunctions.DimValueTolClass
        DimValueTolClass(selectedDim, IsDrawingDoc, subFunction)

      Case EDimFunctions.DimValueHoleShaft
        DimValueHoleShaft(selectedDim, IsDrawingDoc, subFunction)

      Case EDimFunctions.HoleCallout
        FeatureCallout(selectedDim, IsDrawingDoc, subFunction)

      Case Else
        ' Reached by members with no case here, such as SymbolRadiusLine (403) and Dummy1102; the
        ' user sees a message box and the result is False.
        ChangingText = False
        MsgBox("Wat is?")

    End Select
    Return ChangingText

  End Function


  ''' <summary>
  ''' Returns a tooltip only for MultiplyXn and MultiplyXnFullCircle, whose text includes the
  ''' configured count; every other function gets an empty string. The key is the function value
  ''' padded to four digits. So MultiplyXn (1202) reads ToolTips.Button1202 with DimCountNumber as
  ''' the argument, and MultiplyXnFullCircle (1203) reads ToolTips.Button1203 with
  ''' DimCount360Number.
  ''' </summary>
  Public Function GetSpecialToolTip(func As EDimFunctions, pOptions As ToolPrivatePreferences, toolNls As NLS) As String
    Dim retVal As String
    If (func = EDimFunctions.MultiplyXn) Then
      retVal = toolNls.GetNLString("ToolTips.Button" & Format(CInt(func), "0000"), 0, pOptions.DimCountNumber.ToString)
    ElseIf (func = EDimFunctions.MultiplyXnFullCircle) Then
      retVal = toolNls.GetNLString("ToolTips.Button" & Format(CInt(func), "0000"), 0, pOptions.DimCount360Number.ToString)
    Else
      retVal = ""
    End If
    Return retVal
  End Function

End Module
