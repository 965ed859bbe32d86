' Works out which UI culture the tools should use. The parameterless constructor takes the
' built-in default. The version constructor calls GetLanguage, which combines the culture saved in
' ToolsPreferences, the OS UI culture and the language reported by the installed SE, using its
' runtime language from major version 110 on. GetLanguage also records what it saw in
' CultureResult. SetLanguagePreference later switches between an explicit culture and following
' SE, persisting the choice; an empty saved string means follow SE.
Imports System.Globalization
Imports Microsoft.Win32

Imports SolidEdgeInstallData_VALRETIA

Friend Class ToolCultureInformation

    Private Const REG_VAL_STD_CULTURE As String = "DefaultCulture"
    Private Const VAL_CULTURE_DEFAULT As String = "de-DE"
    Private _Culture As String
    Private _CultureSE As String
    Private _UseCultureFromSolidEdge As Boolean

    ''' <summary>
    ''' Used only by the parameterless constructor; GetLanguage never falls back to it.
    ''' </summary>
    Private _DefaultCulture As String = VAL_CULTURE_DEFAULT
    Private _CultureResult As String

    Public Sub New()
        _Culture = DefaultCulture
    End Sub

    Public Sub New(ByVal seVersion As Version)
        GetLanguage(seVersion.Major)
    End Sub

    Public ReadOnly Property Culture As String
        Get
            Return _Culture
        End Get
    End Property

    Public ReadOnly Property CultureSE As String
        Get
            Return _CultureSE
        End Get
    End Property

    Public ReadOnly Property UseCultureFromSolidEdge As Boolean
        Get
            Return _UseCultureFromSolidEdge
        End Get
    End Property

    Public ReadOnly Property DefaultCulture As String
        Get
            Return _DefaultCulture
        End Get
    End Property

    Public ReadOnly Property CultureResult As String
        Get
            Return _CultureResult
        End Get
    End Property

    Friend Sub SetLanguagePreference(NewLang As String)
        'NewLang = language ID as a string
        If NewLang = "" Then
            ' _CultureSE is whatever GetLanguage found; it stays Nothing if only the parameterless
            ' constructor ran.
            _Culture = _CultureSE
            _UseCultureFromSolidEdge = True
        Else
            _Culture = NewLang
            _UseCultureFromSolidEdge = False
        End If

        ToolsPreferences.SavedCulture = NewLang
    End Sub

    Private Sub GetLanguage(ByVal SEMainVer As Integer)
        Dim setDefaultCulture As String

        Dim SEInstallData As SolidEdgeInstallData_VALRETIA.SEInstallData = Nothing
        Dim sRegCu As String = ""

        _CultureSE = ""
        _UseCultureFromSolidEdge = False
        _Culture = ""
        _CultureResult = ""

        sRegCu = ToolsPreferences.SavedCulture
        If sRegCu = "" Then
            '#set to use SE display language per default
            _UseCultureFromSolidEdge = True
        End If

        Dim sCurrentCulture = System.Globalization.CultureInfo.CurrentUICulture.Name
        ' Diagnostic trail, e.g. "OS: en-US, HKEY_CURRENT_USER: fr-FR, SE: de-DE".
        _CultureResult = "OS: " & sCurrentCulture
        If sRegCu <> "" Then
            _CultureResult += ", HKEY_CURRENT_USER: " & sRegCu
        End If

        ' A failure leaves _CultureSE as far as it got: empty if the first lookup failed, or the
        ' install language if only the runtime lookup failed.
        Try
            SEInstallData = New SolidEdgeInstallData_VALRETIA.SEInstallData

            _CultureSE = System.Globalization.CultureInfo.GetCultureInfo(SEInstallData.GetLanguageID).Name
            If SEMainVer >= 110 Then
                '#Runtime language tests
                _CultureSE = System.Globalization.CultureInfo.GetCultureInfo(SEInstallData.GetRuntimeLanguageID).Name
                _CultureResult += ", SE Runtime: " & _CultureSE

            Else
                _CultureResult += ", SE: " & _CultureSE

            End If


            If SEInstallData IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(SEInstallData) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(SEInstallData)
            End If
        Catch ex As Exception

        End Try

        ' Resolution order: an explicit saved culture wins, then SE's culture, then the OS UI
        ' culture. E.g. nothing saved, SE unknown and OS "en-US" give "en-US", with
        ' _UseCultureFromSolidEdge still True from the earlier step.
        If sRegCu = "" And _CultureSE = "" Then
            setDefaultCulture = sCurrentCulture
            _Culture = setDefaultCulture
            sRegCu = setDefaultCulture
        End If

        If sRegCu = "" And _CultureSE <> "" Then
            'Allgemein in Einstellungen: wenn keins ausgew√§hlt, Sprache von SE verwenden
            ToolsPreferences.SavedCulture = ""
            _Culture = _CultureSE
            _UseCultureFromSolidEdge = True
        Else
            _Culture = sRegCu
        End If

    End Sub

End Class
