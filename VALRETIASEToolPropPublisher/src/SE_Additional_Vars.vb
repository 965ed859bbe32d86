' Copies the values of configured Solid Edge variables and dimensions into document custom
' properties and can publish them under a configured name. GetConfiguration must run first,
' because it stores the options in the module field that SetUserProperties reads.
' SetUserProperties walks the configured entries in order and looks each name up in the document.
' It hides each object it finds, hands its value and a unit type to
' SplitValueProperties.SetSplitUnitProperties, and can re-expose it under the publish name. For
' entries whose variable is not found, the value and unit properties are deleted from the
' document.
Imports VALRETIA.SETool.PropPublisher.ToolBase
Imports VALRETIA.SETool.PropPublisher.Tool_Commons

Module SE_Additional_Vars
    ''' <summary>
    ''' Set only by GetConfiguration; SetUserProperties dereferences it without a check, so
    ''' GetConfiguration has to be called before it.
    ''' </summary>
    Private GConfig As MyProgramOptions
    Public Const CONF_USER_NAME As String = "UserVarOption"

    ''' <summary>
    ''' Only logs; SetUserProperties does not consult EnableVariables or the Valid flag, so entries
    ''' logged as errors are still processed there.
    ''' </summary>
    Public Sub GetConfiguration(MyConfig As MyProgramOptions)
        GConfig = MyConfig
        Dim C As ToolGlobalPropertiesExtended = GConfig.GlobalConfigExtended
        If GConfig.GlobalConfigMain.EnableVariables Then
            g_Logging.WriteLog("CONF", 0, 0, "::Variable Publishing:: ON")
            g_Logging.WriteLog("CONF", 0, 0, "Publish " & C.UserVariableSplit.Count & " variables")
            For Each V As VarSplitElement In C.UserVariableSplit
                If V.Valid Then
                    g_Logging.WriteLog("CONF", 0, 0, V.ToString)
                Else
                    g_Logging.WriteLog("CONF", 0, 0, "Error in: " & V.ToString & ", " & V.ErrorMessage)
                End If
            Next
        Else
            g_Logging.WriteLog("CONF", 0, 0, "::Variable Publishing:: OFF")
        End If
    End Sub

    Public Sub SetUserProperties(ByRef oDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
        Dim objUOM As SolidEdgeFramework_VALRETIA.UnitsOfMeasure = Nothing
        Dim Variables As SolidEdgeFramework_VALRETIA.Variables = Nothing
        Dim VarObj As Object = Nothing
        Dim Value As Double

        ' Returning before IndentLog keeps the log indentation balanced when no entries are
        ' configured.
        If (GConfig.GlobalConfigExtended.UserVariableSplit.Count = 0) Then Exit Sub
        g_Logging.IndentLog()
        g_Logging.WriteLog("UVAR", 2, "Begin SetUserVariables")
        For I As Integer = 0 To GConfig.GlobalConfigExtended.UserVariableSplit.Count - 1
            ' The Variables collection is fetched on the first iteration and reused for the rest
            ' of the loop.
            If (Variables Is Nothing) Then Variables = TryCast(oDoc.Variables, SolidEdgeFramework_VALRETIA.Variables)
            Dim VarSE As String = GConfig.GlobalConfigExtended.UserVariableSplit.Item(I).VariableRealName
            ' Only names that pass this test are translated; for the others, the entry's
            ' properties are removed in the else branch.
            If VALRETIA.SolidEdge.Model.SEVariables.bTestVariableExists(oDoc, VarSE) Then
                g_Logging.WriteLog("UVAR", 4, "SetUserVariable: " & VarSE)
                VarObj = Variables.Translate(VarSE)
                If (objUOM Is Nothing) Then objUOM = oDoc.UnitsOfMeasure
                ' A Nothing result from Translate leaves the entry untouched; the type code
                ' comparison selects the dimension branch, and any other object is handled as a
                ' variable.
                If (VarObj Is Nothing) Then
                ElseIf ToolBase.GetSEObjectCOMType(VarObj) = 488188096 Then
                    '456133728	seFrameworkCollection - Microsoft Solid Edge Collection
                    '456133729	seFrameworkDocument - Microsoft Solid Edge Document
                    '456133730	seFrameworkApplication - Microsoft Solid Edge Application
                    '456133731	seFrameworkControl - Microsoft Solid Edge Control
                    '488188096	seFrameworkDimension - Microsoft Solid Edge Dimension
                    '456133734	seFrameworkMisc - Microsoft Solid Edge Misc
                    Dim sngZeroDimValue As Integer
                    Dim oDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension = TryCast(VarObj, SolidEdgeFrameworkSupport_VALRETIA.Dimension)
                    ' The value is read before Expose is changed and is passed unchanged to
                    ' SetSplitUnitProperties.
                    Value = oDim.Value
                    'hide all dims but set unit type for dims from drawings
                    oDim.Expose = 0
                    'hole callout uses type:2 even if it isn't an angle
                    If (oDim.DimensionType = CType(3, SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants) Or
                        oDim.DimensionType = CType(11, SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants) Or
                        oDim.DimensionType = CType(7, SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants)) Then
                        ' Dimension types 3, 11 and 7 take this path; for example, type 7 gets a
                        ' copy of the entry with UnitType 2 and the units flag forced to True,
                        ' while the configured entry keeps its own UnitType.
                        g_Logging.WriteLog("UVAR", 4, "Angular dimension, use SE units " & VarSE)
                        'For some reason it does not work at Draft for angles whithout UOM
                        Dim VarElement As VarSplitElement = GConfig.GlobalConfigExtended.UserVariableSplit.Item(I).ShallowCopy
                        VarElement.UnitType = 2
                        SplitValueProperties.SetSplitUnitProperties(VarElement, Value, oDoc, objUOM, True, 0)
                    Else
                        sngZeroDimValue = 1
                        ' Other dimensions pass the configured entry itself, so its own UnitType
                        ' and the global g_UseSolidEdgeUnits setting apply.
                        SplitValueProperties.SetSplitUnitProperties(GConfig.GlobalConfigExtended.UserVariableSplit.Item(I), Value, oDoc, objUOM, g_UseSolidEdgeUnits, 0)
                    End If

                    If GConfig.GlobalConfigExtended.UserVariableSplit.Item(I).VariablePublishEnabled Then
                        ' A failure while publishing is logged and skipped, so the remaining
                        ' entries are still processed.
                        Try
                            oDim.ExposeName = GConfig.GlobalConfigExtended.UserVariableSplit.Item(I).VariablePublishName

                            ' Expose -1 re-exposes the object under the publish name just set;
                            ' since it was hidden above, entries without publishing stay hidden.
                            oDim.Expose = -1
                            oDim.SetComment("VALRETIA AdvPropPublisher, published this variable")

                        Catch ex As Exception
                            g_Logging.WriteLog("UVAR", 4, "Publishing failed for " & VarSE & ": " & ex.Message)
                        End Try
                    End If

                    ' Each dimension is released within its own iteration.
                    ToolBase.ReleaseCOM(oDim)
                Else
                    ' Variables always work on a copy, because GetVariableUOM writes the
                    ' variable's UnitsType into the element it is given.
                    Dim VarElement As VarSplitElement = GConfig.GlobalConfigExtended.UserVariableSplit.Item(I).ShallowCopy
                    Dim oVar As SolidEdgeFramework_VALRETIA.variable = TryCast(VarObj, SolidEdgeFramework_VALRETIA.variable)
                    oVar.Expose = 0
                    Value = oVar.Value
                    ' Example: UnitsType 13 is in the supported list, so the copy gets UnitType 13
                    ' and the global units flag is used; UnitsType 2 is not listed, so the copy
                    ' gets 2 and Solid Edge units are forced.
                    If GetVariableUOM(VarElement, oVar) Then
                        SplitValueProperties.SetSplitUnitProperties(VarElement, Value, oDoc, objUOM, g_UseSolidEdgeUnits, 0)
                    Else
                        g_Logging.WriteLog("UVAR", 4, "Variable with unsupported unit, use SE Units: " & VarSE)
                        SplitValueProperties.SetSplitUnitProperties(VarElement, Value, oDoc, objUOM, True, 0)
                    End If

                    If GConfig.GlobalConfigExtended.UserVariableSplit.Item(I).VariablePublishEnabled Then
                        Try
                            oVar.ExposeName = GConfig.GlobalConfigExtended.UserVariableSplit.Item(I).VariablePublishName

                            ' Same publishing step as for dimensions; a failure is logged and the
                            ' loop continues with the next entry.
                            oVar.Expose = -1
                            oVar.SetComment("VALRETIA AdvPropPublisher, published this variable")

                        Catch ex As Exception
                            g_Logging.WriteLog("UVAR", 4, "Publishing failed for " & VarSE & ": " & ex.Message)
                        End Try
                    End If
                    ToolBase.ReleaseCOM(oVar)
                End If
            Else
                g_Logging.WriteLog("UVAR", 4, "SetUserVariable: Not found " & VarSE)
                ' A missing variable leaves no old values behind, since both the value property
                ' and the unit property for the entry are deleted.
                VALRETIA.SolidEdge.Basic.SEProperties.DeleteDocCustomProperty(oDoc, GConfig.GlobalConfigExtended.UserVariableSplit.Item(I).PropValRealName)
                VALRETIA.SolidEdge.Basic.SEProperties.DeleteDocCustomProperty(oDoc, GConfig.GlobalConfigExtended.UserVariableSplit.Item(I).PropUOMName)
            End If
        Next

        'http://solidedgewiki.com/index.php/VBA_Tutorial_-_Macro_31:_Variables
        ToolBase.ReleaseCOM(Variables)
        ToolBase.ReleaseCOM(VarObj)
        ' objUOM is fetched on the first found entry and shared by every SetSplitUnitProperties
        ' call, so it is released only after the loop.
        ToolBase.ReleaseCOM(objUOM)
        g_Logging.WriteLog("UVAR", 2, "End SetUserVariables")
        g_Logging.UnindentLog()
    End Sub
    ''' <summary>
    ''' Copies Var.UnitsType into varElement in both cases; the result only tells the caller whether
    ''' that type is in the supported list, which decides if Solid Edge units are forced.
    ''' </summary>
    Private Function GetVariableUOM(varElement As VarSplitElement, Var As SolidEdgeFramework_VALRETIA.variable) As Boolean
        Select Case Var.UnitsType
            Case 1, 3, 4, 13, 37, 56, 58
                varElement.UnitType = Var.UnitsType
                Return True
            Case Else   'not supported
                varElement.UnitType = Var.UnitsType
                Return False
        End Select
    End Function
End Module
