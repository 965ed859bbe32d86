Imports VALRETIATool.VALRETIAToolInterfaces2

''' <summary>
''' Identity and language texts of the tool reported to the loader (short name DftMgr, texts from its
''' NLS keys). The name and description start in
''' English and are replaced by the translated texts whenever a language is set.
''' </summary>
Public Class VALRETIAToolInfo
    Implements IPBUToolInfo

    Private _ToolName As String = ToolBase.MY_NAME
    Private _ToolDescription As String = ToolBase.MY_DESC
    Private _Nls As VALRETIA.Framework.Text.NLS
    Private _culture As String

    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        If _Nls Is Nothing Then
            _Nls = New VALRETIA.Framework.Text.NLS
            _culture = SetMyLanguage("en-US")
        End If
        Return _culture
    End Function

    Public Sub SetLanguage(Language As String) Implements IPBUToolInfo.SetLanguage
        If _Nls Is Nothing Then _Nls = New VALRETIA.Framework.Text.NLS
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
        ' The version VALRETIATool.CheckSEVersion tests (226).
        Return ToolBase.MY_SE_VERSION
    End Function

    ''' <summary>
    ''' On a load error en-US is tried once; the result is "" when English fails too.
    ''' </summary>
    Private Function SetMyLanguage(Culture As String) As String
        Dim RC As Integer
        Dim SetCulture As String

        _Nls.LangFilePath = ""
        _Nls.AppName = ToolBase.MY_SHORT_NAME
        _Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture
        SetCulture = _Nls.Language
        If _Nls.LastError <> "" Then
            If Culture.ToLower <> "en-us" Then
                _Nls.Language = "en-US"
                SetCulture = If(_Nls.LastError <> "", "", "en-US")
            Else
                SetCulture = ""
            End If
        End If

        _ToolName = _Nls.GetNLString("VALRETIATool.ToolName", RC)
        If RC > 0 Then _ToolName = ToolBase.MY_NAME
        _ToolDescription = _Nls.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC > 0 Then _ToolDescription = ToolBase.MY_DESC

        Return SetCulture
    End Function

End Class
