Option Compare Text

''' <summary>
''' Helpers the General Tolerance tool calls (frmMain, VALRETIATool), on DimEdit's ToolBase pattern.
''' </summary>
Module ToolBase
    Public Const MY_SE_VERSION As Integer = 226
    Public Const MY_TOOL_INDEX As Integer = 22
    Public Const MY_SHORT_NAME As String = "GenTol"
    Public Const MY_NAME As String = "General Tolerances"
    Public Const MY_DESC As String = "Gives dimensions the general tolerance of their size range and class"
    Public Const MY_TOOL_UID As String = "{6A0F4C2E-8B1D-4E57-9C3A-2D7E5B9F1A46}"

    ''' <summary>Floating or docked window at the stored position (ToolsBase's WindowsFormHelper).</summary>
    Friend Sub SetFormMode(ThisForm As Form, SEAppl As SolidEdgeFramework_VALRETIA.Application, Change As Boolean, Floating As Boolean, ByRef FormLeft As Integer, ByRef FormTop As Integer)
        VALRETIA.ToolsBase.WindowsFormHelper.SetFormMode(ThisForm, SEAppl, Change, Floating, FormLeft, FormTop)
    End Sub

    ''' <summary>The window's current position, relative to the application when docked.</summary>
    Friend Sub GetCurrentLocation(ThisForm As Form, Floating As Boolean, ByRef FormLeft As Integer, ByRef FormTop As Integer)
        VALRETIA.ToolsBase.WindowsFormHelper.GetCurrentLocation(ThisForm, VALRETIATool.SEApplication, Floating, FormLeft, FormTop)
    End Sub

    ''' <summary>Releases a COM object; managed objects and Nothing are left alone (ToolsBase's ToolBaseFunctions).</summary>
    Friend Sub ReleaseCOM(ByVal this As Object)
        VALRETIA.ToolsBase.ToolBaseFunctions.ReleaseCOM(this)
    End Sub
End Module
