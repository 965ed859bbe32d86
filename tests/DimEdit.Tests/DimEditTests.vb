Imports FS = SolidEdgeFrameworkSupport_VALRETIA
Imports F = VALRETIA.SETool.DimEdit.DimEdFunctions.EDimFunctions

''' <summary>
''' The Dimension Editor behind the licence check: the tool is created and initialized as the add-in
''' does (InitializeToolEx with the stand-in application and a global preferences folder); then
''' DimEdFunctions.SetDim runs the functions on dimensions of a hand-written draft (Drafts/Dimensions.dft)
''' as a click on a dimension would.
''' </summary>
Public Class DimEditTests
    Inherits ToolOnDraftTests

    ''' <summary>
    ''' Each test gets its own class instance under xUnit, so these preferences start fresh in every
    ''' test; PredefinedPrefix_CountPrefixWithAndWithoutSum changes its count and sum settings
    ''' before calling SetDim.
    ''' </summary>
    Private ReadOnly _Options As New ToolPrivatePreferences

    Public Sub New()
        MyBase.New(New VALRETIA.SETool.DimEdit.VALRETIATool)
    End Sub

    ''' <summary>
    ''' Every function call goes through these same options. The default subFunction of -1 is what
    ''' tests pass when a function has no sub-choice, and the Boolean result is what tests assert as
    ''' success or failure.
    ''' </summary>
    Private Function SetDim(func As F, d As SEStandIn.Dimension, Optional subFunction As Integer = -1) As Boolean
        Return DimEdFunctions.SetDim(func, subFunction, d, _Options)
    End Function

    <Fact>
    Public Sub VersionOtherThan226LeavesTheCommandLocked()
        ' Any version other than 226 must make InitializeToolEx fail, and command 0 must then
        ' report 0. The Finally block clears the variable again so later tests run with the
        ' default version.
        Environment.SetEnvironmentVariable("SE_STANDIN_VERSION", "227.00.00.000")
        Try
            Dim Other As New VALRETIA.SETool.DimEdit.VALRETIATool
            ' The test assembly's own folder serves as the global preferences folder.
            Assert.False(Other.InitializeToolEx("en-US", CObj(_App), Path.GetDirectoryName(GetType(DimEditTests).Assembly.Location)))
            Assert.Equal(0, Other.GetUpdatedUICommand(0))
        Finally
            Environment.SetEnvironmentVariable("SE_STANDIN_VERSION", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub UnknownFunctionShowsTheCodesMessage()
        Using Boxes As New MessageBoxWatcher
            Dim L1 = Dimension("L1")
            Assert.False(SetDim(F.Dummy1102, L1))        ' a code SetDim has no case for
            ' Only the first captured message box is checked. The empty prefix afterwards shows
            ' that a failed call leaves the dimension untouched.
            Assert.Equal("Wat is?", Boxes.Messages.FirstOrDefault())
            Assert.Equal("", L1.PrefixString)
        End Using
    End Sub

    <Fact>
    Public Sub LineArrow_TerminatorSideFollowsTheLineDirection()
        Dim L1 = Dimension("L1")                     ' arrow tips left to right: direction 0
        Assert.True(SetDim(F.LineArrowLeft, L1))
        Assert.Equal(FS.DimTermDisplayTypeConstants.igDimExtension, L1.Style.TerminatorDisplay)
        Assert.Equal(FS.DimProjDisplayTypeConstants.igDimProjAuto, L1.Style.ProjectionLineDisplay)
        ' Swapping X1 (0.16) and X2 (0.04) reverses L1's line, turning direction 0 into 4. The
        ' same LineArrowLeft call then gives igDimTerminator with extended projection lines
        ' instead of igDimExtension with automatic ones.
        L1.Xml.SetAttributeValue("X1", "0.16") : L1.Xml.SetAttributeValue("X2", "0.04")   ' right to left: direction 4
        SetDim(F.LineArrowLeft, L1)
        Assert.Equal(FS.DimTermDisplayTypeConstants.igDimTerminator, L1.Style.TerminatorDisplay)
        Assert.Equal(FS.DimProjDisplayTypeConstants.igDimProjExtended, L1.Style.ProjectionLineDisplay)
        ' arrows inside/outside flips the terminator position each time
        SetDim(F.LineArrowsInside, L1)
        ' The first call sets TerminatorPosition and the second clears it again.
        Assert.True(L1.TerminatorPosition)
        SetDim(F.LineArrowsInside, L1)
        Assert.False(L1.TerminatorPosition)
    End Sub

    <Fact>
    Public Sub Dot_PutsTheDotOnTheEndTheLineDirectionGives()
        Dim L1 = Dimension("L1")
        ' TerminatorPosition is set beforehand so the test can prove that PointRight leaves it
        ' alone.
        L1.TerminatorPosition = True
        SetDim(F.PointRight, L1)
        Assert.Equal(FS.DimTermTypeConstants.igDimDot, L1.Style.TerminatorType)
        Assert.Equal(FS.DimTermTypeConstants.igDimFilledArrow, L1.Style.OriginTerminatorType)
        Assert.True(L1.TerminatorPosition)          ' kept
        Dim L2 = Dimension("L2")                     ' vertical, bottom to top: direction 2
        ' On direction 2, PointLeft puts the dot on the origin terminator. PointBoth then puts
        ' dots on both ends.
        SetDim(F.PointLeft, L2)
        Assert.Equal(FS.DimTermTypeConstants.igDimDot, L2.Style.OriginTerminatorType)
        SetDim(F.PointBoth, L2)
        Assert.Equal(FS.DimTermTypeConstants.igDimDot, L2.Style.TerminatorType)
        Assert.Equal(FS.DimTermTypeConstants.igDimDot, L2.Style.OriginTerminatorType)
    End Sub

    <Fact>
    Public Sub Radius_OnlyRadialAndDiameterDimensionsChange()
        Dim D1 = Dimension("D1")
        ' DiameterBent toggles the text orientation: the first call gives aligned inside, the
        ' second gives horizontal.
        SetDim(F.DiameterBent, D1)
        Assert.Equal(FS.DimTextOrientationConstants.igDimTextOrientAlignedInside, D1.Style.TextOrientation)
        SetDim(F.DiameterBent, D1)
        Assert.Equal(FS.DimTextOrientationConstants.igDimTextOrientHorizontal, D1.Style.TextOrientation)
        Dim R1 = Dimension("R1")
        ' TerminatorPosition starts True so the test can show that RadiusLineConnect clears it
        ' while it turns LineConnect on.
        R1.TerminatorPosition = True
        SetDim(F.RadiusLineConnect, R1)
        Assert.True(R1.Style.LineConnect)
        Assert.False(R1.TerminatorPosition)
        Dim L1 = Dimension("L1")
        ' L1 is linear, so LineConnect stays False.
        SetDim(F.RadiusLineConnect, L1)
        Assert.False(L1.Style.LineConnect)
    End Sub

    <Fact>
    Public Sub Dimension500_BreakSideAndBackground()
        Dim L1 = Dimension("L1")                     ' direction 0: value right = break left
        SetDim(F.ValueRight, L1)
        Assert.Equal(FS.DimBreakPositionConstants.igDimBreakLeft, L1.BreakPosition)
        ' 0.0035 / 4 = 0.000875, compared to nine decimal places. ValueCenter instead sets the
        ' distance to exactly 0.5.
        Assert.Equal(0.0035 / 4, L1.BreakDistance, 9)
        SetDim(F.ValueCenter, L1)
        Assert.Equal(FS.DimBreakPositionConstants.igDimBreakCenter, L1.BreakPosition)
        Assert.Equal(0.5, L1.BreakDistance)
        SetDim(F.ValueBackground, L1)
        Assert.True(L1.Style.TextAutoFillBackground)
        ' The element becomes the last child of its parent, which is what the existing comment
        ' calls "brought to front".
        Assert.Same(L1.Xml, L1.Xml.Parent.Elements().Last())    ' brought to front
        SetDim(F.ValueBackground, L1)
        Assert.False(L1.Style.TextAutoFillBackground)
    End Sub

    <Fact>
    Public Sub Prefix_CodesToggleOnAndOff()
        Dim L1 = Dimension("L1")
        SetDim(F.PrefixDiameter, L1)
        Assert.Equal("%DI", L1.PrefixString)
        SetDim(F.PrefixSquare, L1)                   ' another code replaces the one at the end
        Assert.Equal("%SQ", L1.PrefixString)
        SetDim(F.PrefixSquare, L1)
        Assert.Equal("", L1.PrefixString)
        ' Tilde followed by System ends as "Sys", so the system prefix replaces the one before it.
        SetDim(F.PrefixTilde, L1)
        SetDim(F.PrefixSystem, L1)
        Assert.Equal("Sys", L1.PrefixString)
        ' diameter dimensions switch the style's diameter symbol instead
        Dim D1 = Dimension("D1")
        ' On D1 the call switches AutoSuppressDiameter on and leaves the prefix empty.
        SetDim(F.PrefixDiameter, D1)
        Assert.True(D1.Style.AutoSuppressDiameter)
        Assert.Equal("", D1.PrefixString)
        ' arc length only on arc length dimensions
        SetDim(F.PrefixArcLength, L1)
        Assert.Equal("Sys", L1.PrefixString)
    End Sub

    <Fact>
    Public Sub PrefixDiameter_LeavesThePrefixShownOnALinearDimension()
        Dim L1 = Dimension("L1")
        ' On a linear dimension the code is written and EnablePrefix is also switched on.
        SetDim(F.PrefixDiameter, L1)
        Assert.Equal("%DI", L1.PrefixString)
        Assert.True(L1.EnablePrefix)
    End Sub

    <Fact>
    Public Sub BaseSizeDim_SeparatesTheBracketFromAnExistingSuffix()
        Dim L1 = Dimension("L1")
        ' With an existing suffix "max", the closing bracket is joined to it with a space, giving
        ' "] max".
        L1.SuffixString = "max"
        SetDim(F.BaseSizeDim, L1)                    ' empty prefix: the brackets go around the value
        Assert.Equal("[", L1.PrefixString)
        Assert.Equal("] max", L1.SuffixString)
    End Sub

    <Fact>
    Public Sub Special_ReferenceEqualAndInspection()
        Dim A1 = Dimension("A1")
        ' ReferenceDim toggles: the first call gives reference display, the second gives normal
        ' display.
        SetDim(F.ReferenceDim, A1)
        Assert.Equal(FS.DimDispTypeConstants.igDimDispReference, A1.DisplayType)
        SetDim(F.ReferenceDim, A1)
        Assert.Equal(FS.DimDispTypeConstants.igDimDispNormal, A1.DisplayType)
        Dim L1 = Dimension("L1")
        L1.PrefixString = "%DI"
        ' Equal writes "=" as the override string and also clears the "%DI" prefix.
        SetDim(F.Equal, L1)
        Assert.Equal("=", L1.OverrideString)
        Assert.Equal("", L1.PrefixString)
        Dim R1 = Dimension("R1")
        SetDim(F.Equal, R1)                          ' radial: no "=" override
        Assert.Equal("", R1.OverrideString)
        ' Inspection is turned on here so the next call can show that BaseSizeDim turns it off.
        SetDim(F.InspectionDim, R1)
        Assert.True(R1.Inspection)
        SetDim(F.BaseSizeDim, R1)                    ' raw part dimension: brackets, inspection off
        Assert.Equal("[", R1.PrefixString)
        Assert.Equal("]", R1.SuffixString)
        Assert.False(R1.Inspection)
    End Sub

    <Fact>
    Public Sub PredefinedPrefix_CountPrefixWithAndWithoutSum()
        Dim L1 = Dimension("L1")                     ' 120 mm
        ' GenerateCountStrings must run before SetDim so the count texts exist when MultiplyXn
        ' reads them. Its last argument is True only for the full-circle angle case.
        _Options.DimCountNumber = 3
        _Options.ShowSum = True
        ' a click on the "n x" button builds the count strings once the count is chosen
        PredefinedPräfixOrSuffix_1100.GenerateCountStrings(_Options.DimCountNumber, _Options, False)
        Assert.True(SetDim(F.MultiplyXn, L1))
        ' The 120 mm value divided by 3 gives 40. With ShowSum on, the prefix opens a sum that the
        ' ")" suffix closes.
        Assert.Equal("3 x 40 ( =", L1.PrefixString)
        Assert.Equal(")", L1.SuffixString)
        Dim D1 = Dimension("D1")
        Assert.True(SetDim(F.MultiplyXn, D1))
        ' D1 gets only the count, with no per-part value or sum.
        Assert.Equal("3 x", D1.PrefixString)
        _Options.ShowSum = False
        ' Count 2 with ShowSum off gives just "2 x" and an empty suffix.
        PredefinedPräfixOrSuffix_1100.GenerateCountStrings(2, _Options, False)
        Assert.True(SetDim(F.MultiplyX2, L1))
        Assert.Equal("2 x", L1.PrefixString)
        Assert.Equal("", L1.SuffixString)
        ' angles on the full circle: n x (360/n)° ( = 360° )
        _Options.ShowSum = True
        _Options.DimCount360Number = 8
        ' 360 / 8 = 45, so the prefix is "8 x 45°" and the sum suffix is "( = 360° )".
        PredefinedPräfixOrSuffix_1100.GenerateCountStrings(8, _Options, True)
        Dim A1 = Dimension("A1")
        Assert.True(SetDim(F.MultiplyXnFullCircle, A1))
        Assert.Equal("8 x 45°", A1.PrefixString)
        Assert.Equal("( = 360° )", A1.SuffixString)
        ' L1 is not an angle, so this returns False.
        Assert.False(SetDim(F.MultiplyXnFullCircle, L1))    ' not an angle
        ' min replaces the count prefix; a second click removes min
        SetDim(F.MinDim, L1)
        Assert.Equal("min", L1.SuffixString)
        Assert.Equal("", L1.PrefixString)
        SetDim(F.MinDim, L1)
        Assert.Equal("", L1.SuffixString)
    End Sub

    <Fact>
    Public Sub Reset_ClearsTextsTolerancesAndStyle()
        Dim L2 = Dimension("L2")
        ' Each text and the background are set first, so the test can see which reset clears
        ' which.
        L2.PrefixString = "~" : L2.SuffixString = "max" : L2.OverrideString = "="
        L2.Style.TextAutoFillBackground = True
        ' ResetPrefix clears only the prefix; the suffix "max" survives.
        SetDim(F.ResetPrefix, L2)
        Assert.Equal("", L2.PrefixString)
        Assert.Equal("max", L2.SuffixString)
        ' ResetDim clears the override and the background fill.
        SetDim(F.ResetDim, L2)
        Assert.Equal("", L2.OverrideString)
        Assert.False(L2.Style.TextAutoFillBackground)
        ' ResetAll then clears the suffix and both tolerances and sets the terminator type to
        ' igDimArrowStill.
        SetDim(F.ResetAll, L2)
        Assert.Equal("", L2.SuffixString)
        Assert.Equal("", L2.PrimaryUpperTolerance)
        Assert.Equal("", L2.PrimaryLowerTolerance)
        Assert.Equal(FS.DimTermTypeConstants.igDimArrowStill, L2.Style.TerminatorType)
    End Sub

    <Fact>
    Public Sub DimensionType_ToleranceConversionKeepsItsDisplayFamily()
        Dim L2 = Dimension("L2")                     ' model value, +0.1 / -0.05
        ' unit tolerance (+/-): AlphaToUnitTol writes igBaseTolDisplay, the two-place display
        SetDim(F.DimValueTolerance, L2, 1)
        Assert.Equal(FS.DimDispTypeConstants.igDimTwoPlaceValue, L2.DisplayType)
        Assert.Equal("+0.1", L2.PrimaryUpperTolerance)
        Assert.Equal("-0.05", L2.PrimaryLowerTolerance)
        ' alpha tolerance from there: UnitToAlphaTol writes igLimitDisplay, the nominal display
        SetDim(F.DimValueTolerance, L2, 0)
        Assert.Equal(FS.DimDispTypeConstants.igDimNominalValue, L2.DisplayType)
        ' limits from a model value with unsigned tolerances
        Dim L3 = Dimension("L3")
        ' Sub-function 2 turns the unsigned tolerances "0.2"/"0.1" into "+0.2"/"-0.1" and sets
        ' display igDimAltAndPrimAlphaTol.
        L3.PrimaryUpperTolerance = "0.2" : L3.PrimaryLowerTolerance = "0.1"
        SetDim(F.DimValueTolerance, L3, 2)
        Assert.Equal(FS.DimDispTypeConstants.igDimAltAndPrimAlphaTol, L3.DisplayType)
        Assert.Equal("+0.2", L3.PrimaryUpperTolerance)
        Assert.Equal("-0.1", L3.PrimaryLowerTolerance)
        ' without tolerances nothing changes
        Dim L1 = Dimension("L1")
        ' L1 has no tolerances, so its display type stays igDimModelValue.
        SetDim(F.DimValueTolerance, L1, 1)
        Assert.Equal(FS.DimDispTypeConstants.igDimModelValue, L1.DisplayType)
        ' hole callout writes the chosen format into the style's callout texts
        L1.Style.HoleCalloutSimple = "%HS THRU"
        ' Sub-function 3 rewrites "%HS" as "%{%HS/F3}" and keeps the rest of the text, " THRU".
        SetDim(F.HoleCallout, L1, 3)
        Assert.Equal(FS.DimDispTypeConstants.igDimHoleCallout, L1.DisplayType)
        Assert.Equal("%{%HS/F3} THRU", L1.Style.HoleCalloutSimple)
    End Sub
End Class
