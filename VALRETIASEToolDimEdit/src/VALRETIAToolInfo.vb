' Supplies the tool's identity through IPBUToolInfo: a fixed short name, key, index and required
' major version, plus a localised name and description. SetMyLanguage loads the NLS language file
' and falls back to en-US with message boxes. It then overwrites the two text fields, keeping the
' built-in English text whenever a key lookup reports an error.
Option Compare Text

Imports VALRETIA.Framework.Text
Imports VALRETIATool.VALRETIAToolInterfaces1

Public Class VALRETIAToolInfo
    Implements IPBUToolInfo
    Dim _ToolName As String = "Dimension Editor"
    Dim _ToolDescription As String = "Easy change of special dimension display"
    Private _Nls As NLS
    Private _culture As String

    ''' <summary>
    ''' NLS is initialised with en-US only on the first call. Later calls return the culture set by
    ''' the last SetLanguage or by that first call.
    ''' </summary>
    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        If _Nls Is Nothing Then
            _Nls = New NLS
            _culture = SetMyLanguage("en-US")
        End If
        Return _culture
    End Function

    Public Sub SetLanguage(Language As String) Implements IPBUToolInfo.SetLanguage
        If _Nls Is Nothing Then _Nls = New NLS
        _culture = SetMyLanguage(Language)
    End Sub

    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        Return "DimEd"
    End Function

    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        Return _ToolName
    End Function

    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function

    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        Return 1
    End Function

    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        Return "{E4BCB700-2476-40d2-8B57-9B8AB3C25F4E}"
    End Function

    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        ' Matches the major version that VALRETIATool.CheckSEVersion requires (226).
        Return 226
    End Function

    Private Function SetMyLanguage(Culture As String) As String
        Dim RC As Integer
        Dim SetCulture As String

        _Nls.LangFilePath = ""
        _Nls.AppName = "DimEd"
        _Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture
        ' Records the culture NLS reports; this is replaced below only when a language error
        ' occurs.
        SetCulture = _Nls.Language
        If _Nls.LastError <> "" Then
            MsgBox("Language file error: " & _Nls.LastError, MsgBoxStyle.Exclamation, "Dimension Editor")
            ' The fallback applies only to a culture other than en-US, and an en-US failure keeps
            ' the reported culture. If the en-US fallback also fails, an empty culture is
            ' returned.
            If Culture.ToLower <> "en-US".ToLower Then
                _Nls.Language = "en-US"
                If _Nls.LastError <> "" Then
                    MsgBox("Language file error: " & _Nls.LastError, MsgBoxStyle.Exclamation, "Dimension Editor")
                    SetCulture = ""
                Else
                    SetCulture = "en-US"
                End If
            End If
        End If

        ' The name and description are read even after a failed language load, and any positive RC
        ' restores the English default.
        _ToolName = _Nls.GetNLString("VALRETIATool.ToolName", RC)
        If RC > 0 Then
            _ToolName = "Dimension Editor"
        End If
        _ToolDescription = _Nls.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC > 0 Then
            _ToolDescription = "Easy change of special dimension display"
        End If

        Return SetCulture
    End Function
    ''' <summary>
    ''' Codes 1 to 3 get a specific message in a box titled with the tool name, and any nonzero code
    ''' sets FoundError.
    ''' </summary>
    Private Sub ShowLangFileError(RC As Integer, Tip As String, ByRef FoundError As Boolean)
        Dim ErrorText As String = ""
        If RC <> 0 Then
            Select Case RC
                Case 1
                    ErrorText = "Key: " & Tip & " not found"
                Case 2
                    ErrorText = "Substitute error: " & Tip
                Case 3
                    ErrorText = "Value error: " & Tip
            End Select
            MsgBox(ErrorText, MsgBoxStyle.Exclamation, "Dimension Editor")
            FoundError = True
        End If
    End Sub
End Class
