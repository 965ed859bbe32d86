Imports ELicenseStatus = Licensing.ILicenseProvider.ELicenseStatus

''' <summary>
''' The licence layer of Licensing as the add-in, the License Manager and the licence command use it.
''' Every test shows a refusal or what happens around it; none makes a licence that passes.
''' </summary>
Public Class LicensingTests
    Implements IClassFixture(Of LoaderPlace)

    Private Shared ReadOnly SEVersion As New Version(LoaderPlace.SE_MAJOR, 0)
    Private ReadOnly _Place As LoaderPlace

    Public Sub New(place As LoaderPlace)
        _Place = place
    End Sub

    Private Function LoadTools(provider As ToolLicenseProvider) As SEAddinTools
        ' as inside Solid Edge, the Language Switch finds its language file beside its Tools folder
        ' (one place for the class: Mono loads a tool assembly once, from the first folder)
        SolidEdgeHostInfo.UseToolAssemblyAsApplication(Reflection.Assembly.LoadFrom(Path.Combine(_Place.ToolsPath, FREE_TOOL_DLL)).GetType("VALRETIA.SETool.LngSw.VALRETIATool"))
        Dim Tools As New SEAddinTools(_Place.ToolsPath, False)
        Assert.Equal(LoaderPlace.SE_MAJOR, Tools.SEMainVersion)
        Tools.LoadSETools()
        Assert.Equal("", Tools.ToolErrors)
        Tools.AssignToolLicenses(provider)
        Return Tools
    End Function

    ''' <summary>
    ''' No licence in the registry: the registry reader has no valid licences, so the provider
    ''' refuses every licensed tool (ToolLicenseProvider answers LicenseInvalid before it asks the
    ''' reader) and the tool stays off and is not initialized; the free tool is switched on and works.
    ''' </summary>
    <Fact>
    Public Sub NoLicenceInRegistry_LicensedToolIsRefused_FreeToolIsUsable()
        Dim Provider As New ToolLicenseProvider(New LicenseRegistryReader(SEVersion), Nothing, SEVersion)
        Dim Tools As SEAddinTools = LoadTools(Provider)
        Tools.IntializeTools(Nothing, Nothing, True, Nothing)

        Assert.False(Provider.LicenseSource.HasValidLicenses)
        Assert.Equal("No licenses found", Provider.LicenseErrorText)

        Dim Licensed As SEAddinToolInfo = Tools.Item(LoaderPlace.LICENSED_INDEX)
        Assert.True(Licensed.NeedsLicense)
        Assert.Equal(ELicenseStatus.LicenseInvalid, Licensed.LicenseStatus)
        Assert.False(Licensed.IsLicensed)
        Assert.False(Licensed.Enabled)
        Assert.False(Licensed.IsInitialized)
        Assert.Equal(0, Tools.ToolsLicensedCount)

        Dim Free As SEAddinToolInfo = Tools.Item(100)
        Assert.Equal("LngSw", Free.SEToolInfo.ToolShortName)
        Assert.Equal(ELicenseStatus.LicenseNotNeeded, Free.LicenseStatus)
        Assert.True(Free.IsLicensed)
        Assert.True(Free.Enabled)
        Assert.True(Free.IsInitialized)
        Assert.Equal(New String() {"Language"}, Free.Commands.ToArray)
    End Sub

    ''' <summary>A licence file with comment lines only has no header: "No licenses found".</summary>
    <Fact>
    Public Sub LicenseFileReader_RefusesACommentOnlyFile()
        Dim LicFile As String = Path.GetTempFileName()
        Try
            File.WriteAllLines(LicFile, {"; SE Tools license", "; nothing else"})
            Dim Reader As New LicenseFileReader(LicFile, SEVersion)
            Assert.False(Reader.HasValidLicenses)
            Assert.Equal("No licenses found", Reader.LicenseErrorText)
            Assert.Equal(0, Reader.LicenseCount)
        Finally
            File.Delete(LicFile)
        End Try
    End Sub

    ''' <summary>
    ''' Setting and resetting the global preferences folder (License Manager and -g): the default
    ''' folder stays "Preferences" beside the Tools folder after a save.
    ''' </summary>
    <Fact>
    Public Sub GlobalPreferencesFolder_SetAndReset_DefaultStaysBesideTools()
        Dim Tools As New SEAddinTools(_Place.ToolsPath, False)
        Dim DefaultPath As String = Path.Combine(_Place.Root, "Preferences")
        Assert.Equal(DefaultPath, Tools.GlobalPathInfos.DefaultPreferencesPath)

        Dim Chosen As String = Path.Combine(_Place.Root, "Shared")
        Directory.CreateDirectory(Chosen)
        Assert.True(Tools.GlobalPathInfos.SaveGlobalPath(Chosen, Tools.ToolPath))
        Assert.Equal(Chosen, Tools.GlobalPathInfos.SavedPreferencesPath)
        Assert.Equal(Chosen, Tools.GlobalPathInfos.PreferencesPath)
        Assert.Equal(DefaultPath, Tools.GlobalPathInfos.DefaultPreferencesPath)

        Assert.True(Tools.GlobalPathInfos.SaveGlobalPath("", Tools.ToolPath))
        Assert.Equal("", Tools.GlobalPathInfos.SavedPreferencesPath)
        Assert.Equal(DefaultPath, Tools.GlobalPathInfos.PreferencesPath)
    End Sub

    ''' <summary>
    ''' A network folder that cannot be reached and was never copied offline (no sync date): there
    ''' is no offline copy, so the folder counts as not found, not as an offline folder "".
    ''' </summary>
    <Fact>
    Public Sub UnreachableNetworkFolderNeverCopied_IsNotFound()
        Using Reg As New RegistryPlaces
            Reg.SetValue("HKEY_LOCAL_MACHINE\" & LoaderPlace.BASE & "\Version " & LoaderPlace.SE_MAJOR, "GlobalPreferencesPath", "\\nohost\share\prefs")
            Dim Tools As New SEAddinTools(_Place.ToolsPath, False)
            Assert.Equal("", Tools.GlobalPathInfos.PreferencesPath)
            Assert.False(Tools.GlobalPathInfos.PathIsOffline)
            Assert.False(Tools.GlobalPathInfos.PathExists)
        End Using
    End Sub

    ''' <summary>
    ''' The live command texts the add-in asks for carry the icon file back.
    ''' </summary>
    <Fact>
    Public Sub CurrentToolTexts_GiveTheIconFileBack()
        Dim Provider As New ToolLicenseProvider(New LicenseRegistryReader(SEVersion), Nothing, SEVersion)
        Dim Tools As SEAddinTools = LoadTools(Provider)
        Tools.IntializeTools(Nothing, Nothing, True, Nothing)
        Dim Free As SEAddinToolInfo = Tools.Item(100)
        Dim Caption As String = "", ToolTip As String = "", Description As String = "", ImageFile As String = "old.png"
        Assert.True(Free.GetCurrentToolTexts(0, Caption, ToolTip, Description, ImageFile))
        Assert.Equal("Language", Caption)
        Assert.Equal("LngSw.png", ImageFile)
    End Sub

    ''' <summary>
    ''' The version file of SE Tools 2.5.0.0 on Solid Edge 226.0.3: newer versions are reported with
    ''' their texts, the installed ones are no update (License Manager: "SE Tools are up to date").
    ''' </summary>
    <Theory>
    <InlineData("2.6.0.0", "226.0.5", True, "2.6.0.0", "Update 5")>
    <InlineData("2.5.0.0", "226.0.3.0", False, "", "")>
    Public Sub VersionFile_OnlyNewerVersionsAreReported(toolsLine As String, seLine As String, expectNew As Boolean, expectTools As String, expectSE As String)
        Using Server As New LocalServer
            Server.Files.Add("/vartools/SETOOLS2.txt", "version:" & toolsLine & vbLf & "solidedge:" & seLine)
            Dim Tools As New SEAddinTools(_Place.ToolsPath, False) ' finds the base URL, as the License Manager does
            Dim Info As New ToolVersionInfo(Server.BaseURL)
            Dim NewTools As String = "", NewSE As String = ""
            Assert.Equal(expectNew, Info.NewVersionAvailable(New Version(2, 5, 0, 0), New Version(226, 0, 3, 0), NewTools, NewSE))
            Assert.Equal({expectTools, expectSE}, {NewTools, NewSE})
            Assert.Equal({expectTools, expectSE}, {Info.NewToolsVersion, Info.NewSEVersion})
        End Using
    End Sub

End Class
