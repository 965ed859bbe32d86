' Builds full registry key paths for the SE tools settings and reads or writes string values under
' them. Every path comes from the integer GetBaseKey overload, which picks HKEY_CURRENT_USER or
' HKEY_LOCAL_MACHINE and one of two tools base subkeys by SE major version. The Version and
' subPath overloads all funnel into it. GetValue, GetSubValue, SetValue and SetSubValue hand those
' paths to Registry.GetValue and Registry.SetValue, and the reads fall back to a default on any
' error. GetVersionOfToolsSetup reads the installed tools version from one of two uninstall
' entries, chosen by the same 225 threshold.
Imports Microsoft.Win32

Module ToolRegistryHelper

    ''' <summary>
    ''' Base subkey for SE majors up to 225 and for an unknown version (0); the next constant is
    ''' used for majors above 225.
    ''' </summary>
    Private Const REG_KEY_TOOLS_VALRETIA_BASE As String = "Software\VALRETIA\SE Tools"
    Private Const REG_KEY_TOOLS_VAR_BASE As String = "Software\TeldaVio\SE Tools"
    ''' <summary>
    ''' Uninstall entry whose DisplayVersion is read when the SE major is 225 or lower or unknown;
    ''' the next one covers higher majors.
    ''' </summary>
    Private Const REG_VALRETIA_UNINST As String = "HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Uninstall\VALRETIA_SE Tools"
    Private Const REG_VAR_UNINST As String = "HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Uninstall\TeldaVio_SE Tools"
    Private Const REG_VAL_TOOLS_INSTALL_VERSION As String = "DisplayVersion"

    ''' <summary>
    ''' Always returns the base for majors up to 225 whatever the version; GetBaseKey chooses the
    ''' base by version instead.
    ''' </summary>
    <Obsolete>
    Friend Function BaseKey(ByVal fromUserRoot As Boolean) As String
        ' returns base key of VALRETIA SE tools
        Dim RootKey As String

        If fromUserRoot Then
            RootKey = "HKEY_CURRENT_USER"
        Else
            RootKey = "HKEY_LOCAL_MACHINE"
        End If
        Return RootKey + "\" + REG_KEY_TOOLS_VALRETIA_BASE
    End Function

    ''' <summary>
    ''' Appends a "Version N" subkey to the path from the first overload.
    ''' </summary>
    <Obsolete>
    Friend Function BaseKey(ByVal fromUserRoot As Boolean,
                            ByVal currentSEVersion As String) As String
        ' returns base key of VALRETIA SE tools
        If currentSEVersion <= 0 Then
            Throw New ArgumentOutOfRangeException
        End If
        Return BaseKey(fromUserRoot) + "\" +
               String.Format("Version {0}", currentSEVersion)
    End Function

    Friend Function GetBaseKey(ByVal fromUserRoot As Boolean,
                               currentSEVersion As Version) As String
        ' A missing version maps to 0, which falls under the 225 threshold and so selects the base
        ' for majors up to 225.
        If currentSEVersion Is Nothing Then
            Return GetBaseKey(fromUserRoot, 0)
        Else
            Return GetBaseKey(fromUserRoot, currentSEVersion.Major)
        End If
    End Function

    Friend Function GetBaseKey(ByVal fromUserRoot As Boolean,
                               currentSEVersion As Integer) As String

        ' returns base key of VALRETIA SE tools
        If currentSEVersion < 0 Then
            Throw New ArgumentOutOfRangeException
        End If

        Dim RootKey As String
        Dim RegKeyToolsBase As String = ""
        ' Tools subkey messes up for double registration of the VALRETIA and VAR tools
        ' it is decided to assume that for SE version <= 225 only the VALRETIA tools are installed
        RegKeyToolsBase = REG_KEY_TOOLS_VAR_BASE
        ' The threshold is inclusive: fromUserRoot True with 225 gives HKEY_CURRENT_USER plus the
        ' first base, while 226 gives the second base.
        If currentSEVersion <= 225 Then
            RegKeyToolsBase = REG_KEY_TOOLS_VALRETIA_BASE
        End If
        If fromUserRoot Then
            RootKey = "HKEY_CURRENT_USER" + "\" + RegKeyToolsBase
        Else
            RootKey = "HKEY_LOCAL_MACHINE" + "\" + RegKeyToolsBase
        End If
        Return RootKey

    End Function

    ''' <summary>
    ''' Maps the textual root prefix to the matching Registry hive, opens the rest of the path
    ''' read-only and reports whether it opened; the Using block disposes the opened key. A path
    ''' under any other root returns False.
    ''' </summary>
    Friend Function KeyExists(ByVal registryKey As String) As Boolean

        If registryKey.StartsWith("HKEY_CURRENT_USER") Then
            Using testKey As Microsoft.Win32.RegistryKey =
                Microsoft.Win32.Registry.CurrentUser.OpenSubKey(registryKey.Substring("HKEY_CURRENT_USER".Length + 1))

                If testKey IsNot Nothing Then
                    Return True
                End If
            End Using

        ElseIf registryKey.StartsWith("HKEY_LOCAL_MACHINE") Then
            Using testKey As Microsoft.Win32.RegistryKey =
                Microsoft.Win32.Registry.LocalMachine.OpenSubKey(registryKey.Substring("HKEY_LOCAL_MACHINE".Length + 1))

                If testKey IsNot Nothing Then
                    Return True
                End If
            End Using
        End If

        Return False

    End Function

    Friend Function GetBaseKey(ByVal fromUserRoot As Boolean,
                               ByVal subPath As String,
                               currentSEVersion As Version) As String
        If currentSEVersion Is Nothing Then
            Return GetBaseKey(fromUserRoot, subPath, 0)
        Else
            Return GetBaseKey(fromUserRoot, subPath, currentSEVersion.Major)
        End If
    End Function

    ''' <summary>
    ''' Joins the version's base path and subPath with a backslash; major 226 with "Version 226"
    ''' gives the HKEY_LOCAL_MACHINE or HKEY_CURRENT_USER path ending in \Version 226.
    ''' </summary>
    Friend Function GetBaseKey(ByVal fromUserRoot As Boolean,
                               ByVal subPath As String,
                               currentSEVersion As Integer) As String

        Dim root As String = GetBaseKey(fromUserRoot, currentSEVersion)
        If root IsNot Nothing Then
            Return root + "\" + subPath
        Else
            Return Nothing
        End If

    End Function

    <Obsolete("Use GetVersionOfToolsSetup() method.")>
    Friend Function VersionOfToolsSetup() As Version
        Return GetVersionOfToolsSetup(Nothing)
    End Function

    Friend Function GetVersionOfToolsSetup(currentSEVersion As Version) As Version
        ' returns version of VALRETIA SE tools installation or null if not found
        Dim toolsVersion As String = ""
        Dim result As Version

        Try
            ' The same split as GetBaseKey, so the uninstall entry matches the settings base that
            ' is in use.
            If currentSEVersion Is Nothing OrElse currentSEVersion.Major <= 225 Then
                ' Registry.GetValue returns Nothing when the uninstall key is absent, so ToString
                ' throws and the Catch leaves result as Nothing. An absent value yields "" and
                ' returns Nothing directly. A string that is not a valid version makes New Version
                ' throw, with the same Nothing outcome.
                toolsVersion = Registry.GetValue(REG_VALRETIA_UNINST, REG_VAL_TOOLS_INSTALL_VERSION, "").ToString
                If Not String.IsNullOrEmpty(toolsVersion) Then
                    result = New Version(toolsVersion)
                Else
                    Return Nothing
                End If
            Else
                toolsVersion = Registry.GetValue(REG_VAR_UNINST, REG_VAL_TOOLS_INSTALL_VERSION, "").ToString
                If Not String.IsNullOrEmpty(toolsVersion) Then
                    result = New Version(toolsVersion)
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
        End Try

        Return result

    End Function

    ''' <summary>
    ''' A missing key makes Registry.GetValue return Nothing, and its ToString throws. The Catch
    ''' therefore returns defaultValue for that case as well as for access errors.
    ''' </summary>
    Friend Function GetValue(ByVal fromUserRoot As Boolean,
                             ByVal valueName As String,
                             ByVal defaultValue As String,
                             currentSEVersion As Version) As String

        Dim RegKey As String = ""
        Dim Value As String = Nothing

        RegKey = GetBaseKey(fromUserRoot, currentSEVersion)

        Try
            Value = Registry.GetValue(RegKey, valueName, defaultValue).ToString
        Catch ex As Exception
            Value = defaultValue
        End Try

        Return Value

    End Function

    ''' <summary>
    ''' Works like GetValue, but reads one subPath level below the base key.
    ''' </summary>
    Friend Function GetSubValue(ByVal fromUserRoot As Boolean,
                                ByVal subPath As String,
                                ByVal valueName As String,
                                ByVal defaultValue As String,
                                currentSEVersion As Version) As String

        Dim RegKey As String = ""
        Dim Value As String = Nothing

        RegKey = GetBaseKey(fromUserRoot, currentSEVersion) + "\" + subPath

        Try
            Value = Registry.GetValue(RegKey, valueName, defaultValue).ToString
        Catch ex As Exception
            Value = defaultValue
        End Try

        Return Value

    End Function

    ''' <summary>
    ''' Registry.SetValue creates the key when it does not exist. Unlike the reads, write errors
    ''' such as denied access under HKEY_LOCAL_MACHINE reach the caller.
    ''' </summary>
    Friend Sub SetValue(ByVal fromUserRoot As Boolean,
                        ByVal valueName As String,
                        ByVal Value As String,
                        currentSEVersion As Version)

        Registry.SetValue(GetBaseKey(fromUserRoot, currentSEVersion), valueName, Value)

    End Sub

    Friend Sub SetSubValue(ByVal fromUserRoot As Boolean,
                           ByVal subPath As String,
                           ByVal valueName As String,
                           ByVal Value As String,
                           currentSEVersion As Version)

        Registry.SetValue(GetBaseKey(fromUserRoot, currentSEVersion) + "\" + subPath, valueName, Value)

    End Sub

End Module
