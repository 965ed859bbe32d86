Option Strict On
Option Explicit On
Imports VALRETIATool

''' <summary>
''' Identity of the macro tool reported to the host (short name MacRun, texts
''' VALRETIATool.ToolName/ToolDesc of its language file). The tool needs a
''' licence (index 23, taken by no other tool); no Solid Edge version is required (its version check
''' passes any version).
''' </summary>
Public Class VALRETIAToolInfo
    Implements VALRETIAToolInterfaces1.IPBUToolInfo
    Private _ToolName As String = ToolBase.MY_NAME
    Private _ToolDescription As String = ToolBase.MY_DESC
    Private _Nls As VALRETIA.Framework.Text.NLS
    Private _culture As String = ""

    Public Function GetLanguage() As String Implements VALRETIAToolInterfaces1.IPBUToolInfo.GetLanguage
        If _Nls Is Nothing Then SetLanguage("en-US")
        Return _culture
    End Function

    ''' <summary>
    ''' Loads the texts of the culture (falling back to en-US); the culture loaded, or "" when none.
    ''' </summary>
    Public Sub SetLanguage(ByVal Language As String) Implements VALRETIAToolInterfaces1.IPBUToolInfo.SetLanguage
        Dim RC As Integer
        If _Nls Is Nothing Then _Nls = New VALRETIA.Framework.Text.NLS
        _Nls.AppName = ToolBase.MY_SHORT_NAME
        _Nls.LangFilePath = VALRETIA.ToolsBase.ToolBaseFunctions.GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Language
        If _Nls.LastError <> "" Then _Nls.Language = "en-US"
        _culture = If(_Nls.LastError = "", _Nls.Language, "")
        _ToolName = _Nls.GetNLString("VALRETIATool.ToolName", RC)
        If RC <> 0 Then _ToolName = ToolBase.MY_NAME
        _ToolDescription = _Nls.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC <> 0 Then _ToolDescription = ToolBase.MY_DESC
    End Sub

    Public Function GetToolShortName() As String Implements VALRETIAToolInterfaces1.IPBUToolInfo.GetToolShortName
        Return ToolBase.MY_SHORT_NAME
    End Function
    Public Function GetToolName() As String Implements VALRETIAToolInterfaces1.IPBUToolInfo.GetToolName
        Return _ToolName
    End Function
    Public Function GetToolDescription() As String Implements VALRETIAToolInterfaces1.IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function
    Public Function GetToolKey() As String Implements VALRETIAToolInterfaces1.IPBUToolInfo.GetToolKey
        Return ToolBase.MY_TOOL_UID
    End Function
    Public Function GetToolIndex() As Integer Implements VALRETIAToolInterfaces1.IPBUToolInfo.GetToolIndex
        Return ToolBase.MY_TOOL_INDEX
    End Function
    Public Function GetToolSEVersion() As Integer Implements VALRETIAToolInterfaces1.IPBUToolInfo.GetToolSEVersion
        Return ToolBase.MY_SE_VERSION
    End Function
End Class
