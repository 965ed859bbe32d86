Option Compare Text

Imports VALRETIA.Framework.Text
Imports VALRETIATool.VALRETIAToolInterfaces1

''' <summary>
''' Identity and language texts of the General Tolerance tool reported to the host (DimEdit's pattern).
''' The tool needs a licence (index 22, taken by no other tool).
''' </summary>
Public Class VALRETIAToolInfo
    Implements IPBUToolInfo
    ''' <summary>
    ''' Starts as the built-in name and stays so until SetMyLanguage replaces it with the loaded
    ''' text; _ToolDescription works the same way.
    ''' </summary>
    Dim _ToolName As String = ToolBase.MY_NAME
    Dim _ToolDescription As String = ToolBase.MY_DESC
    Private _Nls As NLS
    Private _culture As String

    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        ' Only the first call creates the NLS and loads en-US; later calls return the stored
        ' culture, which SetLanguage may have changed.
        If _Nls Is Nothing Then
            _Nls = New NLS
            _culture = SetMyLanguage("en-US")
        End If
        Return _culture
    End Function
    Public Sub SetLanguage(Language As String) Implements IPBUToolInfo.SetLanguage
        If _Nls Is Nothing Then _Nls = New NLS
        ' Unlike GetLanguage, this reloads the texts on every call, even for the culture already
        ' loaded.
        _culture = SetMyLanguage(Language)
    End Sub
    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        Return ToolBase.MY_SHORT_NAME
    End Function
    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        Return _ToolName
    End Function
    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function
    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        Return ToolBase.MY_TOOL_INDEX
    End Function
    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        Return ToolBase.MY_TOOL_UID
    End Function
    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        Return ToolBase.MY_SE_VERSION
    End Function

    ''' <summary>
    ''' Loads the culture's texts, falling back to en-US with a message; returns the culture loaded
    ''' ("" when none could be).
    ''' </summary>
    Private Function SetMyLanguage(Culture As String) As String
        Dim RC As Integer
        Dim SetCulture As String
        _Nls.AppName = ToolBase.MY_SHORT_NAME
        _Nls.LangFilePath = VALRETIA.ToolsBase.ToolBaseFunctions.GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture
        ' The culture is read back from the NLS rather than taken from the argument.
        SetCulture = _Nls.Language
        If _Nls.LastError <> "" Then
            MsgBox("Language file error: " & _Nls.LastError, MsgBoxStyle.Exclamation, ToolBase.MY_NAME)
            SetCulture = ""
            ' The fallback is tried only when the requested culture was not en-US, so the result
            ' stays "" when en-US itself failed or when the fallback load also reports an error.
            If Culture.ToLower <> "en-us" Then
                _Nls.Language = "en-US"
                If _Nls.LastError = "" Then SetCulture = "en-US"
            End If
        End If
        ' The texts are read even when loading failed; a positive RC makes each text fall back to
        ' its built-in constant.
        _ToolName = _Nls.GetNLString("VALRETIATool.ToolName", RC)
        If RC > 0 Then _ToolName = ToolBase.MY_NAME
        _ToolDescription = _Nls.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC > 0 Then _ToolDescription = ToolBase.MY_DESC
        Return SetCulture
    End Function
End Class
