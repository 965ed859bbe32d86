Imports System.IO

Imports VALRETIA.Framework.Config

''' <summary>
''' Base class for all tool options class
''' </summary>
''' <remarks># This abstract class represents the properties currently (GA 2.00) used for all command options. 
'''          # Implementing the derived class for each command ensures proper reading and writing to the realted XML file for you (including a good (?) XML formatting)  
'''          # The derived class need to call the base class constructor by providing path for the XML file and the command name
'''          # It must declare its own properties to be read and written from/to XML file.
'''          # During development ALWAYS update the derived Class after changing options and add your option properties to the properties shown in the CommandOptionsUIEditor.
'''         </remarks>
Public MustInherit Class ToolOptions


    Protected _Options As ProgramOptions          'the private options file instance is created from the command and accessed via the CommandOption property
    Private _OptionsCommon As ProgramOptions      '' The instance for the common Commandbar file 
    Private _PrivateCommandBarOptions As ToolCommonCommandBarOptions
#Region "private Fields"

    Public ReadOnly PrivateUpgradePath As String = "Upgrade"
    Public ReadOnly PrivateTestPath As String = "Test"
    Private _ToolName As String = ""
    Private _PrivateConfigSubPath As String
    Private _GlobalPath As String
    Protected _GlobalPrefError As Boolean = False
    Private _OptionsFilename As String

#End Region

    ''' <summary>
    ''' Kept private so derived classes must supply a global path and a tool name.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Sub New(ByVal globalPath As String, ByVal toolName As String)
        _GlobalPath = globalPath
        _ToolName = toolName
        _PrivateConfigSubPath = "VALRETIA\VALRETIA_Tools"
        _OptionsFilename = _ToolName & ".xml"
        _Options = New ProgramOptions(toolName)
        ' The common command bar options use one file, named by CommandBar.ConfigFileName, for
        ' every tool.
        _OptionsCommon = New ProgramOptions(CommandBar.ConfigFileName)
        ' Runs inside the base constructor, before any derived constructor code.
        Call Me.InitCommonProfiles()
    End Sub

    Public Sub New(ByVal privateSubPath As String, ByVal globalPath As String, ByVal toolName As String)
        _GlobalPath = globalPath
        _ToolName = toolName
        _PrivateConfigSubPath = "VALRETIA\VALRETIA_Tools"
        ' A Nothing or empty privateSubPath keeps the default subpath.
        If Not String.IsNullOrEmpty(privateSubPath) Then _PrivateConfigSubPath = privateSubPath
        _OptionsFilename = _ToolName & ".xml"
        _Options = New ProgramOptions(toolName)
        _OptionsCommon = New ProgramOptions(CommandBar.ConfigFileName)
        Call Me.InitCommonProfiles()
    End Sub


    ''' <summary>
    ''' Name of the tool
    ''' </summary>
    ''' <value>Read only</value>
    ''' <remarks>Used as the root node name in the XML file</remarks>
    ReadOnly Property ToolName() As String
        Get
            Return _ToolName
        End Get
    End Property

    ReadOnly Property PrivateConfigSubPath() As String
        Get
            Return Me._PrivateConfigSubPath
        End Get
    End Property

    Property GlobalPath() As String
        Get
            Return _GlobalPath
        End Get
        Set(value As String)
            _GlobalPath = value
        End Set
    End Property

    ReadOnly Property GlobalConfigFullFilename() As String
        Get
            Return _Options.GlobalFileName
        End Get
    End Property

    ReadOnly Property HasGlobalPrefs As Boolean
        Get
            If GlobalPath = "" Then
                Return False
            ElseIf IO.File.Exists(IO.Path.Combine(GlobalPath, OptionsFilename)) And _Options.GlobalInitialized Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ReadOnly Property GlobalPrefsError() As String
        Get
            Dim ret As String = ""
            ' Returns "" when there is no error. Otherwise it returns the options' own error text,
            ' or a file-not-found message when the global file is missing.
            If _GlobalPrefError Then
                ret = _Options.GlobalError
            Else
                If OptionsFilename <> "" Then
                    Dim gFname As String = IO.Path.Combine(GlobalPath, OptionsFilename)
                    If Not IO.File.Exists(gFname) Then ret = "File not found: " + vbCrLf + gFname
                End If
            End If
            Return ret
        End Get
    End Property

    ReadOnly Property GlobalPrefsFilename() As String
        Get
            Return _Options.GlobalFileName
        End Get
    End Property

    ReadOnly Property PrivatePrefsFilename() As String
        Get
            Return _Options.PrivateFileName
        End Get
    End Property

    ReadOnly Property PrivateCommonPrefsFilename() As String
        Get
            Return _OptionsCommon.PrivateFileName
        End Get
    End Property
    ReadOnly Property CommonCommandBarConfig As ToolCommonCommandBarOptions
        Get
            Return Me._PrivateCommandBarOptions
        End Get
    End Property
    ReadOnly Property UserPreferencesPath() As String
        Get
            ' Example: with application data at C:\U\AppData\Roaming this gives
            ' C:\U\AppData\Roaming\VALRETIA\VALRETIA_Tools.
            Return Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), PrivateConfigSubPath)
        End Get
    End Property

    ''' <summary>
    ''' Name of the option file
    ''' </summary>
    ''' <value>""
    ''' Read only</value>
    ''' <remarks>
    ''' </remarks>
    ReadOnly Property OptionsFilename() As String
        Get
            Return _OptionsFilename
        End Get
    End Property
    Public Sub ReadMyUserChanges()
        Me._Options.ReadUserChanges()
        ' A private file that fails to initialize is deleted and rebuilt by InitializePrivate, so
        ' the user changes it held are lost.
        If Not _Options.PrivateInitialized Then
            ''Reinit the private data when not correct
            IO.File.Delete(_Options.PrivateFileName)
            _Options.InitializePrivate()
            _Options.ReadUserChanges()
        End If

        Me._OptionsCommon.ReadUserChanges()
        If Not _OptionsCommon.PrivateInitialized Then
            ''Reinit the private data when not correct
            IO.File.Delete(_OptionsCommon.PrivateFileName)
            _OptionsCommon.InitializePrivate()
            _OptionsCommon.ReadUserChanges()
        End If

    End Sub
    Public Sub SaveMyUserChanges()
        Me._Options.SaveUserChanges()
        Me._OptionsCommon.SaveUserChanges()

    End Sub
    ''' <summary>
    ''' Create a new Options file with provided optionList
    ''' </summary>
    ''' <param name="fileName">target options file</param>
    ''' <param name="options">Target options infos</param>
    ''' <param name="optionList">Globaloption list to be written to the file</param>
    ''' <returns>TRUE on success</returns>
    Public Function SaveToNewOptionsFile(ByVal fileName As String, ByVal options As ProgramOptions, ByVal optionList As List(Of VersionableOptions)) As Boolean
        SaveToNewOptionsFile = False
        ' A Nothing or empty list writes nothing and returns False.
        If optionList IsNot Nothing AndAlso optionList.Count > 0 Then
            'Save options by current version
            Dim newTemp As New ProgramOptions("")
            newTemp.GlobalOptType = _Options.GlobalOptType
            newTemp.GlobalFileName = fileName
            For Each pref As VersionableOptions In optionList
                newTemp.AddGlobalOption(pref)
            Next

            'Move existing file for backup
            If File.Exists(newTemp.GlobalFileName) Then
                ' The backup is named after the version of the first option only. Example:
                ' C:\G\Tool.xml with version 3 becomes C:\G\Tool.xml.Bak3. An earlier backup with
                ' the same name is deleted first.
                Dim backupFn As String = newTemp.GlobalFileName + ".Bak" + optionList(0).ToolPrefsVersion.ToString
                If File.Exists(backupFn) Then File.Delete(backupFn)
                File.Move(newTemp.GlobalFileName, backupFn)
            End If

            'Create new options file
            SaveToNewOptionsFile = newTemp.InitializeGlobal(True)
        End If
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Initialize customizations profiles,
    ''' Available for every command (like a command bar for every command)
    ''' !!!! Added in v1.1
    ''' </summary>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub InitCommonProfiles()
        'Init Private commonbar
        _OptionsCommon.PrivateOptType = ProgramOptions.OptTypePrivate.ToolPrivateOptions
        _OptionsCommon.PrivatePath = UserPreferencesPath
        _PrivateCommandBarOptions = New ToolCommonCommandBarOptions
        ' The command bar option must be added before InitializePrivate so that it is part of the
        ' private file.
        _OptionsCommon.AddPrivateOption(_PrivateCommandBarOptions)
        _OptionsCommon.InitializePrivate()

        'Init Global commonbar
        _Options.PrivateOptType = ProgramOptions.OptTypePrivate.ToolPrivateOptions
        _Options.PrivatePath = UserPreferencesPath
        _Options.GlobalOptType = ProgramOptions.OptTypeGlobal.ToolGlobalOptions   ' Global Path
        ' With an empty GlobalPath no global file name is set, and HasGlobalPrefs is False.
        If GlobalPath <> "" Then
            _Options.GlobalFileName = IO.Path.Combine(GlobalPath, OptionsFilename)
        End If

    End Sub

End Class
