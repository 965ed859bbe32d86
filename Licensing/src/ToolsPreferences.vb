' Exposes the tools' stored preferences as properties, each mapped to one registry value under the
' base key that ToolRegistryHelper derives from CurrentSEVersion. User-scoped settings live under
' HKEY_CURRENT_USER and shared ones under HKEY_LOCAL_MACHINE, some in a "Version N" subkey. The
' HideNewVersionMessage value is used in two ways: machine-wide as "1" or "0", and per user as the
' tools version for which the message was dismissed.
Imports Microsoft.Win32

Module ToolsPreferences

    ''' <summary>
    ''' Per-version subkey name, for example "Version 224" for major 224.
    ''' </summary>
    Private Const REG_KEY_TOOLS_VERSION_PATTERN As String = "Version {0}"

    Private Const REG_VAL_Base_URLS As String = "BaseURLs"
    Private Const REG_VAL_NO_VERS_MESSAGE As String = "HideNewVersionMessage"
    Private Const REG_VAL_STD_CULTURE As String = "DefaultCulture"
    Private Const REG_VAL_GLOB_PREF_PATH As String = "GlobalPreferencesPath"
    Private Const REG_VAL_GLOB_OFFLINE As String = "GlobalsOffline"
    Private Const REG_VAL_GLOB_SYNC_Date As String = "GlobalsLastSyncDate"
    Private Const REG_VAL_CUSTOM_HELP_URL As String = "HelpURL"

    ''' <summary>
    ''' Must be set before use: the subkey properties read its Major and throw on Nothing, while the
    ''' base-key members treat Nothing as major 0.
    ''' </summary>
    Friend Property CurrentSEVersion As Version

    ''' <summary>
    ''' Read-only machine-wide value; "" when the key or value is absent.
    ''' </summary>
    Friend ReadOnly Property BaseURLS As String
        Get
            Return ToolRegistryHelper.GetValue(False, REG_VAL_Base_URLS, "", CurrentSEVersion)
        End Get
    End Property

    ''' <summary>
    ''' Read from HKEY_LOCAL_MACHINE under the base key plus "Version N"; major 226 reads
    ''' ...\Version 226 under the base for majors above 225.
    ''' </summary>
    Friend ReadOnly Property HelpURLUserOverride As String
        Get
            Return ToolRegistryHelper.GetSubValue(False,
                                                  String.Format(REG_KEY_TOOLS_VERSION_PATTERN, CurrentSEVersion.Major),
                                                  REG_VAL_CUSTOM_HELP_URL,
                                                  "",
                                                  CurrentSEVersion)
        End Get
    End Property

    ''' <summary>
    ''' Stored per user directly under the base key; the setter creates the key if needed and lets
    ''' write errors propagate.
    ''' </summary>
    Friend Property SavedCulture As String
        Get
            Return ToolRegistryHelper.GetValue(True, REG_VAL_STD_CULTURE, "", CurrentSEVersion)
        End Get
        Set(value As String)
            ToolRegistryHelper.SetValue(True, REG_VAL_STD_CULTURE, value, CurrentSEVersion)
        End Set
    End Property

    Friend Property GlobalPreferencesPath As String
        Get
            Return ToolRegistryHelper.GetSubValue(False,
                                                  String.Format(REG_KEY_TOOLS_VERSION_PATTERN, CurrentSEVersion.Major),
                                                  REG_VAL_GLOB_PREF_PATH,
                                                  "",
                                                  CurrentSEVersion)
        End Get
        Set(value As String)
            ToolRegistryHelper.SetSubValue(False,
                                           String.Format(REG_KEY_TOOLS_VERSION_PATTERN, CurrentSEVersion.Major),
                                           REG_VAL_GLOB_PREF_PATH,
                                           value,
                                           CurrentSEVersion)
        End Set
    End Property

    ''' <summary>
    ''' Stored as the text "True" or "False"; any stored text that Boolean.TryParse rejects reads as
    ''' False, and so does a missing value.
    ''' </summary>
    Friend Property GlobalPrefsOffline As Boolean
        Get
            Dim OfflineString As String
            Dim OfflineValue As Boolean

            OfflineString = ToolRegistryHelper.GetSubValue(True,
                                                           String.Format(REG_KEY_TOOLS_VERSION_PATTERN, CurrentSEVersion.Major),
                                                           REG_VAL_GLOB_OFFLINE,
                                                           "False",
                                                           CurrentSEVersion)
            Boolean.TryParse(OfflineString, OfflineValue)
            Return OfflineValue

        End Get
        Set(value As Boolean)
            ToolRegistryHelper.SetSubValue(True,
                                           String.Format(REG_KEY_TOOLS_VERSION_PATTERN, CurrentSEVersion.Major),
                                           REG_VAL_GLOB_OFFLINE,
                                           value.ToString,
                                           CurrentSEVersion)
        End Set
    End Property

    ''' <summary>
    ''' Kept as raw text per user; no date parsing or validation happens here.
    ''' </summary>
    Friend Property GlobalSyncDate As String
        Get
            Return ToolRegistryHelper.GetSubValue(True,
                                                  String.Format(REG_KEY_TOOLS_VERSION_PATTERN, CurrentSEVersion.Major),
                                                  REG_VAL_GLOB_SYNC_Date,
                                                  "",
                                                  CurrentSEVersion)
        End Get
        Set(value As String)
            ToolRegistryHelper.SetSubValue(True,
                                           String.Format(REG_KEY_TOOLS_VERSION_PATTERN, CurrentSEVersion.Major),
                                           REG_VAL_GLOB_SYNC_Date,
                                           value,
                                           CurrentSEVersion)
        End Set
    End Property

    Friend Function IsVersionMessageHidden() As Boolean
        ' default: no message overrride
        Dim result As String

        result = ToolRegistryHelper.GetValue(False, REG_VAL_NO_VERS_MESSAGE, "0", CurrentSEVersion)
        ' Only the exact string "1" hides the message; a missing value defaults to "0" and shows
        ' it.
        Return (result = "1")

    End Function

    ''' <summary>
    ''' Hidden only when the user value parses as a version equal to the installed tools version, so
    ''' a new tools version shows the message again. The default "0" and the "" written on reset
    ''' both fail Version.Parse, which needs at least two parts, and give False, as does any
    ''' registry error. If no tools version is found, CompareTo(Nothing) returns 1 and the result is
    ''' also False.
    ''' </summary>
    Friend Function IsUserVersionMessageHidden() As Boolean

        Dim UserVersionString As String
        Dim UserVersion As System.Version
        Dim CurrentToolsVersion As Version

        ' Only with Solid Edge version >225 for new versions with both, release and compile version
        CurrentToolsVersion = ToolRegistryHelper.GetVersionOfToolsSetup(CurrentSEVersion)

        Try
            UserVersionString = Registry.GetValue(ToolRegistryHelper.GetBaseKey(True, CurrentSEVersion),
                                                  REG_VAL_NO_VERS_MESSAGE,
                                                  "0").ToString
            UserVersion = System.Version.Parse(UserVersionString)

            Return UserVersion.CompareTo(CurrentToolsVersion) = 0

        Catch ex As Exception
        End Try

        Return False

    End Function

    ''' <summary>
    ''' When no tools version is found, ToString on Nothing throws and the Catch leaves the stored
    ''' value unchanged. IsUserVersionMessageHidden compares against the version written here.
    ''' </summary>
    Friend Sub ChangeUserVersionMessageHidden(ShowMessage As Boolean)
        ' stores the tools version in the registry
        ' clears the registry entry when ShowMessage = true
        ' no admin access rights are necessary when setup has been installed by normal user!

        Dim RegBaseKey As String
        Dim RegVersionOfToolsSetup As Version
        Dim ToolVersion As String
        Dim HideNewVersionMessage As String = REG_VAL_NO_VERS_MESSAGE

        RegBaseKey = ToolRegistryHelper.GetBaseKey(True, CurrentSEVersion)

        ' Only with Solid Edge version >225 for new versions with both, release and compile version
        RegVersionOfToolsSetup = ToolRegistryHelper.GetVersionOfToolsSetup(CurrentSEVersion)

        Try
            If ShowMessage Then
                Registry.SetValue(RegBaseKey, HideNewVersionMessage, "")
            Else
                ToolVersion = RegVersionOfToolsSetup.ToString
                Registry.SetValue(RegBaseKey, HideNewVersionMessage, ToolVersion)
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Writes the machine-wide "1" or "0" that IsVersionMessageHidden reads. A failed write, for
    ''' instance for lack of access rights to HKEY_LOCAL_MACHINE, is silently dropped.
    ''' </summary>
    Friend Sub ChangeVersionMessageHidden(ShowMessage As Boolean)
        Dim RegBaseKey As String
        Dim HideNewVersionMessage As String = REG_VAL_NO_VERS_MESSAGE
        Dim MessageValue As String

        RegBaseKey = ToolRegistryHelper.GetBaseKey(False, CurrentSEVersion)
        If ShowMessage Then
            MessageValue = "0"
        Else
            MessageValue = "1"
        End If
        Try
            Registry.SetValue(RegBaseKey, HideNewVersionMessage, MessageValue)
        Catch ex As Exception
        End Try

    End Sub

End Module
