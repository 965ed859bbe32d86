Imports System.IO

''' <summary>
''' National language support: texts from the language file &lt;AppName&gt;_lan_&lt;Language&gt;.txt
''' in LangFilePath. The file is INI-like: [Section] lines, Key=Value lines, ; comment lines.
''' A key "Section.Key" is looked up in that section (case-insensitive). Values take
''' String.Format placeholders {0} {1} ...; "\n" in a value is a line break.
''' Return codes: 0 found, 1 key missing, 2 substitution error, 3 value error.
''' </summary>
Public Class NLS

    Public Const RC_OK As Integer = 0
    Public Const RC_KEY_MISSING As Integer = 1
    Public Const RC_SUBSTITUTION_ERROR As Integer = 2
    Public Const RC_VALUE_ERROR As Integer = 3

    Private _Texts As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
    Private _AppName As String = ""
    Private _LangFilePath As String = ""
    Private _Language As String = ""
    Private _LastError As String = ""
    Private _LastErrorCode As Integer = 0

    Public Sub New()
    End Sub

    Public Sub New(appName As String, language As String, langFilePath As String)
        _AppName = appName
        _LangFilePath = langFilePath
        Me.Language = language
    End Sub

    ''' <summary>Prefix of the language file names</summary>
    Public Property AppName As String
        Get
            Return _AppName
        End Get
        Set(value As String)
            _AppName = value
        End Set
    End Property

    ''' <summary>Folder of the language files</summary>
    Public Property LangFilePath As String
        Get
            Return _LangFilePath
        End Get
        Set(value As String)
            _LangFilePath = value
        End Set
    End Property

    ''' <summary>File name (without folder) of the current language file</summary>
    Public ReadOnly Property LangFileName As String
        Get
            Return String.Format("{0}_lan_{1}.txt", _AppName, _Language)
        End Get
    End Property

    ''' <summary>Culture name such as en-US; setting it loads the language file (see LastError)</summary>
    Public Property Language As String
        Get
            Return _Language
        End Get
        Set(value As String)
            _Language = If(value, "")
            LoadLanguageFile()
        End Set
    End Property

    ''' <summary>"" when the last language file loaded, else what went wrong</summary>
    Public ReadOnly Property LastError As String
        Get
            Return _LastError
        End Get
    End Property

    ''' <summary>Return code of the last lookup (0 found, 1 key missing, 2 substitution, 3 value)</summary>
    Public ReadOnly Property LastErrorCode As Integer
        Get
            Return _LastErrorCode
        End Get
    End Property

    Private Sub LoadLanguageFile()
        _Texts.Clear()
        _LastError = ""
        Dim FileName As String = Path.Combine(If(_LangFilePath, ""), LangFileName)
        If Path.DirectorySeparatorChar <> "\"c Then FileName = FileName.Replace("\"c, Path.DirectorySeparatorChar)
        If Not File.Exists(FileName) Then
            _LastError = "Language file not found: " & FileName
            Return
        End If
        Try
            Dim Section As Dictionary(Of String, String) = GetSection("")
            For Each RawLine As String In File.ReadAllLines(FileName, System.Text.Encoding.UTF8)
                Dim Line As String = RawLine.Trim
                If Line = "" OrElse Line.StartsWith(";") Then Continue For
                If Line.StartsWith("[") AndAlso Line.EndsWith("]") Then
                    Section = GetSection(Line.Substring(1, Line.Length - 2).Trim)
                    Continue For
                End If
                Dim Pos As Integer = Line.IndexOf("="c)
                If Pos <= 0 Then Continue For
                Section(Line.Substring(0, Pos).Trim) = Line.Substring(Pos + 1).Trim
            Next
        Catch ex As Exception
            _Texts.Clear()
            _LastError = ex.Message
        End Try
    End Sub

    Private Function GetSection(name As String) As Dictionary(Of String, String)
        If Not _Texts.ContainsKey(name) Then _Texts(name) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Return _Texts(name)
    End Function

    Private Function Lookup(key As String, ByRef value As String) As Boolean
        Dim SectionName As String = ""
        Dim KeyName As String = If(key, "")
        Dim Pos As Integer = KeyName.IndexOf("."c)
        If Pos >= 0 Then
            SectionName = KeyName.Substring(0, Pos)
            KeyName = KeyName.Substring(Pos + 1)
        End If
        Dim Section As Dictionary(Of String, String) = Nothing
        Return _Texts.TryGetValue(SectionName, Section) AndAlso Section.TryGetValue(KeyName, value)
    End Function

    ''' <summary>
    ''' Text of key "Section.Key" with args put into its placeholders. rc: 0 found, 1 key missing
    ''' (the key itself is returned), 2 substitution error (the unformatted text is returned).
    ''' </summary>
    Public Function GetNLString(key As String, ByRef rc As Integer, ParamArray args() As Object) As String
        Dim Value As String = Nothing
        If Not Lookup(key, Value) Then
            rc = RC_KEY_MISSING
            _LastErrorCode = rc
            Return key
        End If
        rc = RC_OK
        Value = Value.Replace("\n", vbCrLf)
        If args IsNot Nothing AndAlso args.Length > 0 Then
            Try
                Value = String.Format(Value, args)
            Catch ex As FormatException
                rc = RC_SUBSTITUTION_ERROR
            End Try
        End If
        _LastErrorCode = rc
        Return Value
    End Function

    ''' <summary>
    ''' Integer value of key "Section.Key". rc: 0 found, 1 key missing, 3 value is no integer (0 is returned).
    ''' </summary>
    Public Function GetNLInt(key As String, ByRef rc As Integer) As Integer
        Dim Value As String = Nothing
        Dim Result As Integer = 0
        If Not Lookup(key, Value) Then
            rc = RC_KEY_MISSING
        ElseIf Integer.TryParse(Value, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, Result) Then
            rc = RC_OK
        Else
            rc = RC_VALUE_ERROR
        End If
        _LastErrorCode = rc
        Return Result
    End Function

    ''' <summary>
    ''' Text of key in section with args put in; the code is in LastErrorCode.
    ''' </summary>
    Public Function NLTranslate(section As String, key As String, ParamArray args() As Object) As String
        Dim rc As Integer = 0
        Return GetNLString(section & "." & key, rc, args)
    End Function

End Class
