' Keeps the tool's settings in one ProgramOptions named "LngSw", configured for a single private
' set and a single global set. The constructor stores the global folder before InitProfiles, so
' the private options are registered and initialized and an existing global file is loaded before
' any property is used. A global file whose version differs from the tool's is dropped, and
' UpgradeGlobalPrefs warns the user. ReadMyUserChanges and SaveMyUserChanges pass user reads and
' saves through to ProgramOptions. SaveToUserUpgradePath writes a separate global file into an
' Upgrade folder under ApplicationData and keeps a backup of any file it replaces.
Imports log4net
Imports VALRETIA.Framework.Config.ProgramOptions
Imports VALRETIA.Framework.Config
Imports VALRETIATool

''' <summary>
''' Wraps ProgramOptions with one private options set under AppData\TeldaVio\SE_Tools and one
''' optional global file in the folder given to the constructor.
''' </summary>
Friend Class MyProgramOptions
    ''' <summary>
    ''' The logger is named after the declaring type.
    ''' </summary>
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Private _Options As ProgramOptions
    Private _PrivateOptions As ToolPrivateOptions
    Private _PrivateCommandBarOptions As ToolCommonCommandBarOptions
    Private _GlobalOptions As ToolGlobalOptions

    'Version error flags
    Private _GlobalPrefFound As Boolean = False
    ''' <summary>
    ''' Is set only when InitializeGlobal returns False. _GlobalPrefFound, by contrast, is true only
    ''' while a global file exists and its version matches the tool's.
    ''' </summary>
    Private _GlobalPrefError As Boolean = False

    'Files paths
    Private _GlobalPath As String

    'private name
    Private Const MY_NAME As String = "LngSw"

    ' Global config file name
    Friend Const GLOBAL_CONFIG_FILE_NAME As String = "LngSw.xml"

    ' Private config file path and name
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "TeldaVio\SE_Tools"
    Private Const PRIVATE_CONFIG_FILE_NAME As String = "LngSw.xml"


    ''' <summary>
    ''' An empty GPath skips global preferences entirely, leaving GlobalConfig as Nothing.
    ''' </summary>
    Public Sub New(GPath As String)
        _Options = New ProgramOptions(MY_NAME)
        ' Set type of options to handle and files names
        _Options.GlobalOptType = ProgramOptions.OptTypeGlobal.Single
        _Options.PrivateOptType = ProgramOptions.OptTypePrivate.Single
        ' Has to be set before InitProfiles, which reads _GlobalPath to build the global file
        ' name.
        GlobalPath = GPath
        InitProfiles()
    End Sub

