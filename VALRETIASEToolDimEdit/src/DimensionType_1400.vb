' Changes how a selected dimension presents its value: model value, hole callout with a chosen
' diameter format, or tolerance, limit-and-fit class and hole/shaft layouts. Each routine first
' checks the dimension's type or current DisplayType and its tolerance data, and most take a
' SubFunction index that picks the variant and report success through a Boolean. FeatureCallout
' passes its index to ChangeCalloutTolerance, which rewrites the diameter token in each hole
' callout template on the style through ReplaceHSTolerance. Option Compare Text makes the = and <>
' string tests case-insensitive.
Option Compare Text
Imports VALRETIA.SETool.DimEdit.DimensionHelper
Imports DimTypeConstants = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants
Imports DimStyle = SolidEdgeFrameworkSupport_VALRETIA.DimStyle
Imports DimDispTypeConstants = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants
Imports Dimension = SolidEdgeFrameworkSupport_VALRETIA.Dimension
Module DimensionType_1400
    ''' <summary>
    ''' The numeric values become the number written after /F in the callout token, so reordering
    ''' them changes the output.
    ''' </summary>
    Friend Enum ECalloutDiameterFormat
        Nominal = 0
        [Class] = 1
        ClassTolOnly = 2
        ClassWithTol = 3
        ClassWithLimits = 4
        ClassHoleShaft = 5
        ClassHoleShaftTolOnly = 6
        ClassHoleShaftWithTol = 7
        UnitTol = 8
        Limits = 9
    End Enum
    ''' <summary>
    ''' Brackets are stripped only when the prefix and suffix are exactly [ and ]; a lone bracket
    ''' stays.
    ''' </summary>
    Friend Sub DimValueNominal(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean)
        selectedDim.DisplayType = DimDispTypeConstants.igDimModelValue
        If selectedDim.PrefixString = "[" And selectedDim.SuffixString = "]" Then
            selectedDim.PrefixString = ""
            selectedDim.SuffixString = ""
        End If
    End Sub
    ''' <summary>
    ''' Other dimension types return False unchanged. SubFunction is cast without a range check, so
    ''' an index above 9 still yields an /F token with that number.
    ''' </summary>
    Friend Function FeatureCallout(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean, ByVal SubFunction As Integer) As Boolean
        Select Case selectedDim.DimensionType
            Case DimTypeConstants.igDimCenterPoint, _
                    DimTypeConstants.igDimRadius, _
                    DimTypeConstants.igDimLinear, _
                    DimTypeConstants.igDimDiameter
                If (selectedDim.PrefixString = "%TS") Then
                    selectedDim.PrefixString = ""
                End If
                selectedDim.DisplayType = DimDispTypeConstants.igDimHoleCallout
                ChangeCalloutTolerance(selectedDim.Style, CType(SubFunction, ECalloutDiameterFormat))
            Case Else
                Return False
        End Select
        Return True
    End Function
    Private Sub ChangeCalloutTolerance(ByVal style As DimStyle, ByVal format As ECalloutDiameterFormat)
        ' Doubled braces in String.Format are literal, so ClassWithTol (3) gives %{%HS/F3};
        ' Nominal gives a bare %HS.
        Dim FormatText As String = CStr(IIf(format = ECalloutDiameterFormat.Nominal, "%HS", String.Format("%{{%HS/F{0}}}", CInt(format))))
        ' Contains is case-sensitive despite Option Compare Text, so only an exact %HS triggers
        ' the rewrite.
        If style.HoleCalloutSimple.Contains("%HS") Then
            style.HoleCalloutSimple = CStr(ReplaceHSTolerance(style.HoleCalloutSimple, FormatText))
        End If
        If style.HoleCalloutCounterbore.Contains("%HS") Then
            style.HoleCalloutCounterbore = CStr(ReplaceHSTolerance(style.HoleCalloutCounterbore, FormatText))
        End If
        If style.HoleCalloutCounterdrill.Contains("%HS") Then
            style.HoleCalloutCounterdrill = CStr(ReplaceHSTolerance(style.HoleCalloutCounterdrill, FormatText))
        End If
        If style.HoleCalloutCountersink.Contains("%HS") Then
            style.HoleCalloutCountersink = CStr(ReplaceHSTolerance(style.HoleCalloutCountersink, FormatText))
        End If
    End Sub
    ''' <summary>
    ''' Returns Object, hence the CStr calls. A wrapped token is replaced through its closing brace,
    ''' so repeated changes swap the token rather than nest it: %{%HS/F3} DEEP with %HS gives %HS
    ''' DEEP.
    ''' </summary>
    Private Function ReplaceHSTolerance(ByVal CalloutText As String, ByVal newFormat As String)
        Dim Index As Integer = CalloutText.IndexOf("%{%HS")
        If Index >= 0 Then
            Dim iEnd As Integer = CalloutText.IndexOf("}"c, Index)
            Return CalloutText.Substring(0, Index) + newFormat + CalloutText.Substring(iEnd + 1)
        End If

        ' Otherwise only the first bare %HS is replaced: %HS THRU with %{%HS/F1} gives %{%HS/F1}
        ' THRU.
        Index = CalloutText.IndexOf("%HS")
        If Index >= 0 Then
            Return CalloutText.Substring(0, Index) + newFormat + CalloutText.Substring(Index + 3)
        End If

        Return CalloutText
    End Function

  ''' <summary>
  ''' SubFunction 0, 1 and 2 target the nominal, two-place and alternate-plus-primary
  ''' alpha-tolerance displays. The dimension must show one of the four listed types and have at
  ''' least one primary tolerance; otherwise the result is False.
  ''' </summary>
  Friend Function DimValueTolerance(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean, ByVal SubFunction As Integer) As Boolean
    Dim isValid As Boolean = True
    isValid = selectedDim.DisplayType = DimDispTypeConstants.igDimModelValue _
      Or selectedDim.DisplayType = DimDispTypeConstants.igDimNominalValue _
      Or selectedDim.DisplayType = DimDispTypeConstants.igDimTwoPlaceValue _
      Or selectedDim.DisplayType = DimDispTypeConstants.igDimAltAndPrimAlphaTol
    If (isValid) Then
      isValid = Not (String.IsNullOrEmpty(selectedDim.PrimaryUpperTolerance) _
              And String.IsNullOrEmpty(selectedDim.PrimaryLowerTolerance))
    End If
    If (isValid) Then
      Select Case SubFunction
        Case 0
          ' Exit Function leaves the default False, so an already-nominal dimension reports no
          ' change.
          If (selectedDim.DisplayType = DimDispTypeConstants.igDimNominalValue) Then
            Exit Function
          End If
          ' From the two-place or alternate display, UnitToAlphaTol does the conversion and
          ' DisplayType is not set here; from the model value, tolerance signs are removed before
          ' switching.
          If selectedDim.DisplayType = DimDispTypeConstants.igDimTwoPlaceValue _
            Or selectedDim.DisplayType = DimDispTypeConstants.igDimAltAndPrimAlphaTol Then
            DimensionHelper.UnitToAlphaTol(selectedDim)
            Return True
          End If
          DimensionHelper.RemoveAlphaTolSigns(selectedDim)
          selectedDim.DisplayType = DimDispTypeConstants.igDimNominalValue
          Return True
        Case 1
          If selectedDim.DisplayType = DimDispTypeConstants.igDimTwoPlaceValue Then
            Exit Function
          End If
          If selectedDim.DisplayType = DimDispTypeConstants.igDimAltAndPrimAlphaTol Then
            selectedDim.DisplayType = DimDispTypeConstants.igDimTwoPlaceValue
            Return True
          End If

          ' From model or nominal, the result is AlphaToUnitTol's, and DisplayType is not set
          ' here.
          If DimensionHelper.AlphaToUnitTol(selectedDim) Then
            Return True
          End If
          Return False
        Case 2
          If selectedDim.DisplayType = DimDispTypeConstants.igDimAltAndPrimAlphaTol Then
            Exit Function
          End If
          If selectedDim.DisplayType = DimDispTypeConstants.igDimTwoPlaceValue Then
            selectedDim.DisplayType = DimDispTypeConstants.igDimAltAndPrimAlphaTol
            Return True
          End If

          ' The switch happens only after a successful conversion; a failure falls through to
          ' False.
          If DimensionHelper.AlphaToUnitTol(selectedDim) Then
            selectedDim.DisplayType = DimDispTypeConstants.igDimAltAndPrimAlphaTol
            Return True
          End If
      End Select
    End If
    Return False
  End Function

  ''' <summary>
  ''' SubFunction 0 to 3 select the alternate, nominal, stacked tolerance and stacked limit class
  ''' layouts; any other index returns the default False. From the model value a tolerance symbol
  ''' plus a shaft or hole class is needed; from the other listed types the standard limit-and-fit
  ''' flag must already be set.
  ''' </summary>
  Friend Function DimValueTolClass(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean, ByVal SubFunction As Integer) As Boolean
    Dim isValid As Boolean = True
    isValid = selectedDim.DisplayType = DimDispTypeConstants.igDimModelValue _
            Or selectedDim.DisplayType = DimDispTypeConstants.igDimNominalValue _
            Or selectedDim.DisplayType = DimDispTypeConstants.igDimAltValue _
            Or selectedDim.DisplayType = DimDispTypeConstants.igDimAltValueWithStackedTol _
            Or selectedDim.DisplayType = DimDispTypeConstants.igDimAltValueWithStackedLimit
    If (isValid) Then
      If selectedDim.DisplayType = DimDispTypeConstants.igDimModelValue Then
        Dim WithSymbols As Boolean = (selectedDim.PrimaryToleranceSymbol <> "")
        Dim ShaftWithClass As Boolean = (selectedDim.ShaftClassString <> "")
        Dim HoleWithClass As Boolean = (selectedDim.HoleClassString <> "")
        isValid = WithSymbols And (ShaftWithClass Or HoleWithClass)
        ' Set for every model-value dimension reaching this point, even when the check above
        ' fails.
        selectedDim.UseStandardLimitAndFitTolerance = True
      ElseIf selectedDim.DisplayType = DimDispTypeConstants.igDimNominalValue Then
        isValid = selectedDim.UseStandardLimitAndFitTolerance
      Else
        isValid = selectedDim.UseStandardLimitAndFitTolerance
      End If
    End If
    If (isValid) Then
      Select Case SubFunction
        Case 0
          selectedDim.DisplayType = DimDispTypeConstants.igDimAltValue
          Return True
        Case 1
          selectedDim.DisplayType = DimDispTypeConstants.igDimNominalValue
          Return True
        Case 2
          selectedDim.DisplayType = DimDispTypeConstants.igDimAltValueWithStackedTol
          Return True
        Case 3
          selectedDim.DisplayType = DimDispTypeConstants.igDimAltValueWithStackedLimit
          Return True
      End Select
      Exit Function
    End If
    Return False
  End Function


  ''' <summary>
  ''' Hole/shaft layouts for SubFunction 0 to 2; from the model value, both a shaft class and a hole
  ''' class are required, not just one.
  ''' </summary>
  Friend Function DimValueHoleShaft(ByVal selectedDim As Dimension, ByVal is3dDocument As Boolean, ByVal SubFunction As Integer) As Boolean
    Dim isValid As Boolean = True
    isValid = selectedDim.DisplayType = DimDispTypeConstants.igDimModelValue _
          Or selectedDim.DisplayType = DimDispTypeConstants.igDimAlignAndNominalValues _
          Or selectedDim.DisplayType = DimDispTypeConstants.igDimAlignAndAltValues _
          Or selectedDim.DisplayType = DimDispTypeConstants.igDimAlignAndAltNominalValues
    If (isValid) Then
      If selectedDim.DisplayType = DimDispTypeConstants.igDimModelValue Then
        Dim WithSymbols As Boolean = selectedDim.PrimaryToleranceSymbol <> ""
        Dim ShaftWithClass As Boolean = selectedDim.ShaftClassString <> ""
        Dim HoleWithClass As Boolean = selectedDim.HoleClassString <> ""
        isValid = WithSymbols And ShaftWithClass And HoleWithClass
        selectedDim.UseStandardLimitAndFitTolerance = True
      Else
        isValid = selectedDim.UseStandardLimitAndFitTolerance
      End If
    End If
    If (isValid) Then
      Select Case SubFunction
        Case 0
          selectedDim.DisplayType = DimDispTypeConstants.igDimAlignAndNominalValues
          Return True
        Case 1
          selectedDim.DisplayType = DimDispTypeConstants.igDimAlignAndAltValues
          Return True
        Case 2
          selectedDim.DisplayType = DimDispTypeConstants.igDimAlignAndAltNominalValues
          Return True
      End Select
      Exit Function
    End If
    Return False
  End Function


End Module
