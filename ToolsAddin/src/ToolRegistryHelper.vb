' Builds registry paths for the tools' settings and reads or writes string values under them,
' choosing between two base keys by CAD major version. Every path starts with the
' HKEY_CURRENT_USER or HKEY_LOCAL_MACHINE hive name, which is the full-path form Registry.GetValue
' and Registry.SetValue accept, so GetBaseKey results feed the value helpers directly. Version
' arguments funnel down to the integer GetBaseKey overload, where a Nothing version becomes major
' 0 and lands on the older base. Reads fall back to a default on any error, while writes let
' exceptions reach the caller.
Imports Microsoft.Win32

Module ToolRegistryHelper


#Region "Registry helpers"
    ''' <summary>
    ''' REG_KEY_TOOLS_VALRETIA_BASE serves CAD major versions up to 225 and the obsolete BaseKey
    ''' overloads; REG_KEY_TOOLS_VAR_BASE serves majors above 225.
    ''' </summary>
    Private Const REG_KEY_TOOLS_VALRETIA_BASE As String = "Software\VALRETIA\SE Tools"
    ''' <summary>
    ''' Same hive-relative form as the constant above; GetBaseKey puts a hive name and a backslash
    ''' in front of either one.
    ''' </summary>
    Private Const REG_KEY_TOOLS_VAR_BASE As String = "Software\TeldaVio\SE Tools"
    ''' <summary>
    ''' Uninstall entries are read only from the machine hive, whatever user-or-machine choice is
    ''' made elsewhere.
    ''' </summary>
    Private Const REG_VALRETIA_UNINST As String = "HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Uninstall\VALRETIA_SE Tools"
    Private Const REG_VAR_UNINST As String = "HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Uninstall\TeldaVio_SE Tools"
    Private Const REG_VAL_TOOLS_INSTALL_VERSION As String = "DisplayVersion"

  

    ''' <summary>
    ''' Returns the base key for the Tools on local computer or current user.
    ''' </summary>
    ''' <remarks>En caso de cambio del valor del la key donde se almacena la configuracion de las tools. Es posible intentar migrar la configuracion anterior.</remarks>
    <Obsolete()> _
    Friend Function BaseKey(ByVal fromUserRoot As Boolean) As String
        Dim baseRegKey As String
        If fromUserRoot Then
            baseRegKey = "HKEY_CURRENT_USER"
        Else
            baseRegKey = "HKEY_LOCAL_MACHINE"
        End If
        ' Always builds on REG_KEY_TOOLS_VALRETIA_BASE whatever the version, so True gives the
        ' current-user hive joined to that constant by a backslash.
        Return baseRegKey & "\" & REG_KEY_TOOLS_VALRETIA_BASE
    End Function

    <Obsolete()> _
    Friend Function BaseKey(ByVal fromUserRoot As Boolean, ByVal currentSEVersion As String) As String
        ' CDbl converts the text using the current culture, and text that does not convert makes
        ' CDbl itself throw; "12" yields a \Version 12 suffix under the older base.
        If CDbl(currentSEVersion) <= 0 Then Throw New ArgumentOutOfRangeException
        Return BaseKey(fromUserRoot) & "\" & String.Format("Version {0}", currentSEVersion)
    End Function


    Friend Function GetBaseKey(ByVal fromUserRoot As Boolean, ByVal currentSEVersion As System.Version) As String
        ' A missing version is treated as major 0, which the integer overload maps to the older
        ' base key instead of failing.
        If currentSEVersion Is Nothing Then Return GetBaseKey(fromUserRoot, 0)
        Return GetBaseKey(fromUserRoot, currentSEVersion.Major)
    End Function

    Friend Function GetBaseKey(ByVal fromUserRoot As Boolean, ByVal currentSEVersion As Integer) As String
        ' Zero must pass this check because the Version overloads send it for Nothing.
        If currentSEVersion < 0 Then Throw New ArgumentOutOfRangeException

        Dim strBasePath As String = ""
        ' Starts from the newer base; the check below can only switch it to the older one, so 0
        ' and 225 get REG_KEY_TOOLS_VALRETIA_BASE and 226 keeps this one.
        strBasePath = ToolRegistryHelper.REG_KEY_TOOLS_VAR_BASE
        ' The boundary is inclusive: major 225 maps to REG_KEY_TOOLS_VALRETIA_BASE and 226 maps to
        ' REG_KEY_TOOLS_VAR_BASE.
        If currentSEVersion <= 225 Then
            strBasePath = ToolRegistryHelper.REG_KEY_TOOLS_VALRETIA_BASE
        End If

        If fromUserRoot Then
            Return "HKEY_CURRENT_USER" + "\" + strBasePath
        Else
            Return "HKEY_LOCAL_MACHINE" + "\" + strBasePath
        End If
    End Function

    ''' <summary>
    ''' Drops the hive name plus its backslash and opens the rest read-only; a returned key means it
    ''' exists, and Using disposes it. The prefix test is case-sensitive, and any other hive name
    ''' returns False without touching the registry.
    ''' </summary>
    Friend Function KeyExists(ByVal registryKey As String) As Boolean
        If registryKey.StartsWith("HKEY_CURRENT_USER") Then
            Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(registryKey.Substring("HKEY_CURRENT_USER".Length + 1))
                If Not regKey Is Nothing Then
                    Return True
                End If
            End Using
        ElseIf registryKey.StartsWith("HKEY_LOCAL_MACHINE") Then
            Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(registryKey.Substring("HKEY_LOCAL_MACHINE".Length + 1))
                If Not regKey Is Nothing Then
                    Return True
                End If
            End Using
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the subkey for the Tools on local computer or current user.
    ''' </summary>
    Friend Function GetBaseKey(ByVal fromUserRoot As Boolean, ByVal subPath As String, ByVal currentSEVersion As System.Version) As String
        If currentSEVersion Is Nothing Then Return GetBaseKey(fromUserRoot, subPath, 0)
        Return GetBaseKey(fromUserRoot, subPath, currentSEVersion.Major)

    End Function

    Friend Function GetBaseKey(ByVal fromUserRoot As Boolean, ByVal subPath As String, ByVal currentSEVersion As Integer) As String
        ' subPath is joined with a single backslash, so it must be relative with no leading
        ' separator; for example, Options under major 226 becomes the newer base followed by
        ' \Options.
        Dim strBase As String = GetBaseKey(fromUserRoot, currentSEVersion)
        If Not strBase Is Nothing Then
            Return strBase & "\" & subPath
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Gets the installed version of the Tools set-up as registered on Windows regestry.
    ''' </summary>
    <Obsolete("Use GetVersionOfToolsSetup() method.")> _
    Friend Function VersionOfToolsSetup() As System.Version
        Return GetVersionOfToolsSetup(Nothing)
    End Function

    ''' <summary>
    ''' Reads DisplayVersion from the uninstall entry chosen by the same 225 boundary, with Nothing
    ''' also choosing the older entry. When the key is absent, Registry.GetValue returns Nothing, so
    ''' ToString throws and the Catch yields Nothing; a string that is not a version also ends in
    ''' the Catch.
    ''' </summary>
    Friend Function GetVersionOfToolsSetup(ByVal currentSEVersion As System.Version) As System.Version
        Dim strVersion As String = ""
        Try
            If currentSEVersion Is Nothing OrElse currentSEVersion.Major <= 225 Then
                strVersion = Registry.GetValue(REG_VALRETIA_UNINST, REG_VAL_TOOLS_INSTALL_VERSION, "").ToString
                If Not String.IsNullOrEmpty(strVersion) Then
                    Return New System.Version(strVersion)
                Else
                    Return Nothing
                End If
            Else
                strVersion = Registry.GetValue(REG_VAR_UNINST, REG_VAL_TOOLS_INSTALL_VERSION, "").ToString
                If Not String.IsNullOrEmpty(strVersion) Then
                    Return New System.Version(strVersion)
                End If
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads from the base key itself. Registry.GetValue returns defaultValue when the value is
    ''' missing but Nothing when the key is missing; ToString on Nothing throws and the Catch
    ''' substitutes defaultValue, so both cases yield the default.
    ''' </summary>
    Friend Function GetValue(ByVal fromUserRoot As Boolean, ByVal valueName As String, ByVal defaultValue As String, ByVal currentSEVersion As System.Version) As String
        Dim strSubPath As String = ""
        Dim strResult As String = Nothing

        strSubPath = GetBaseKey(fromUserRoot, currentSEVersion)
        Try
            strResult = Registry.GetValue(strSubPath, valueName, defaultValue).ToString
        Catch ex As Exception
            strResult = defaultValue
        End Try

        Return strResult
    End Function

    Friend Function GetSubValue(ByVal fromUserRoot As Boolean, ByVal subPath As String, ByVal valueName As String, ByVal defaultValue As String, ByVal currentSEVersion As System.Version) As String

        Dim strSubPath As String = ""
        Dim strResult As String = Nothing

        strSubPath = GetBaseKey(fromUserRoot, currentSEVersion) & "\" & subPath
        Try
            strResult = Registry.GetValue(strSubPath, valueName, defaultValue).ToString
        Catch ex As Exception
            strResult = defaultValue
        End Try

        Return strResult
    End Function

    ''' <summary>
    ''' Registry.SetValue creates a missing key path and stores a string value; unlike the readers,
    ''' a failed write throws to the caller.
    ''' </summary>
    Friend Sub SetValue(ByVal fromUserRoot As Boolean, ByVal valueName As String, ByVal Value As String, ByVal currentSEVersion As System.Version)
        Registry.SetValue(GetBaseKey(fromUserRoot, currentSEVersion), valueName, Value)
    End Sub

    Friend Sub SetSubValue(ByVal fromUserRoot As Boolean, ByVal subPath As String, ByVal valueName As String, ByVal Value As String, ByVal currentSEVersion As System.Version)
        Registry.SetValue(GetBaseKey(fromUserRoot, currentSEVersion) & "\" & subPath, valueName, Value)
    End Sub


#End Region


End Module