#Region "Properties"
    Friend Property GlobalPath() As String
        Get
            Return _GlobalPath
        End Get
        Set(ByVal value As String)
            _GlobalPath = value
        End Set
    End Property

    Friend Property PrivateConfig() As ToolPrivateOptions
        Get
            Return _PrivateOptions
        End Get
        Set(ByVal value As ToolPrivateOptions)
            ' The old object is kept so it can be unregistered. When the new value is Nothing, the
            ' field changes but the old object stays registered in _Options.
            Dim bp As ToolPrivateOptions = _PrivateOptions
            ' Change options object
            _PrivateOptions = value
            ' Replace current option internally (by the new one without update)
            If _Options IsNot Nothing And _PrivateOptions IsNot Nothing Then
                _Options.RemovePrivateOption(bp)
                _Options.AddPrivateOption(_PrivateOptions)
            End If
        End Set
    End Property

    Friend Property CommonCommandBarConfig() As ToolCommonCommandBarOptions
        Get
            ' Each read returns a new instance with default values, and the setter ignores what it
            ' is given.
            Return New ToolCommonCommandBarOptions
        End Get
        Set(ByVal value As ToolCommonCommandBarOptions)

        End Set
    End Property

    ''' <summary>
    ''' Is Nothing when no global folder was given or the file did not exist.
    ''' </summary>
    Friend ReadOnly Property GlobalConfig() As ToolGlobalOptions
        Get
            Return _GlobalOptions
        End Get
    End Property

    Friend ReadOnly Property HasGlobalPrefs() As Boolean
        Get
            Return _GlobalPrefFound
        End Get
    End Property

    ''' <summary>
    ''' A read error takes priority, then absence, then an empty string. A version mismatch without
    ''' a read error also clears the found flag, so it reports the file-not-found text with the
    ''' global file name.
    ''' </summary>
    Friend ReadOnly Property GlobalPrefsError() As String
        Get
            If _GlobalPrefError Then
                Return _Options.GlobalError
            ElseIf _GlobalPrefFound = False Then
                Return "File not found: " + vbCrLf + _Options.GlobalFileName
            Else
                Return ""
            End If
        End Get
    End Property

    Friend ReadOnly Property GlobalPrefsFilename() As String
        Get
            Return _Options.GlobalFileName
        End Get
    End Property

    Friend ReadOnly Property PrivatePrefsFilename() As String
        Get
            Return _Options.PrivateFileName
        End Get
    End Property

    Friend ReadOnly Property PrivateCommonPrefsFilename() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Gives the same ApplicationData sub-folder plus "Upgrade" that UpgradeGlobalPrefs uses.
    ''' </summary>
    Friend ReadOnly Property GlobalPrefsUserPath() As String
        Get
            ' Retreive the path where setup has to copy global preferences(Used by auto updates).
            Return IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), PRIVATE_CONFIG_FILE_SUB_PATH), "Upgrade")
        End Get
    End Property

    Public ReadOnly Property GlobalConfigFilename As String
        Get
            Return GLOBAL_CONFIG_FILE_NAME
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' When the private options report they are not initialized after a read, the file is deleted,
    ''' recreated through InitializePrivate and read again. File.Delete does not throw for a missing
    ''' file.
    ''' </summary>
    Public Sub ReadMyUserChanges()

        _Options.ReadUserChanges()
        ' if private options files not initialized
        If Not _Options.PrivateInitialized Then
            ' delete non initialized options file
            System.IO.File.Delete(_Options.PrivateFileName)
            ' initialize empty file
            _Options.InitializePrivate()
            ' read data
            _Options.ReadUserChanges()
        End If
    End Sub

    Public Sub SaveMyUserChanges()
        _Options.SaveUserChanges()
    End Sub

    ''' <summary>
    ''' Builds a separate ProgramOptions holding only NewOpt, so the live _Options and its file
    ''' names are left as they are.
    ''' </summary>
    Public Sub SaveToUserUpgradePath(NewOpt As ToolGlobalOptions, NewVersion As Integer)

        Dim UpgradePath As String = ""
        UpgradePath = GlobalPrefsUserPath

        ' If the folder cannot be created, the error is shown and nothing is written.
        If Not IO.Directory.Exists(UpgradePath) Then
            Try
                ' Creates directory and subdirectories.
                IO.Directory.CreateDirectory(UpgradePath)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                Exit Sub
            End Try
        End If

        Dim NewOptions As ProgramOptions = New ProgramOptions(MY_NAME)
        NewOptions.GlobalOptType = _Options.GlobalOptType
        NewOptions.GlobalFileName = IO.Path.Combine(UpgradePath, GlobalConfigFilename)
        NewOptions.AddGlobalOption(NewOpt)

        If IO.File.Exists(NewOptions.GlobalFileName) Then
            ' An existing file is renamed with the version appended, e.g. NewVersion 3 gives
            ' "LngSw.xml.Bak3". An older backup with that name is deleted first because File.Move
            ' throws when the target exists.
            Dim NewBak = NewOptions.GlobalFileName + ".Bak" + NewVersion.ToString
            If IO.File.Exists(NewBak) Then
                IO.File.Delete(NewBak)
            End If
            IO.File.Move(NewOptions.GlobalFileName, NewBak)
        End If
        NewOptions.InitializeGlobal(True)
    End Sub

    Private Sub InitProfiles()
        _PrivateOptions = New ToolPrivateOptions()
        ' The path matches PRIVATE_CONFIG_FILE_SUB_PATH under ApplicationData.
        _Options.PrivatePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\TeldaVio\SE_Tools"
        _Options.AddPrivateOption(_PrivateOptions)
        ' Runs after AddPrivateOption so the registered _PrivateOptions take part in
        ' initialization.
        _Options.InitializePrivate()

        ' if name and path of file to read global config found
        If _GlobalPath <> "" Then
            ' build full name of config file
            _Options.GlobalFileName = _GlobalPath + "\" + GLOBAL_CONFIG_FILE_NAME
            ' if global config file exists
            If IO.File.Exists(_Options.GlobalFileName) = True Then
                _GlobalOptions = New ToolGlobalOptions()
                _Options.AddGlobalOption(_GlobalOptions)

                ' Tag flag as file found
                _GlobalPrefFound = True
                ' read global preferences
                _GlobalPrefError = Not _Options.InitializeGlobal(False)
                ' if just read global preferences version incorrect
                If _GlobalPrefFound AndAlso (_GlobalOptions.FilePrefsVersion <> _GlobalOptions.ToolPrefsVersion) Then
                    ' Tag flag as file not found (version incorrect)
                    _GlobalPrefFound = False
                    ' remove the global options read with the wrong version
                    _Options.RemoveGlobalOption(_GlobalOptions)
                    ' warn the user about the wrong preference version
                    If UpgradeGlobalPrefs(_GlobalOptions.FilePrefsVersion, _GlobalOptions.ToolPrefsVersion) Then
                        ' After a mismatch, e.g. file version 2 against tool version 3,
                        ' HasGlobalPrefs stays False and _GlobalOptions is fetched again by type
                        ' from _Options instead of being kept as the mismatched instance.
                        _GlobalOptions = _Options.GetGlobalOptionByType(GetType(ToolGlobalOptions))
                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates the Upgrade folder if needed and returns False, after showing the error, when that
    ''' fails. Otherwise it shows a localized warning that names the upgrade file path and the
    ''' folder of the current global file, then returns True.
    ''' </summary>
    Private Function UpgradeGlobalPrefs(FromVersion As Integer, ToVersion As Integer) As Boolean
        Dim resultVersion As Boolean = False

        Dim ApDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Dim UpgradeFilePath = IO.Path.Combine(IO.Path.Combine(ApDataPath, PRIVATE_CONFIG_FILE_SUB_PATH), "Upgrade")
        Dim GlobalFilePath As String = ""
        Dim savedConfig As ToolGlobalOptions = Nothing

        If Not IO.Directory.Exists(UpgradeFilePath) Then
            Try
                ' Creates directory and subdirectories.
                IO.Directory.CreateDirectory(UpgradeFilePath)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                Exit Function
            End Try
        End If
        UpgradeFilePath = IO.Path.Combine(UpgradeFilePath, GlobalConfigFilename)


        GlobalFilePath = _Options.GlobalFileName

        If savedConfig IsNot Nothing Then
            _Options.AddGlobalOption(savedConfig)
        End If
        ' Reload from local directory since the correct file is not found
        MsgBox(ToolNls.GetNLString("MessageText.WrongPreferenceVersion", Nothing, UpgradeFilePath, IO.Path.GetDirectoryName(GlobalFilePath)), MsgBoxStyle.Exclamation)
        resultVersion = True

        Return resultVersion
    End Function


#End Region
End Class

''' <summary>
''' Holds a top/left pair as plain integers. The only instances created here are the fresh ones that
''' CommonCommandBarConfig returns.
''' </summary>
Friend Class ToolCommonCommandBarOptions
    Public Sub New()
    End Sub

    Private _TBTop As Integer
    Public Property TBTop() As Integer
        Get
            Return _TBTop
        End Get
        Set(value As Integer)
            _TBTop = value
        End Set
    End Property

    Private _TBLeft As Integer
    Public Property TBLeft() As Integer
        Get
            Return _TBLeft
        End Get
        Set(value As Integer)
            _TBLeft = value
        End Set
    End Property

End Class
