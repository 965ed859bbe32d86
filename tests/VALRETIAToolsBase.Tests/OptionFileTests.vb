Imports VALRETIA.Framework.Config

''' <summary>
''' The option files of a tool: ToolOptions over ProgramOptions, with an upgrade of an older global
''' file through VersionableOptions (as DraftBackground's MyProgramOptions does it).
''' </summary>
Public Class TestGlobalOptionsV1
    Inherits VersionableOptions

    ''' <summary>
    ''' The version-1 shape of the global options, holding only OldName.
    ''' </summary>
    Public Sub New()
        PreferenceVersion = 1
    End Sub

    Public Property OldName As String = ""

    ''' <summary>
    ''' Empty: version 1 is the oldest shape, with nothing before it to upgrade from.
    ''' </summary>
    Public Overrides Sub UpgradePropertiesFromPrevious(prevOptions As VersionableOptions)
    End Sub
End Class

Public Class TestGlobalOptions
    Inherits VersionableOptions

    ''' <summary>
    ''' PreviousOptionsTemplate supplies the version-1 shape that the upgrade in this file converts
    ''' from.
    ''' </summary>
    Public Sub New()
        PreferenceVersion = 2
        PreviousOptionsTemplate = New TestGlobalOptionsV1
    End Sub

    Public Property NewName As String = ""

    ''' <summary>
    ''' Copies OldName into NewName and sets FilePrefsVersion 2, so the file written after the
    ''' upgrade reads back as version 2.
    ''' </summary>
    Public Overrides Sub UpgradePropertiesFromPrevious(prevOptions As VersionableOptions)
        NewName = CType(prevOptions, TestGlobalOptionsV1).OldName
        FilePrefsVersion = 2
    End Sub
End Class

Public Class TestPrivateOptions
    Public Property ToolForm1Left As Integer
    Public Property ToolForm1Top As Integer
End Class

Public Class TestOptions
    Inherits ToolOptions

    Public Sub New(ByVal privatePath As String, ByVal globalPath As String)
        MyBase.New(privatePath, globalPath, "TestTool")
        ' The private option is registered before InitializePrivate, which the test expects to set
        ' up the private file.
        _Options.AddPrivateOption(New TestPrivateOptions)
        _Options.InitializePrivate()
    End Sub
End Class

Public Class GlobalTestOptions
    Inherits ToolOptions

    Public Sub New(ByVal privatePath As String, ByVal globalPath As String)
        MyBase.New(privatePath, globalPath, "TestTool")
        ' GlobalConfig is registered before InitializeGlobal; a False result is kept in
        ' _GlobalPrefError, and the tests then check HasGlobalPrefs and GlobalPrefsError.
        GlobalConfig = New TestGlobalOptions
        _Options.AddGlobalOption(GlobalConfig)
        _GlobalPrefError = Not _Options.InitializeGlobal(False)
    End Sub

    Public Property GlobalConfig As TestGlobalOptions

    ''' <summary>
    ''' The upgrade of DraftBackground (InitMyProfiles): detach, upgrade from the file's version, write a new file.
    ''' </summary>
    Public Function UpgradeTo(ByVal fileName As String) As Boolean
        ' GlobalConfig is removed from _Options before Upgrade and then passed on its own list to
        ' SaveToNewOptionsFile.
        _Options.RemoveGlobalOption(GlobalConfig)
        GlobalConfig.Upgrade(GlobalConfig.FilePrefsVersion, _Options)
        Return SaveToNewOptionsFile(fileName, _Options, New List(Of VersionableOptions) From {GlobalConfig})
    End Function
End Class

Public Class OptionFileTests
    Implements IDisposable

    ''' <summary>
    ''' Each test class instance gets its own GUID-named folder; Dispose deletes it only if a test
    ''' created it.
    ''' </summary>
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "toolsbase-options-" & Guid.NewGuid().ToString("N"))

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(_Dir) Then Directory.Delete(_Dir, True)
    End Sub

    Private ReadOnly Property UserPath As String
        Get
            Return Path.Combine(_Dir, "user")
        End Get
    End Property

    <Fact>
    Public Sub BadUserOptionsFile_IsRebuilt()
        Dim options As New TestOptions(UserPath, "")
        ' Replaces the private file with text that is no XML, after the constructor has set it up.
        File.WriteAllText(options.PrivatePrefsFilename, "not xml")

        ' Reading the broken file is expected to rebuild it, since the rewritten file must contain
        ' the TestPrivateOptions element.
        options.ReadMyUserChanges()

        Dim text As String = File.ReadAllText(options.PrivatePrefsFilename)
        Assert.Contains("<TestPrivateOptions>", text)
    End Sub

    <Fact>
    Public Sub MissingGlobalFile_IsReported()
        ' The global folder exists but holds no TestTool.xml, and the error text is expected to
        ' name that file.
        Dim globalPath As String = Path.Combine(_Dir, "empty")
        Directory.CreateDirectory(globalPath)

        Dim options As New GlobalTestOptions(UserPath, globalPath)

        Assert.False(options.HasGlobalPrefs)
        Assert.Contains("TestTool.xml", options.GlobalPrefsError)
    End Sub

    <Fact>
    Public Sub OlderGlobalFile_IsUpgradedThroughVersionableOptions()
        Dim globalPath As String = Path.Combine(_Dir, "global")
        ' Writes a version-1 global file directly with ProgramOptions; InitializeGlobal(True) is
        ' expected to create it.
        Dim old As New ProgramOptions("TestTool") With {.GlobalFileName = Path.Combine(globalPath, "TestTool.xml")}
        old.AddGlobalOption(New TestGlobalOptionsV1 With {.OldName = "kept name", .FilePrefsVersion = 1})
        Assert.True(old.InitializeGlobal(True))

        Dim options As New GlobalTestOptions(UserPath, globalPath)
        ' The file reports version 1 although the loaded class is version 2.
        Assert.Equal(1, options.GlobalConfig.FilePrefsVersion)
        Dim upgradeFile As String = Path.Combine(_Dir, "Upgrade", "TestTool.xml")
        Assert.True(options.UpgradeTo(upgradeFile))

        Assert.Equal("kept name", options.GlobalConfig.NewName)
        ' A fresh reader over the upgrade folder shows the written file itself holds version 2 and
        ' the carried name.
        Dim upgraded As New GlobalTestOptions(UserPath, Path.GetDirectoryName(upgradeFile))
        Assert.True(upgraded.HasGlobalPrefs)
        Assert.Equal(2, upgraded.GlobalConfig.FilePrefsVersion)
        Assert.Equal("kept name", upgraded.GlobalConfig.NewName)
    End Sub

End Class
