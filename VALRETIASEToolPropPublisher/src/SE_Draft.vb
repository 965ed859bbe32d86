' Publishes view scales, paper sizes and the sheet count of a Solid Edge draft document into its
' custom properties and one document variable. GetConfiguration must run first, because it copies
' the configured names into the module fields that SetDraftVariables reads later.
' SetDraftVariables picks the sheets to process and writes each value through a
' PrefixedCustomProperties wrapper. It then removes sheet-specific properties that no longer
' apply. Scale values come from ReadSheetViewScales, which takes the main scale from
' GetMainViewScale and builds its texts with FormatScale and FormatScaleList.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports System.Runtime.InteropServices
Imports VALRETIA.SolidEdge.Basic
Imports VALRETIA.SETool.PropPublisher.Tool_Commons

Module SE_Draft
    ''' <summary>
    ''' Fills the module fields from the configuration, trimming the property names. Without this
    ''' call GConfig stays Nothing and SetDraftVariables fails on its first config access.
    ''' </summary>
    Public Sub GetConfiguration(MyConfig As MyProgramOptions)
        GConfig = MyConfig
        Dim c = GConfig.GlobalConfigModel
        _MainView.VariableName = c.DraftMainScaleVariableName
        _MainView.UnitType = 58
        _MainView.PropValName = c.DraftMainScalePropertyNumName
        _MainViewPropertyLongName = c.DraftMainScalePropertyName.Trim
        _ScaleListPropertyName = c.DraftScaleListPropertyName.Trim
        ' True when at least one of the four names has text; when all four are empty,
        ' SetDraftVariables skips the whole scale block.
        _ViewScaleEnabled = Not (String.IsNullOrEmpty(_MainView.VariableRealName) And
                                 String.IsNullOrEmpty(_MainView.PropValRealName) And
                                 String.IsNullOrEmpty(_MainViewPropertyLongName) And
                                 String.IsNullOrEmpty(_ScaleListPropertyName))
        _UpdateSheetScales = False
        _SheetSizePropertyName = c.DraftSheetSizePropertyName.Trim
        _SheetSizeEnabled = (_SheetSizePropertyName <> "")
        _SheetCountPropertyName = c.DraftSheetCountPropertyName.Trim
        _SheetSpecificPropertyNames = New List(Of String)
        ' In VB a string compared with Nothing is compared as an empty string, so null and empty
        ' names both stay out of the list used for cleanup.
        If _MainView.PropValRealName <> Nothing Then
            _SheetSpecificPropertyNames.Add(_MainView.PropValRealName)
        End If
        If _MainViewPropertyLongName <> Nothing Then
            _SheetSpecificPropertyNames.Add(_MainViewPropertyLongName)
        End If
        If _ScaleListPropertyName <> Nothing Then
            _SheetSpecificPropertyNames.Add(_ScaleListPropertyName)
        End If
        If _SheetSizePropertyName <> Nothing Then
            _SheetSpecificPropertyNames.Add(_SheetSizePropertyName)
        End If

        If GConfig.GlobalConfigMain.EnableDraft Then
            g_Logging.WriteLog("CONF", 0, 0, "::Draft:: ON")
            g_Logging.WriteLog("CONF", 0, 0, "ViewScale : V:<" & _MainView.VariableRealName & ">")
            g_Logging.WriteLog("CONF", 0, 0, "SheetCount : P:<" & _SheetCountPropertyName & ">")
            ' Logging only; in per-sheet mode each property is named by the prefix, the base name
            ' and the sheet name, joined by underscores.
            If GConfig.GlobalConfigModel.DraftScalePerSheet Then
                g_Logging.WriteLog("CONF", 0, 0, "Set properties per sheet:")
                g_Logging.WriteLog("CONF", 0, 0, String.Format("Main Scale Value: P:<{0}_{1}_[SheetName]>", PROP_PREFIX, _MainView.PropValRealName))
                g_Logging.WriteLog("CONF", 0, 0, String.Format("Main Scale Text : P:<{0}_{1}_[SheetName]>", PROP_PREFIX, _MainViewPropertyLongName))
                g_Logging.WriteLog("CONF", 0, 0, String.Format("Scale List      : P:<{0}_{1}_[SheetName]>", PROP_PREFIX, _ScaleListPropertyName))
                g_Logging.WriteLog("CONF", 0, 0, String.Format("SheetSize       : P:<{0}_{1}_[SheetName]>", PROP_PREFIX, _SheetSizePropertyName))
            Else
                g_Logging.WriteLog("CONF", 0, 0, "Main Scale Value: P:<" & _MainView.PropValRealName & ">")
                g_Logging.WriteLog("CONF", 0, 0, "Main Scale Text : P:<" & _MainViewPropertyLongName & ">")
                g_Logging.WriteLog("CONF", 0, 0, "Scale List      : P:<" & _ScaleListPropertyName & ">")
                g_Logging.WriteLog("CONF", 0, 0, "SheetSize       : P:<" & _SheetSizePropertyName & ">")
            End If
        Else
            g_Logging.WriteLog("CONF", 0, 0, "::Draft:: OFF")
        End If
    End Sub

    ''' <summary>
    ''' Runs for one draft document: it chooses the sheets, writes the sheet size and sheet count,
    ''' then the scale variable and scale properties, and finally cleans up leftover per-sheet
    ''' properties. The indent opened at the start is closed on both exit paths after it.
    ''' </summary>
    Public Sub SetDraftVariables(oDoc As SolidEdgeDraft_VALRETIA.DraftDocument)
        Dim oVariable As SolidEdgeFramework_VALRETIA.variable = Nothing
        Dim oPrevSheetSetup As SolidEdgeDraft_VALRETIA.SheetSetup = Nothing

        If Not GConfig.GlobalConfigMain.EnableDraft Then
            Exit Sub
        End If

        g_Logging.IndentLog()
        g_Logging.WriteLog("DFT ", 2, "Berechne Draft: " & oDoc.Name)

        If oDoc.ActiveSectionType <> 0 Then
            'SolidEdge 2023 and above: SheetBackground is also draft document but no main section
            g_Logging.UnindentLog()
            Exit Sub
        End If

        Dim oActiveSheet As Sheet = Nothing
        Dim oMainSection As Section = Nothing
        Dim oSheetsToProcess As New List(Of SolidEdgeDraft_VALRETIA.Sheet)

        'Get sheets to process
        oActiveSheet = oDoc.ActiveSheet
        ' The active sheet's section is treated as the main section; its sheets feed both
        ' per-sheet mode and the sheet count.
        oMainSection = oActiveSheet.Section

        'Attach to a few things that will be needed during the process
        Dim docProperties As New PrefixedCustomProperties(oDoc)

        ' Check config: Properties per sheet? Neue Namen ^, ohne Suffix, setzten?

        If GConfig.GlobalConfigModel.DraftScalePerSheet Then
            Dim oSheetGroups As SolidEdgeDraft_VALRETIA.SheetGroups = oDoc.SheetGroups
            ' The key of the first sheet group marks the main group, so sheets of other groups get
            ' no per-sheet properties.
            Dim mainSheetGroupName As String = oSheetGroups.Item(1).Key
            docProperties.NamePrefix = PROP_PREFIX
            'filter sheets to only get the ones in the main group
            For Each thisSheet As Sheet In oMainSection.Sheets
                Dim thisSheetGroup As SolidEdgeDraft_VALRETIA.SheetGroup = thisSheet.SheetGroup

                If thisSheetGroup.Key = mainSheetGroupName Then
                    oSheetsToProcess.Add(thisSheet)
                End If
            Next
        Else
            ' In single-sheet mode names carry no sheet suffix, and only the active sheet is read.
            docProperties.UseSuffix = False
            oSheetsToProcess.Add(oActiveSheet)
        End If

        'Blatt-größe
        If _SheetSizeEnabled Then
            Dim sheetSize As String
            For Each thisSheet As Sheet In oSheetsToProcess
                sheetSize = GetSheetSize(thisSheet)
                docProperties.WriteProperty(_SheetSizePropertyName, thisSheet.Name, sheetSize)
            Next
        End If

        If Not String.IsNullOrEmpty(_SheetCountPropertyName) Then
            ' Counts every sheet of the main section, not only the filtered list.
            SEProperties.SetDocCustomProperty(oDoc, _SheetCountPropertyName, oMainSection.Sheets.Count)
        End If

        If _ViewScaleEnabled Then
            Dim mainScaleText = ""
            Dim mainScaleValue As Double = 0
            Dim scalesText = ""

            'Read Scales for active sheet
            If _MainView.VariableRealName <> "" Then
                ' The variable always follows the active sheet, even in per-sheet mode; the two
                ' text outputs of this call are refilled by the loop below.
                mainScaleValue = ReadSheetViewScales(oActiveSheet, mainScaleText, scalesText)
                oVariable = Tool_Commons.ToolCreateVariable(oDoc, _MainView,
                                                            "VALRETIA AdvPropPublisher, published this variable", True)
                'setValue
                If oVariable.Value <> mainScaleValue Then oVariable.Value = mainScaleValue
                ReleaseCOM(oVariable)
            End If

            For Each thisSheet As Sheet In oSheetsToProcess
                ' mainScaleText and scalesText are ByRef outputs that are reset and refilled for
                ' each sheet.
                mainScaleValue = ReadSheetViewScales(thisSheet, mainScaleText, scalesText)

                If _MainView.PropValRealName <> "" Then
                    docProperties.WriteProperty(_MainView.PropValRealName, thisSheet.Name, mainScaleValue)
                End If
                If _MainViewPropertyLongName <> "" Then
                    docProperties.WriteProperty(_MainViewPropertyLongName, thisSheet.Name, mainScaleText)
                End If
                If _ScaleListPropertyName <> "" Then
                    docProperties.WriteProperty(_ScaleListPropertyName, thisSheet.Name, scalesText)
                End If

                g_Logging.WriteLog("DFT ", 4, $"Sheet     : {thisSheet.Name}-> Scale: {mainScaleValue} = '{mainScaleText}'")
                g_Logging.WriteLog("DFT ", 4, $"Scale List: '{scalesText}'")
            Next

            'Delete properties per sheet that are no longer avalid (sheetname no longer exists)
            If GConfig.GlobalConfigModel.DraftScalePerSheet Then
                ' In per-sheet mode, prefixed properties of sheets outside the processed list are
                ' removed. The unsuffixed base-name properties written by single-sheet mode are
                ' then deleted, so they don't remain beside the per-sheet ones.
                UpdateSheetProperties(oDoc, docProperties, oSheetsToProcess, _SheetSpecificPropertyNames, False)

                For Each propName As String In _SheetSpecificPropertyNames
                    SEProperties.DeleteDocCustomProperty(oDoc, propName)
                Next
            Else
                ' In single-sheet mode the prefix is turned on only so the cleanup finds the
                ' per-sheet properties. removeAllProperties=True then deletes each one whose first
                ' name part is a listed base name, whatever sheet it names.
                docProperties.NamePrefix = PROP_PREFIX
                UpdateSheetProperties(oDoc, docProperties, oSheetsToProcess, _SheetSpecificPropertyNames, True)
            End If

        End If

        ReleaseCOM(oMainSection)
        ReleaseCOM(oActiveSheet)
        g_Logging.UnindentLog()
    End Sub

    ''' <summary>
    ''' Maps the sheet's SheetSizeOption code to a paper name and releases the setup object it
    ''' fetched.
    ''' </summary>
    Private Function GetSheetSize(thisSheet As Sheet) As String
        Dim oPrevSheetSetup As SolidEdgeDraft_VALRETIA.SheetSetup = thisSheet.SheetSetup
        GetSheetSize = GetPapersizeName(oPrevSheetSetup.SheetSizeOption)
        ReleaseCOM(oPrevSheetSetup)
    End Function

    ''' <summary>
    ''' Returns the sheet's main scale factor and fills both texts. For a sheet without views the
    ''' result is 0, the main text is "n.a." and the list is "???", because FormatScaleList formats
    ''' the 0 main scale.
    ''' </summary>
    Private Function ReadSheetViewScales(thisSheet As Sheet, ByRef mainScaleText As String, ByRef scalesText As String) As Double
        Dim mainScaleValue As Double

        mainScaleText = ""
        scalesText = ""
        Dim viewScales As Dictionary(Of Double, String) = Nothing

        'Get Main View Scale
        mainScaleValue = GetMainViewScale(thisSheet, viewScales)
        scalesText = FormatScaleList(viewScales, mainScaleValue)

        If mainScaleValue > 0 Then
            mainScaleText = FormatScale(mainScaleValue)
        Else
            mainScaleText = "n.a."
        End If

        Return mainScaleValue
    End Function

    ''' <summary>
    ''' Splits each current property name at underscores and treats the first part as the base name
    ''' and the second as the sheet name. For example, "Scale_Sheet2" with base "Scale" and
    ''' processed sheets {Sheet1} is deleted, while "Scale_Sheet1" is kept unless
    ''' removeAllProperties is True.
    ''' </summary>
    Private Sub UpdateSheetProperties(draftDoc As DraftDocument, docProperties As PrefixedCustomProperties, sheetsToProcess As List(Of Sheet), sheetSpecificPropertyNames As List(Of String), removeAllProperties As Boolean)
        Dim oprevSection = draftDoc.Sections.WorkingSection
        Dim currentPropertyNames = docProperties.GetCustomPropertyNames()
        Dim currentSheetNames As New List(Of String)

        'get all current sheet names
        For Each sheet As Sheet In sheetsToProcess
            currentSheetNames.Add(sheet.Name)
        Next

        For Each propName As String In currentPropertyNames
            Dim propCanBeDeleted As Boolean = False
            Dim nameParts() As String = propName.Split("_"c)
            Dim propMainName As String
            ' A name without an underscore can't carry a sheet name, so it is skipped.
            If nameParts.Length < 2 Then
                Continue For
            End If
            propMainName = nameParts(0)

            If sheetSpecificPropertyNames.Contains(propMainName) Then
                'we need to check if the sheet it related to still exists.  If not, then delete it
                If currentSheetNames.Contains(nameParts(1)) Then
                    propCanBeDeleted = True
                End If
                If propCanBeDeleted = False Or removeAllProperties = True Then
                    g_Logging.WriteLog("DFT ", 4, "Delete property: " & propName)
                    docProperties.DeleteProperty(propName)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects each distinct scale factor of the sheet's views into ViewScales with its text and
    ''' returns the main scale. An empty sheet returns 0 with an empty dictionary.
    ''' </summary>
    Private Function GetMainViewScale(oSheet As SolidEdgeDraft_VALRETIA.Sheet, ByRef ViewScales As Dictionary(Of Double, String)) As Double
        Dim dMainScale As Double = 0
        Dim oSheetDrawingViews As SolidEdgeDraft_VALRETIA.DrawingViews = Nothing
        Dim oSheetDrawingView As SolidEdgeDraft_VALRETIA.DrawingView = Nothing
        Dim bFlagMainScaleSet As Boolean = False
        ViewScales = New Dictionary(Of Double, String)

        'Get Main View Scale for One Sheet
        oSheetDrawingViews = oSheet.DrawingViews
        If oSheetDrawingViews.Count > 0 Then
            Try
                'Check if there is a detail or Isometric view on the sheet
                For Each oSheetDrawingView In oSheetDrawingViews
                    Dim Scale = oSheetDrawingView.ScaleFactor
                    ' A repeated factor is stored once, so the list shows each scale a single
                    ' time.
                    If Not ViewScales.ContainsKey(Scale) Then ViewScales.Add(Scale, FormatScale(Scale))
                    If Not bFlagMainScaleSet Then
                        ' The first view whose type is neither 5 nor 3, and that doesn't show both
                        ' scale and caption, sets the main scale; later views only add to the
                        ' list.
                        If Not (oSheetDrawingView.DrawingViewType = 5 Or
                                oSheetDrawingView.DrawingViewType = 3) And
                            Not (oSheetDrawingView.DisplayScale And
                                 oSheetDrawingView.DisplayCaption) Then
                            bFlagMainScaleSet = True
                            dMainScale = Scale
                        End If
                    End If
                Next

                If bFlagMainScaleSet = False Then
                    ' If no view qualifies, the first recorded key is used; it is the scale of the
                    ' first view.
                    dMainScale = ViewScales.Keys(0)
                End If

            Catch ex As Exception
                'No View or No Drawing View is Main Scale 
            End Try
        End If

        ReleaseCOM(oSheetDrawingView)
        ReleaseCOM(oSheetDrawingViews)

        Return dMainScale
    End Function

    ''' <summary>
    ''' Factors above 1 give "N:1", factors from 0 up to 1 give "1:N", and 0 or less gives "???".
    ''' For example, 2.5 gives "2.5:1", 0.5 gives "1:2", 0.3 gives "1:3.33" (1/0.3 rounded to two
    ''' places), and 1 gives "1:1".
    ''' </summary>
    Private Function FormatScale(ScaleFactor As Double) As String
        Dim ScaleNum As String

        If ScaleFactor > 1 Then
            ScaleNum = Math.Round(ScaleFactor, 2)
            Return ScaleNum & ":1"
        ElseIf ScaleFactor <= 0 Then
            Return "???"
        Else
            ScaleNum = Math.Round((1 / ScaleFactor), 2)
            Return "1:" & ScaleNum
        End If
    End Function

    ''' <summary>
    ''' Starts with the main scale text. When there are several distinct scales, the others are
    ''' appended in ascending factor order, in parentheses and separated by " ; ". For example,
    ''' scales {0.5, 0.2, 2} with main 0.5 give "1:2 ( 1:5 ; 2:1 )".
    ''' </summary>
    Private Function FormatScaleList(ViewScales As Dictionary(Of Double, String), MainScale As Double) As String
        Dim Out As String = ""
        Dim Scales = ViewScales.Keys.ToList

        Out = FormatScale(MainScale)
        If Scales.Count > 1 Then
            Dim IsMainScale As Boolean = True
            Scales.Sort()
            Out &= " ( "
            For i As Integer = 0 To Scales.Count - 1
                If Not (Scales(i) = MainScale) Then
                    ' IsMainScale only marks the first appended entry, so no separator comes
                    ' before it.
                    If Not IsMainScale Then Out &= " ; "
                    Out &= ViewScales(Scales(i))
                    IsMainScale = False
                End If
            Next
            Out &= " )"
        End If
        Return Out
    End Function

    ''' <summary>
    ''' Maps pairs of neighbouring SheetSizeOption codes to one paper name, and -2 to "Custom"; any
    ''' other code gives "?".
    ''' </summary>
    Private Function GetPapersizeName(ByVal SizeNumber As Integer) As String
        Select Case SizeNumber
            Case &HFFFFFFFE '-2
                Return "Custom"
            Case 22, 23
                Return "Arch. D"
            Case 24, 25
                Return "Arch. E"
            Case 12, 13
                Return "A"
            Case 14, 15
                Return "B"
            Case 16, 17
                Return "C"
            Case 18, 19
                Return "D"
            Case 20, 21
                Return "E"
            Case 8, 9
                Return "Com-10"
            Case 4, 5
                Return "Executive"
            Case 0, 1
                Return "Folio"
            Case 2, 3
                Return "Legal"
            Case 10, 11
                Return "Monarch"
            Case 6, 7
                Return "Statement"
            Case 36, 37
                Return "A0"
            Case 34, 35
                Return "A1"
            Case 32, 33
                Return "A2"
            Case 30, 31
                Return "A3"
            Case 28, 29
                Return "A4"
            Case 26, 27
                Return "A5"
            Case 40, 41
                Return "B4"
            Case 38, 39
                Return "B5"
            Case 42, 43
                Return "C5"
            Case 44, 45
                Return "DL"
            Case 46, 47
                Return "Quatro"
            Case Else
                Return "?"
        End Select
    End Function

    'From part
    Private GConfig As MyProgramOptions

    ''' <summary>
    ''' Holds the configured variable name, unit type and property name; SetDraftVariables reads its
    ''' VariableRealName and PropValRealName.
    ''' </summary>
    Private _MainView As New VarSplitElement

    Private _MainViewPropertyLongName As String
    Private _ScaleListPropertyName As String
    Private _SheetSizePropertyName As String
    Private _SheetCountPropertyName As String
    Private _UpdateSheetScales As Boolean
    ''' <summary>
    ''' Gates the entire scale section of SetDraftVariables.
    ''' </summary>
    Private _ViewScaleEnabled As Boolean
    ''' <summary>
    ''' True when a sheet size property name is configured.
    ''' </summary>
    Private _SheetSizeEnabled As Boolean
    ''' <summary>
    ''' Prefix for per-sheet property names; single-sheet mode sets it only so the cleanup can find
    ''' and delete per-sheet leftovers.
    ''' </summary>
    Private Const PROP_PREFIX As String = "_TBT_AdvProp"
    ''' <summary>
    ''' Base names matched against the first name part during cleanup, and deleted as plain
    ''' properties in per-sheet mode.
    ''' </summary>
    Private _SheetSpecificPropertyNames As List(Of String)

End Module
