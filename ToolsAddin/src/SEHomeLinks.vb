' Reads and writes the Solid Edge start-page links that are stored per user under
' HKEY_CURRENT_USER, in a key for each version that SERegistryPath builds. ReportUserLinks logs
' the links already defined. AddOurHomeUserLink picks a localized home URL, makes sure the
' StartupPage\CurrentLinks key exists, removes the deprecated value names and then writes the
' link. Each public method assigns the module logger on entry, so they can be called in any order.
Imports VALRETIA.Reporting
Imports VALRETIA.Common
Imports VALRETIA.Framework.ToolHelp
Imports Microsoft.Win32
Imports VALRETIA.Framework.Text
Imports System.Runtime.InteropServices

Module SEHomeLinks
    Private Const REG_KEY_SE_BASE As String = "Software\Siemens\Solid Edge"
    Private Const REG_KEY_VERSION As String = "Version {0}"
    Private _Logger As log4net.ILog
    ''' <summary>
    ''' Value names that AddOurHomeUserLink deletes from CurrentLinks before it writes the current
    ''' link.
    ''' </summary>
    Private DeprecatedKeys As New List(Of String)({"VALRETIA CAD-Systeme", "VALRETIA CAD-Systeme1"})


    ''' <summary>
    ''' The the startup links that SE already shows the user.
    ''' </summary>
    ''' <param name="CurrentSEVersion">The version of Solid Edge.</param>
    ''' <remarks></remarks>
    Public Sub ReportUserLinks(ByVal CurrentSEVersion As String)
        _Logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
        Dim oKeyName As String = SERegistryPath(CurrentSEVersion)

        With Microsoft.Win32.Registry.CurrentUser.OpenSubKey(oKeyName & "\StartupPage\CurrentLinks")
            ' Logs the value count first and then each value's data, one line per value.
            _Logger.Info(String.Format("Defined Startup Links ({0})", .ValueCount))

            For Each oKey As String In .GetValueNames
                _Logger.Info(.GetValue(oKey).ToString)
            Next

            .Close()
        End With
    End Sub

    ''' <summary>
    ''' Add URL of home page to user link in SE defined home layout.
    ''' </summary>
    ''' <param name="CurrentSEVersion"></param>
    ''' <param name="BaseURL"></param>
    ''' <param name="myNLS"></param>
    ''' <remarks></remarks>
    Public Sub AddOurHomeUserLink(ByVal CurrentSEVersion As String, ByVal BaseURL As String, ByVal myNLS As VALRETIA.Framework.Text.NLS)
        _Logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
        ' The first translated entry that starts with BaseURL wins. If none matches, oHomeUrl
        ' stays empty and nothing is written at the end, but deprecated values are still removed.
        Dim LinkList As List(Of String) = myNLS.TranslateList("ToolsAddin", "CompanyHomeURL")
        Dim oHomeUrl As String = ""
        For Each oLink As String In LinkList
            If oLink.StartsWith(BaseURL) Then
                oHomeUrl = oLink
                Exit For
            End If
        Next

        'write our link to SE registry
        Try
            Dim oKeyName As String = SERegistryPath(CurrentSEVersion)
            Dim oRegKey As RegistryKey
            oRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(oKeyName & "\StartupPage\CurrentLinks", True)
            ' The key is missing, so StartupPage and CurrentLinks are created one level at a time
            ' under the version key. The path is then reopened writable so that the code below has
            ' a writable handle.
            If oRegKey Is Nothing Then
                Dim RKey As RegistryKey
                Dim SKey As RegistryKey
                RKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(oKeyName, True)
                SKey = RKey.OpenSubKey("StartupPage", True)
                If SKey Is Nothing Then
                    SKey = RKey.CreateSubKey("StartupPage", RegistryKeyPermissionCheck.ReadWriteSubTree)
                End If
                Dim CL As RegistryKey
                CL = SKey.OpenSubKey("CurrentLinks")
                If CL Is Nothing Then
                    CL = SKey.CreateSubKey("CurrentLinks")
                End If
                CL.Close()
                SKey.Close()
                RKey.Close()
                oRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(oKeyName & "\StartupPage\CurrentLinks", True)
            End If

            Dim delete_loop As Boolean
            ' Each pass deletes at most one deprecated value and then starts over; the loop ends
            ' when a full pass deletes nothing.
            Do
                delete_loop = False
                For Each oKey As String In oRegKey.GetValueNames
                    If DeprecatedKeys.Contains(oKey) Then
                        oRegKey.DeleteValue(oKey)
                        delete_loop = True
                        Exit For 'as long as the list changes reenter the while
                    End If
                Next
            Loop While delete_loop

            Dim oKeyText As String

            ' The value name is the localized link caption, and the value data is the URL.
            oKeyText = myNLS.NLTranslate("ToolsAddin", "CompanyInfoLink")
            If oHomeUrl <> String.Empty Then oRegKey.SetValue(oKeyText, oHomeUrl)

            oRegKey.Close()

        Catch ex As Exception
            ' Registry failures are only logged; the caller never sees an exception.
            _Logger.ErrorFormat("Error add home link: {0}", ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' For example, version "100" gives "Software\Siemens\Solid Edge\Version 100".
    ''' </summary>
    Private Function SERegistryPath(ByVal CurrentSEVersion As String)
        Return REG_KEY_SE_BASE & "\" & String.Format(REG_KEY_VERSION, CurrentSEVersion)
    End Function


End Module
