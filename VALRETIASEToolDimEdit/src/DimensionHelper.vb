' Helpers that the dimension handlers share for working with Solid Edge dimensions: they find a
' document's dimension styles and one style by name, convert tolerance text between signed and
' limit forms, toggle prefix and suffix text, and work out which way a dimension line points from
' its terminator positions. Option Compare Text makes every = comparison of strings here
' case-insensitive, which affects the style name match and the sign checks.
' GetDimensionLineDirection changes the dimension's style, reads its display data and then
' restores the terminator types. The region functions encode 3D directions and format coordinates
' as text.
Option Compare Text

Imports System
Imports Microsoft.VisualBasic
Imports System.Globalization
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Imports Microsoft.Win32
Imports System.Windows.Forms

Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeAssembly_VALRETIA

''' <summary>
''' Get all dimension settings from current or previous dimension
''' </summary>
''' <remarks></remarks>
Module DimensionHelper

  ''' <summary>
  ''' Returns the first style in the document's collection whose name matches, ignoring case, or
  ''' Nothing when none does.
  ''' </summary>
  Friend Function GetStyleByName(document As Object, name As String) As DimensionStyle
    Dim dimStyles As DimensionStyles = Nothing
    Dim result As DimensionStyle = Nothing

    ' Get the document's dimension styles collection.
    dimStyles = GetDocDimStyles(document)

    For Each currentDimStyle As DimensionStyle In dimStyles
      If currentDimStyle.Name = name Then
        result = currentDimStyle
        Exit For
      End If
    Next


    Return result
  End Function

  ''' <summary>
  ''' Tries the document as a draft, part, sheet metal and assembly document, in that order, and
  ''' returns the DimensionStyles of the first type that fits; for any other object the result is
  ''' Nothing.
  ''' </summary>
  Friend Function GetDocDimStyles(doc As Object) As DimensionStyles
    Dim returnCollection As DimensionStyles = Nothing

    Dim dimensionStyles As Object = Nothing

    Dim doc2d As DraftDocument = Nothing
    Dim doc3d As PartDocument = Nothing
    Dim doc3dSheetMetal As SheetMetalDocument = Nothing
    Dim doc3dAssembly As AssemblyDocument = Nothing


    '
    ' Get the dimension styles.
    '

    doc2d = TryCast(doc, DraftDocument)
    If doc2d Is Nothing Then

      doc3d = TryCast(doc, PartDocument)
      If doc3d Is Nothing Then

        doc3dSheetMetal = TryCast(doc, SheetMetalDocument)

        If doc3dSheetMetal Is Nothing Then

          doc3dAssembly = TryCast(doc, AssemblyDocument)
          If doc3dAssembly IsNot Nothing Then

            dimensionStyles = doc3dAssembly.DimensionStyles
          End If
        Else
          ' 3D sheet metal part document.
          dimensionStyles = doc3dSheetMetal.DimensionStyles
        End If
      Else
        ' 3D part document.
        dimensionStyles = doc3d.DimensionStyles
      End If
    Else
      ' draft document.
      dimensionStyles = doc2d.DimensionStyles
    End If

    If dimensionStyles IsNot Nothing Then

      returnCollection = TryCast(dimensionStyles, DimensionStyles)
    End If


    Return returnCollection
  End Function

  ''' <summary>
  ''' Rewrites both tolerances as signed text for base-plus-tolerance display and returns True. When
  ''' either text cannot be parsed it returns False and leaves the dimension untouched. Each value
  ''' is parsed with the current culture first, then with the invariant culture. The sign comes from
  ''' the first character, defaulting to + for upper and - for lower, and a negative number keeps
  ''' its own minus. Example: upper 0.2 becomes +0.2, lower -0.05 stays -0.05, and an unsigned lower
  ''' 0.1 becomes -0.1. An empty tolerance stays empty.
  ''' </summary>
  Friend Function AlphaToUnitTol(SelectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension) As Boolean
    Dim uppTol As Double
    Dim lowTol As Double
    Dim upper As String = ""
    Dim lower As String = ""
    Dim uppSign As String = ""
    Dim lowSign As String = ""

    Dim uppError = False
    Dim lowError = False

    'UPPER (if empty then + 0)
    If String.IsNullOrEmpty(SelectedDim.PrimaryUpperTolerance) Then
      upper = ""
    Else
      Try
        uppTol = CDbl(SelectedDim.PrimaryUpperTolerance)
      Catch exc As Exception
        Try
          uppTol = Double.Parse(SelectedDim.PrimaryUpperTolerance, System.Globalization.CultureInfo.InvariantCulture)
        Catch exc2 As Exception
          uppError = True
        End Try
      End Try
      ' On a parse failure the sign and format steps still run with a zero value, but the early
      ' return below discards the result.
      uppSign = SelectedDim.PrimaryUpperTolerance.Substring(0, 1)
      If Not (uppSign = "+" Or uppSign = "-") Then uppSign = "+"

      If uppTol < 0 Then
        upper = Format(uppTol, "#0.0##")
      Else
        upper = uppSign & Format(uppTol, "#0.0##")
      End If
    End If

    'LOWER (if empty then - 0)
    If String.IsNullOrEmpty(SelectedDim.PrimaryLowerTolerance) Then
      lower = ""
    Else
      Try
        lowTol = CDbl(SelectedDim.PrimaryLowerTolerance)
      Catch exc As Exception
        Try
          lowTol = Double.Parse(SelectedDim.PrimaryLowerTolerance, System.Globalization.CultureInfo.InvariantCulture)
        Catch exc2 As Exception
          lowError = True
        End Try
      End Try
      lowSign = SelectedDim.PrimaryLowerTolerance.Substring(0, 1)
      If Not (lowSign = "+" Or lowSign = "-") Then lowSign = "-"
      If lowTol < 0 Then
        lower = Format(lowTol, "0.0##")
      Else
        lower = lowSign & Format(lowTol, "#0.0##")
      End If
    End If

    'IF error when reading then quit
    If uppError Or lowError Then
      AlphaToUnitTol = False
      Return False
    End If

    ' The display type is switched only after both sides parsed, and before the new strings are
    ' written.
    SelectedDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igBaseTolDisplay
    SelectedDim.PrimaryUpperTolerance = upper
    SelectedDim.PrimaryLowerTolerance = lower
    Return True
  End Function

  ''' <summary>
  ''' Moves the dimension to limit display, keeping the tolerance text but dropping a leading ± from
  ''' either side. A full-stack display is first switched to base-plus-tolerance before the
  ''' tolerances are read. Any exception is caught and ignored, so properties already written by
  ''' then stay as they are.
  ''' </summary>
  Friend Sub UnitToAlphaTol(SelectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension)
    With SelectedDim
      Try
        Dim uppTol As String = ""
        Dim lowTol As String = ""
        If .DisplayType = DimDispTypeConstants.igFullStackDisplay Then
          .DisplayType = DimDispTypeConstants.igBaseTolDisplay
        End If
        uppTol = .PrimaryUpperTolerance
        lowTol = .PrimaryLowerTolerance
        'Remove Sign!!!
        If Not String.IsNullOrEmpty(uppTol) Then
          If uppTol.Substring(0, 1) = "±" Then uppTol = uppTol.Substring(1)
        End If
        If Not String.IsNullOrEmpty(lowTol) Then
          If lowTol.Substring(0, 1) = "±" Then lowTol = lowTol.Substring(1)
        End If
        .DisplayType = DimDispTypeConstants.igLimitDisplay
        .PrimaryUpperTolerance = uppTol
        .PrimaryLowerTolerance = lowTol
      Catch ex As Exception

      End Try
    End With
  End Sub

  ''' <summary>
  ''' Strips a leading + from the upper tolerance and a leading - from the lower one, so +0.1 and
  ''' -0.05 become 0.1 and 0.05. A - on the upper or a + on the lower is kept.
  ''' </summary>
  Friend Sub RemoveAlphaTolSigns(SelectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension)
    Dim tol As String
    With SelectedDim
      tol = .PrimaryUpperTolerance
      If Not String.IsNullOrEmpty(tol) Then
        If tol.StartsWith("+") Then
          .PrimaryUpperTolerance = tol.Substring(1)
        End If
      End If
      tol = .PrimaryLowerTolerance
      If Not String.IsNullOrEmpty(tol) Then
        If tol.StartsWith("-") Then
          .PrimaryLowerTolerance = tol.Substring(1)
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' Returns string with or without substring after an optional mandatory substring
  ''' </summary>
  ''' <param name="inputString"></param>
  ''' <param name="subString"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Friend Function AddOrRemoveSubStringAfter(inputString As String, subString As String, Optional replaceList As String() = Nothing) As String
    Dim retString As String
    Dim index As Integer
    'Delete from Consts
    If String.IsNullOrEmpty(inputString) Then
      retString = subString
    Else
      If replaceList Is Nothing Then
        replaceList = New String() {"%DI"}
      End If
      For Each replaceStr In replaceList
        If inputString.EndsWith(replaceStr) Then
          If replaceStr = subString Then
            Exit For
          Else
            inputString = inputString.Substring(0, (inputString.Length - replaceStr.Length))
            Exit For
          End If
        End If
      Next

      ' Truncating at the first occurrence also drops any text after subString, not only subString
      ' itself.
      If inputString.Contains(subString) Then
        index = inputString.IndexOf(subString)
        retString = inputString.Substring(0, index)
      Else
        retString = inputString & subString
      End If
    End If
    Return retString
  End Function

  ''' <summary>
  ''' Toggels sub string with given text (bracket)
  ''' </summary>
  ''' <param name="selectedDim"></param>
  ''' <param name="findLeft"></param>
  ''' <param name="findRight"></param>
  ''' <remarks>Hint: Alter Stil</remarks>
  Friend Sub SwitchBrackets(selectedDim As Dimension, findLeft As String, findRight As String)
    Dim oldPrefix = selectedDim.PrefixString
    Dim oldSuffix = selectedDim.SuffixString
    Dim hasPrefix = False
    If String.IsNullOrEmpty(oldPrefix) Then
      selectedDim.PrefixString = findLeft
      hasPrefix = True
    Else
      If oldPrefix.Contains(findLeft) Then
        ' Replace removes every occurrence of findLeft, not only the first.
        selectedDim.PrefixString = oldPrefix.Replace(findLeft, "").TrimEnd
      Else
        selectedDim.PrefixString = oldPrefix & IIf((oldPrefix.Length > 0), " ", "") & findLeft
        hasPrefix = True
      End If
    End If

    ' When the left text was removed and the suffix holds no findRight, no branch matches and the
    ' suffix is left as is.
    If String.IsNullOrEmpty(oldSuffix) And hasPrefix Then
      selectedDim.SuffixString = findRight
    ElseIf oldSuffix.Contains(findRight) And Not hasPrefix Then
      selectedDim.SuffixString = oldSuffix.Replace(findRight, "").TrimStart
    ElseIf hasPrefix Then
      selectedDim.SuffixString = findRight & IIf((oldSuffix.Length > 0), " ", "") & oldSuffix
    End If

  End Sub

  ''' <summary>
  ''' Removes sub string bracket
  ''' </summary>
  ''' <param name="selectedDim">The dimension to switch sub string off</param>
  ''' <param name="findLeft">Search for the opening bracket</param>
  ''' <param name="findRight">Search for the closing bracket</param>
  ''' <remarks></remarks>
  Friend Sub SwitchBracketsOff(selectedDim As Dimension, findLeft As String, findRight As String)
    ' Removes every findLeft from the prefix and every findRight from the suffix and trims both
    ' ends; empty strings are not touched.
    Dim oldPrefix = selectedDim.PrefixString
    Dim oldSuffix = selectedDim.SuffixString
    If Not String.IsNullOrEmpty(oldPrefix) Then selectedDim.PrefixString = oldPrefix.Replace(findLeft, "").Trim
    If Not String.IsNullOrEmpty(oldSuffix) Then selectedDim.SuffixString = oldSuffix.Replace(findRight, "").Trim
  End Sub

  ''' <summary>
  ''' Encodes the direction from point 1 to point 2 as 0 to 7, counter-clockwise from +X: even codes
  ''' for exact horizontal or vertical, odd codes for the quadrants between. Example: (0,0) to (1,1)
  ''' gives 1, and (0,0) to (-1,0) gives 4. Equal points give -1. Comparisons are exact, so a tiny Y
  ''' offset turns a horizontal 0 into 1 or 7.
  ''' </summary>
  Private Function CalcVectorDirection(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Short
    Dim direction As Short = -1
    If Y1 = Y2 And X1 < X2 Then
      'horizontal right
      direction = 0
    ElseIf Y1 < Y2 And X1 < X2 Then
      '1. Quadrant
      direction = 1
    ElseIf Y1 < Y2 And X1 = X2 Then
      'vertical top
      direction = 2
    ElseIf Y1 < Y2 And X1 > X2 Then
      '2. Quadrant
      direction = 3
    ElseIf Y1 = Y2 And X1 > X2 Then
      'horizontal left
      direction = 4
    ElseIf Y1 > Y2 And X1 > X2 Then
      '3. Quadrant
      direction = 5
    ElseIf Y1 > Y2 And X1 = X2 Then
      'vertical bottom
      direction = 6
    ElseIf Y1 > Y2 And X1 < X2 Then
      '4. Quadrant
      direction = 7
    Else
      'Nothing found: catch some errors
      direction = -1
    End If
    Return direction
  End Function

  ''' <summary>
  ''' (Current) Dimline direction:
  ''' XPos of Arrow 1 is < xPos of Arrow2: Direction to Right (0-45 Degree)
  ''' YPos of Arrow 1 is < yPos of Arrow2: Direction to Top (45-135 Degree) 
  ''' XPos of Arrow 1 is > xPos of Arrow2: Direction to Left (135-225 Degree)
  ''' YPos of Arrow 1 is > yPos of Arrow2: Direction to Bottom (225-315 Degree)
  ''' </summary>
  ''' <param name="seDim"></param>
  ''' <returns></returns>
  ''' <remarks>Angle in Radiant (x rad = 360 * x/(2*PI))</remarks>
  Friend Function GetDimensionLineDirection(seDim As Dimension, Is3dDocument As Boolean) As Short
    ' Forces both terminators and both projection lines on, with filled arrows at both ends,
    ' before reading the display data. It then takes the direction from the first terminator's
    ' position to the second's, or returns -1 when fewer than two terminators are reported. Only
    ' the two terminator types are restored at the end; the terminator and projection display
    ' settings remain as set here.
    Dim direction As Short = -1
    Dim disp As DisplayData
    'Only horizontal termination....!!!!
    Dim terminatorTypeTemp As SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants = seDim.Style.TerminatorType
    Dim terminatorTypeOTemp As SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants = seDim.Style.OriginTerminatorType
    seDim.Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.igBothTerminators
    seDim.Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.igBothProjections
    seDim.Style.OriginTerminatorType = DimTermTypeConstants.igFilledArrow
    seDim.Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igFilledArrow

    disp = seDim.GetDisplayData()
    Dim xPos1 As Double
    Dim yPos1 As Double
    Dim zPos1 As Double
    Dim xPos2 As Double
    Dim yPos2 As Double
    Dim zPos2 As Double
    Dim xTerml As Double
    Dim yTerml As Double
    Dim zTerml As Double
    Dim xTermr As Double
    Dim yTermr As Double
    Dim zTermr As Double
    Dim txtOrigX As Double
    Dim txtOrigY As Double
    Dim txtOrigZ As Double


    Dim termtype1 As DimTermTypeConstants
    Dim isFlipped1 As Boolean
    Dim termtype2 As DimTermTypeConstants
    Dim isFlipped2 As Boolean

    If disp.GetTerminatorCount() >= 2 Then
      'First arrow
      disp.GetTerminatorAtIndex(0, termtype1, isFlipped1, xPos1, yPos1, zPos1,
                              xTerml, yTerml, zTerml, xTermr, yTermr, zTermr, txtOrigZ)
      'Second arrow
      disp.GetTerminatorAtIndex(1, termtype2, isFlipped2, xPos2, yPos2, zPos2,
                              xTerml, yTerml, zTerml, xTermr, yTermr, zTermr, txtOrigZ)
      If Is3dDocument Then
        direction = Calc3dVectorDirection(xPos1, yPos1, zPos1, xPos2, yPos2, zPos2)
      Else
        direction = CalcVectorDirection(xPos1, yPos1, xPos2, yPos2)
      End If
    End If

    seDim.Style.TerminatorType = terminatorTypeTemp
    seDim.Style.OriginTerminatorType = terminatorTypeOTemp
    Return direction
  End Function

#Region "zDebug-Methods"
  ''' <summary>
  ''' Uses the 2D encoding when both Z values are within 1e-7 of zero; for any point off that plane
  ''' it returns 1 regardless of direction.
  ''' </summary>
  Private Function Calc3dVectorDirection(X1 As Double, Y1 As Double, Z1 As Double, X2 As Double, Y2 As Double, Z2 As Double) As Short

    If (Math.Abs(Z1) < 0.0000001 And Math.Abs(Z2) < 0.0000001) Then
      Return CalcVectorDirection(X1, Y1, X2, Y2)
    Else
      'Quick & dirty....!!!!
      Return 1
    End If

  End Function
  ''' <summary>
  ''' Formats a segment as two points joined by -, each point as (x:y) with every coordinate
  ''' multiplied by 1000 and shown with two decimals. For example, (0,0)-(0.01,0.02) gives
  ''' (0.00:0.00)-(10.00:20.00).
  ''' </summary>
  Private Function Line2String(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As String
    Return Point2String(x1, y1) & "-" & Point2String(x2, y2)
  End Function
  Private Function Line3String(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double) As String
    Return Point3String(x1, y1, z1) & "-" & Point3String(x2, y2, z2)
  End Function
  Private Function Point2String(x1 As Double, y1 As Double) As String
    Return "(" & Distance2String(x1) & ":" & Distance2String(y1) & ")"
  End Function
  Private Function Point3String(x1 As Double, y1 As Double, z1 As Double) As String
    Return "(" & Distance2String(x1) & ":" & Distance2String(y1) & ":" & Distance2String(z1) & ")"
  End Function
  ''' <summary>
  ''' Scales by 1000 and rounds to two decimals with the current culture's decimal separator, e.g.
  ''' 0.0123 gives 12.30.
  ''' </summary>
  Private Function Distance2String(val As Double) As String
    Return Format(val * 1000, "0.00")
  End Function
#End Region

End Module
