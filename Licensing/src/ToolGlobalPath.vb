' Works out which folder the tool reads its shared preferences from, and keeps a local copy so
' that a network folder can still be used while it is unreachable. The constructor and
' SaveGlobalPath both run CalculateGlobalPathInfo. That method resets every field, builds the
' default folder under the given base path, reads the user's saved choice from ToolsPreferences,
' and picks either the saved or the default folder. For a network folder, a fixed folder under
' ApplicationData holds the copy: a reachable folder's xml, csv and language files are copied
' there and used, while a missing one falls back to the last copy and counts the hours since the
' last sync. Results are exposed through read-only properties and the ToolsPreferences sync
' fields, and Report writes them to the log.
Option Strict On
Option Explicit On
Option Infer Off

Imports VALRETIA
Imports System.IO

Friend Class ToolGlobalPath
    ''' <summary>
    ''' tool's private configuration directory is subpath to ApplicationData folder
    ''' </summary>
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "TeldaVio\SE_Tools"
    ''' <summary>
    ''' Folder under the private config path that holds the local copy of network preferences.
    ''' </summary>
    Private Const PRIVATE_CONFIG_OFFLINE_SUB_PATH As String = "Offline"
    Private _Logger As log4net.ILog = log4net.LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' Kept so that SaveGlobalPath can recalculate with the same version value the constructor
    ''' received.
    ''' </summary>
    Private _SolidEdgeMainVerson As Integer
    ''' <summary>
    ''' Only switches on per-file debug logging in CopyFiles.
    ''' </summary>
    Private _TestMode As Boolean
    Private _PreferencesPath As String
    Private _DefaultPreferencesPath As String
    Private _SavedPreferencesPath As String
    Private _PathExists As Boolean
    ''' <summary>
    ''' True when the default folder is chosen and exists, either because nothing was saved or
    ''' because a saved local folder is missing.
    ''' </summary>
    Private _PathChangedToDefault As Boolean
    Private _PathIsOnNetwork As Boolean
    Private _OfflinePath As String
    ''' <summary>
    ''' True only when a missing network folder was replaced by the local copy from an earlier sync.
    ''' </summary>
    Private _PathIsOffline As Boolean
    ''' <summary>
    ''' Whole hours since the last recorded sync, set by SetOfflineMode; it stays 0 when online.
    ''' </summary>
    Private _OfflineHours As Integer

    Public Sub New(basePath As String, seMainVersion As Integer, testMode As Boolean)
        _SolidEdgeMainVerson = seMainVersion
        _TestMode = testMode
        ClearPaths()
        CalculateGlobalPathInfo(basePath, seMainVersion)
    End Sub

    Public ReadOnly Property PreferencesPath() As String
        Get
            Return _PreferencesPath
        End Get
    End Property

    Public ReadOnly Property DefaultPreferencesPath() As String
        Get
            Return _DefaultPreferencesPath
        End Get
    End Property

    Public ReadOnly Property SavedPreferencesPath() As String
        Get
            Return _SavedPreferencesPath
        End Get
    End Property

    Public ReadOnly Property PathExists() As Boolean
        Get
            Return _PathExists
        End Get
    End Property

    Public ReadOnly Property PathChangedToDefault() As Boolean
        Get
            Return _PathChangedToDefault
        End Get
    End Property

    Public ReadOnly Property PathIsOnNetwork() As Boolean
        Get
            Return _PathIsOnNetwork
        End Get
    End Property

    Public ReadOnly Property OfflinePath() As String
        Get
            Return _OfflinePath
        End Get
    End Property

    Public ReadOnly Property PathIsOffline() As Boolean
        Get
            Return _PathIsOffline
        End Get
    End Property

    Public ReadOnly Property OfflineHours() As Integer
        Get
            Return _OfflineHours
        End Get
    End Property

    Private Sub ClearPaths()
        _PreferencesPath = ""
        _DefaultPreferencesPath = ""
        _SavedPreferencesPath = ""
        _PathExists = False
        _PathChangedToDefault = False
        _PathIsOnNetwork = False
        _OfflinePath = ""
        _PathIsOffline = False
        _OfflineHours = 0
    End Sub
    ''' <summary>
    ''' Calculate all path when instance of class was created
    ''' </summary>
    ''' <param name="startPath"></param>
    ''' <param name="seMainVersion"></param>
    Friend Sub CalculateGlobalPathInfo(ByVal startPath As String, ByVal seMainVersion As Integer)
        Dim globalPath As String
        globalPath = startPath
        ClearPaths()
        ' get global preferences path
        _DefaultPreferencesPath = Path.Combine(globalPath, "Preferences")
        ' Also sets _PathIsOnNetwork, which the next three steps read, so this call must come
        ' first.
        _SavedPreferencesPath = CStr(GetSavedGlobalPath(seMainVersion, _PathIsOnNetwork))
        ' A missing network folder is returned as is, rather than replaced by the default, so that
        ' offline handling can take over below.
        _PreferencesPath = CStr(GetSavedOrDefaultPath(SavedPreferencesPath, DefaultPreferencesPath, _PathIsOnNetwork, _PathExists, _PathChangedToDefault))

        ' get global preference offline path
        _OfflinePath = CStr(GetGlobalOfflinePath(_PathIsOnNetwork))
        ' The offline path is empty unless the folder is on the network, so local paths pass
        ' through unchanged; for a network folder the result can be the local copy, or empty when
        ' no sync was ever recorded, which also leaves _PathExists False.
        _PreferencesPath = PrepareOfflineMode(_PreferencesPath, _PathIsOnNetwork, _OfflinePath, _PathExists, _PathIsOffline)
    End Sub
    ''' <summary>
    ''' Save to use new global path and save it in windows registry.
    ''' </summary>
    ''' <param name="NewGlobalPath">New global path used by tool</param>
    ''' <param name="toolPath"> current tool path</param>
    ''' <returns></returns>
    Friend Function SaveGlobalPath(ByVal NewGlobalPath As String, ByVal toolPath As String) As Boolean
        Dim result As Boolean = False
        Try
            ' An empty value clears the saved choice, so the recalculation falls back to the
            ' default folder.
            If NewGlobalPath = "" Then
                ToolsPreferences.GlobalPreferencesPath = NewGlobalPath
            Else
                ' The value is stored after NetworkHelper.GetUNCPath, so the saved text is what
                ' IsNetworkPath later tests.
                NewGlobalPath = NetworkHelper.GetUNCPath(NewGlobalPath)
                ToolsPreferences.GlobalPreferencesPath = NewGlobalPath
            End If
            ' The path info is recalculated at once. Any exception is swallowed and the function
            ' returns False.
            ' The default path lies beside the Tools folder, as for the constructor (SEAddinTools).
            If Path.GetFileName(toolPath).ToLower() = "tools" Then toolPath = Directory.GetParent(toolPath).FullName
            ' Recalculating can copy files into the local folder when the new path is a reachable
            ' network folder.
            CalculateGlobalPathInfo(toolPath, _SolidEdgeMainVerson)
            result = True
        Catch ex As Exception
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Returns the saved folder, or an empty string when none is saved, and flags through
    ''' isPathOnNetwork whether it is a network path.
    ''' </summary>
    Private Function GetSavedGlobalPath(ByVal seMainVersion As Integer, ByRef isPathOnNetwork As Boolean) As Object
        Dim rootPath As String = ""

        isPathOnNetwork = False

        ' Get location the user chooses.
        rootPath = ToolsPreferences.GlobalPreferencesPath
        If rootPath = "" Then
            Return ""
        End If

        ' Is UNC path
        isPathOnNetwork = NetworkHelper.IsNetworkPath(rootPath)

        Return rootPath
    End Function
    ''' <summary>
    ''' Get the path in this order
    '''  If savedPath not empty.
    '''     If savedPath exists
    '''         return savedPath
    '''     Else path not exist
    '''         if path is on network 
    '''             return savedPath
    '''         else
    '''             if default path exists
    '''                  user default path
    '''             else
    '''                 create default path 
    ''' </summary>
    ''' <param name="savedPath"></param>
    ''' <param name="defaultPath"></param>
    ''' <param name="isNetworkPath"></param>
    ''' <param name="pathExists"></param>
    ''' <param name="isFallbackToDefault"></param>
    ''' <returns></returns>
    Private Function GetSavedOrDefaultPath(ByVal savedPath As String, ByVal defaultPath As String, ByVal isNetworkPath As Boolean, ByRef pathExists As Boolean,
        ByRef isFallbackToDefault As Boolean) As Object
        ' Traced cases: an empty saved path returns the default; a missing saved C:\P returns the
        ' default; a missing saved network folder returns the saved folder with pathExists False.
        pathExists = False
        isFallbackToDefault = False
        If savedPath = "" Then
            pathExists = Directory.Exists(defaultPath)
            If pathExists Then isFallbackToDefault = True
            Return defaultPath
        End If
        pathExists = Directory.Exists(savedPath)
        ' A network folder may only be unreachable, so it is kept and PrepareOfflineMode decides
        ' whether the local copy stands in.
        If isNetworkPath And Not pathExists Then
            Return savedPath
        End If
        If Not pathExists Then
            pathExists = Directory.Exists(defaultPath)
            If pathExists Then isFallbackToDefault = True
            Return defaultPath
        End If
        Return savedPath
    End Function
    ''' <summary>
    ''' Non-empty only for network folders, and then always the same folder under ApplicationData,
    ''' whichever network location is saved.
    ''' </summary>
    Private Function GetGlobalOfflinePath(ByVal globalPathOnNetwork As Boolean) As Object
        Dim globalOfflinePath As String = ""

        If globalPathOnNetwork Then
            globalOfflinePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            globalOfflinePath = Path.Combine(globalOfflinePath, PRIVATE_CONFIG_FILE_SUB_PATH, PRIVATE_CONFIG_OFFLINE_SUB_PATH)
        End If
        Return globalOfflinePath
    End Function
    Private Function PrepareOfflineMode(ByVal globalPath As String, ByVal isNetworkPath As Boolean, ByVal offlinePath As String,
                            ByRef globalPathExists As Boolean, ByRef isOffline As Boolean) As String
        Dim path As String = globalPath
        isOffline = False
        ' For a missing network folder the local copy is used only if a sync date exists;
        ' globalPathExists is then set True so that callers treat the copy as present.
        If Not globalPathExists And isNetworkPath Then
            'Global path missing, Offline mode
            If Not String.IsNullOrEmpty(offlinePath) Then
                path = SetOfflineMode(globalPath, offlinePath)
                isOffline = (path <> "")
                globalPathExists = isOffline
            Else
                ' Use local default path
                path = ""
            End If
            Return path
        End If
        ' Global path exist or is not a network path
        If Not String.IsNullOrEmpty(offlinePath) Then
            ' Prepare offline path
            If Not System.IO.Directory.Exists(offlinePath) Then
                ' Created first because SetOnlineMode returns the network folder unchanged if this
                ' folder is absent.
                System.IO.Directory.CreateDirectory(offlinePath)
            End If
            ' On full success the local copy becomes the preferences path, even though the network
            ' folder is reachable.
            path = SetOnlineMode(globalPath, offlinePath)
        Else
            ' No offline Mode
            ClearOnlineStatus()
            isOffline = False
            path = globalPath
        End If
        Return path
    End Function
    Private Function SetOnlineMode(ByVal globalPath As String, ByVal offlinePath As String) As String
        Dim files As IO.FileInfo()
        Dim path As String = offlinePath
        Dim copySuccess As Boolean = True
        Dim filesCopied As Integer = 0
        Dim langPath As String
        Dim langOfflinePath As String

        _Logger.Info("Global preferences are Online, copy preferences to offline path")
        If Not Directory.Exists(offlinePath) Then
            _Logger.Warn(String.Format("Offline path not found {0}", offlinePath))
            Return globalPath
        End If

        _Logger.Debug(String.Format("Copy file from {0}", globalPath))
        ' Set global file information for files in the directory.  
        files = New DirectoryInfo(globalPath).GetFiles("*.xml")
        copySuccess = CopyFiles(offlinePath, filesCopied, files)

        ' Set global file information for files in the directory.  
        files = New DirectoryInfo(globalPath).GetFiles("*.csv")
        ' VB And does not short-circuit, so CopyFiles still runs after an earlier failure and
        ' copies what it can.
        copySuccess = copySuccess And CopyFiles(offlinePath, filesCopied, files)

        langPath = IO.Path.Combine(globalPath, "Languages")
        _Logger.Debug(String.Format("Copy file from {0}", langPath))
        langOfflinePath = IO.Path.Combine(offlinePath, "Languages")
        If Directory.Exists(langPath) Then
            If Not Directory.Exists(langOfflinePath) Then
                Directory.CreateDirectory(langOfflinePath)
            End If
            files = New DirectoryInfo(langPath).GetFiles("*.txt")
            copySuccess = copySuccess And CopyFiles(langOfflinePath, filesCopied, files)
        End If
        ' Set online status
        If copySuccess Then
            ' The sync date is stored as local-time text; SetOfflineMode parses it back to measure
            ' the hours offline.
            ToolsPreferences.GlobalSyncDate = Now().ToString
            ToolsPreferences.GlobalPrefsOffline = False
            _Logger.InfoFormat("{0} global preference files copied", filesCopied.ToString())
        Else
            ' Any failed copy discards the sync date and keeps the network folder, so the partly
            ' copied folder is not offered as an offline copy until a later full sync.
            ClearOnlineStatus()
            path = globalPath
        End If

        Return path
    End Function
    Private Function CopyFiles(ByVal offlinePath As String, ByRef FilesCopied As Integer,
                               ByVal Files As IO.FileInfo()) As Boolean
        Dim success As Boolean = True


        ' Each file is tried on its own: a failure is logged and sets the result to False, but the
        ' loop goes on. FilesCopied counts only successes and keeps adding up across calls.
        For Each file As IO.FileInfo In Files
            Try
                If _TestMode Then _Logger.DebugFormat("Copy {0} to {1}", file.Name, offlinePath)
                file.CopyTo(Path.Combine(offlinePath, file.Name), True)
                ' A copy keeps the source's read-only flag, which would make the overwrite at the
                ' next sync fail, so the flag is cleared.
                RemoveReadOnlyAttribute(Path.Combine(offlinePath, file.Name))
                FilesCopied += 1
            Catch ex As Exception
                _Logger.ErrorFormat("Global preferences Copy Error: {0}", ex.Message)
                success = False
            End Try
        Next

        Return success
    End Function
    Private Function SetOfflineMode(ByVal globalPath As String, ByVal offlinePath As String) As String
        Dim path As String = offlinePath
        Dim syncDate As String = ""
        Dim dateValue As DateTime
        Dim counterHours As TimeSpan
        Dim offlineTime As DateTime
        _OfflineHours = 0
        syncDate = ToolsPreferences.GlobalSyncDate
        ' With no recorded sync there is no copy to rely on, and the empty result makes the caller
        ' treat the path as missing.
        If syncDate = "" Then Return ""
        If Not DateTime.TryParse(syncDate, dateValue) Then
            path = ""
        End If
        ToolsPreferences.GlobalPrefsOffline = True
        'Compute time offline
        offlineTime = Now
        offlineTime = offlineTime.ToUniversalTime

        ' Both times are in UTC so that daylight-saving shifts do not skew the count. Example: a
        ' sync 50 hours ago gives TotalHours 50, _OfflineHours 50 and a log line showing 2 days.
        counterHours = offlineTime.Subtract(dateValue.ToUniversalTime)
        ' CInt rounds to the nearest even number on halves, so 1.5 hours gives 2 and 2.5 hours
        ' also gives 2.
        _OfflineHours = CInt(counterHours.TotalHours)
        ' A negative count means the stored date lies in the future; it is reset to now, so later
        ' runs count from this point.
        If _OfflineHours < 0 Then
            offlineTime = Now
            ToolsPreferences.GlobalSyncDate = offlineTime.ToString
        End If
        _Logger.InfoFormat("Global preferences Offline for {0} days (total {1} hours)", counterHours.Days, counterHours.TotalHours)
        Return path
    End Function

    ''' <summary>
    ''' Remove read only attribut to file in path
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    Private Function RemoveReadOnlyAttribute(ByVal path As String) As Boolean
        ' Returns False instead of throwing when the file cannot be read or changed; CopyFiles
        ' ignores the result.
        Try
            ' Get the file attributes for file
            Dim fileAttributes As System.IO.FileAttributes = System.IO.File.GetAttributes(path)

            ' If read only attribute found, remove it, in a way that preserves other attributes
            fileAttributes = fileAttributes And Not IO.FileAttributes.ReadOnly

            ' Set the updated file attributes
            System.IO.File.SetAttributes(path, fileAttributes)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clearing the sync date is what stops SetOfflineMode from using the local copy later.
    ''' </summary>
    Private Sub ClearOnlineStatus()
        ToolsPreferences.GlobalSyncDate = ""
        ToolsPreferences.GlobalPrefsOffline = False
    End Sub
    ''' <summary>
    ''' Write information on global preferences path in the log
    ''' </summary>
    Friend Sub Report()
        _Logger.InfoFormat("Use global Preferences path='{0}' ", PreferencesPath)
        _Logger.InfoFormat("Saved path: '{0}' ", SavedPreferencesPath)
        ' Example: with the path present and 30 hours offline, the line logged below reads "Global
        ' path exists and is Offline since 30 hours".
        Dim msg As String = CStr(IIf(PathIsOffline, String.Format(" and is Offline since {0} hours", OfflineHours), " and is Online"))
        Dim pathStatus As String = CStr(IIf(PathExists, "exists", "not found"))
        ' When the path is missing the online or offline suffix is dropped, so the line reads
        ' "Global path not found".
        If Not PathExists Then msg = ""
        _Logger.InfoFormat("Global path {0}{1}", pathStatus, msg)
    End Sub

End Class
