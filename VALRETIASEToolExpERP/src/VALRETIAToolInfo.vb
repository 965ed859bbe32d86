' Supplies the host with fixed tool metadata (short name, index, key and Solid Edge version 225)
' and a localised name and description. The language is loaded lazily: GetLanguage loads en-US on
' first use, and SetLanguage replaces it. When a text lookup fails, the English defaults are used.
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports log4net

Imports VALRETIA.Framework
Imports VALRETIA.SolidEdge

Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeAssembly_VALRETIA
Imports VALRETIATool.VALRETIAToolInterfaces1



Public Class VALRETIAToolInfo
  Implements IPBUToolInfo

  ''' <summary>
  ''' These English defaults stay until SetMyLanguage finds localised texts.
  ''' </summary>
  Private _ToolName As String = "Export ERP"
  Private _ToolDescription As String = "Exports metadata to files for ERP import"
  Private _NLS As VALRETIA.Framework.Text.NLS
  Private _culture As String

  ''' <summary>
  ''' The first call loads en-US; later calls return the culture set most recently.
  ''' </summary>
  Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
    If _NLS Is Nothing Then
      _NLS = New Framework.Text.NLS
      _culture = Me.SetMyLanguage("en-US")
    End If
    Return _culture

  End Function

  Public Sub SetLanguage(Language As String) Implements IPBUToolInfo.SetLanguage
    If _NLS Is Nothing Then _NLS = New Framework.Text.NLS
    _culture = Me.SetMyLanguage(Language)

  End Sub

  Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
    Return "ExpERP"

  End Function
  Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
    Return _ToolName

  End Function

  Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
    Return _ToolDescription

  End Function

  Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
    Return 12

  End Function

  Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
    Return "{74DE1C5B-B42A-4EB0-81FE-496BB8003600}"

  End Function

  ''' <summary>
  ''' Same major version that VALRETIATool checks before unlocking its commands.
  ''' </summary>
  Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
    Return 225

  End Function

  ''' <summary>
  ''' On a load error it shows the error and retries en-US, returning "" if that also fails. If the
  ''' requested culture was already en-US, there is no retry and it returns whatever NLS reports. A
  ''' return code above 0 from a text lookup keeps the English text.
  ''' </summary>
  Private Function SetMyLanguage(Culture As String) As String

    _NLS.LangFilePath = ""
    _NLS.AppName = "ExpERP"
    _NLS.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
    _NLS.Language = Culture
    SetMyLanguage = _NLS.Language
    If Not _NLS.LastError = "" Then
      MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.Exclamation, "Export ERP")
      ' Set default language
      If Not Culture = "en-US" Then
        _NLS.Language = "en-US"
        If Not _NLS.LastError = "" Then
          MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.Exclamation, "Export ERP")
          SetMyLanguage = ""
        Else
          SetMyLanguage = "en-US"
        End If
      End If
    End If

    Dim _RC As Integer
    _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", _RC)
    If _RC > 0 Then _ToolName = "Export ERP"
    _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", _RC)
    If _RC > 0 Then _ToolDescription = "Exports metadata to files for ERP import"

  End Function
  ''' <summary>
  ''' Codes 1 to 3 map to messages. Any other non-zero code shows an empty message but still sets
  ''' FoundError.
  ''' </summary>
  Private Sub ShowLangFileError(RC As Integer, Tip As String, ByRef FoundError As Boolean)
    Dim _message As String = ""
    If Not (RC = 0) Then
      If RC = 1 Then
        _message = "Key: " & Tip & " not found"
      ElseIf RC = 2 Then
        _message = "Substitute error: " & Tip
      ElseIf RC = 3 Then
        _message = "Value error: " & Tip
      End If
      MsgBox(_message, MsgBoxStyle.Exclamation, "Export ERP")
      FoundError = True
    End If

  End Sub

End Class
