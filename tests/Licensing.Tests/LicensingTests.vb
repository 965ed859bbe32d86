Imports ELicenseStatus = Licensing.ILicenseProvider.ELicenseStatus

''' <summary>
''' The licence layer of 019 as the add-in, the License Manager and the licence command use it.
''' Every test shows a refusal or what happens around it; none makes a licence that passes.
''' </summary>
Public Class LicensingTests

    Private Shared ReadOnly SEVersion As New Version(LoaderPlace.SE_MAJOR, 0)

    Private Shared Function LoadTools(place As LoaderPlace, provider As ToolLicenseProvider) As SEAddinTools
        Dim Tools As New SEAddinTools(place.ToolsPath, False)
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
        Using Place As New LoaderPlace
            Dim Provider As New ToolLicenseProvider(New LicenseRegistryReader(SEVersion), Nothing, SEVersion)
            Dim Tools As SEAddinTools = LoadTools(Place, Provider)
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
            Assert.Equal("TstFree", Free.SEToolInfo.ToolShortName)
            Assert.Equal(ELicenseStatus.LicenseNotNeeded, Free.LicenseStatus)
            Assert.True(Free.IsLicensed)
            Assert.True(Free.Enabled)
            Assert.True(Free.IsInitialized)
            Assert.Equal(New String() {"TstFree command"}, Free.Commands.ToArray)
        End Using
    End Sub

    ''' <summary>
    ''' A file that is not a licence (no encrypted header) is refused by LicenseFileReader: no valid
    ''' licences, count 0 and the reader's error text; asking it for a tool gives Unknown, and the
    ''' provider built on it (as FrmMain and LicenseCommand build it) refuses the licensed tool.
    ''' </summary>
    <Fact>
    Public Sub LicenseFileReader_RefusesAFileThatIsNoLicence()
        Using Place As New LoaderPlace
            Dim LicFile As String = Path.Combine(Place.Root, "not-a-licence.lic")
            File.WriteAllLines(LicFile, {"; comment", "This is just a text", "1:TstLic:Test tool TstLic"})
            Dim Reader As New LicenseFileReader(LicFile, SEVersion)

            Assert.False(Reader.HasValidLicenses)
            Assert.Equal("Invalid License Properties", Reader.LicenseErrorText)
            Assert.Equal(0, Reader.LicenseCount)
            Assert.Equal(0, Reader.LicenseToolsCount)
            Assert.Empty(Reader.LicenseInfos)
            Assert.Equal(ILicenseProviderReader.ELicenseProviderType.File, Reader.LicenseProviderType)
            ' the requested version stands, so the callers report "no valid license file"
            Assert.Equal(LoaderPlace.SE_MAJOR, Reader.LicenseProductVersion.Major)
            Assert.Equal(ELicenseStatus.Unknown, Reader.RequestLicense(LoaderPlace.LICENSED_INDEX, "TstLic", LoaderPlace.LICENSED_KEY, New Version(0, 0)))

            Dim Provider As New ToolLicenseProvider(Reader, New LicenseRegistryWriter(SEVersion), SEVersion)
            Dim Tools As SEAddinTools = LoadTools(Place, Provider)
            Assert.Equal(ELicenseStatus.LicenseInvalid, Tools.Item(LoaderPlace.LICENSED_INDEX).LicenseStatus)
            Assert.False(Tools.Item(LoaderPlace.LICENSED_INDEX).Enabled)
        End Using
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
    ''' folder stays "Preferences" beside the Tools folder after a save (map 019 §5 item 7).
    ''' </summary>
    <Fact>
    Public Sub GlobalPreferencesFolder_SetAndReset_DefaultStaysBesideTools()
        Using Place As New LoaderPlace
            Dim Tools As New SEAddinTools(Place.ToolsPath, False)
            Dim DefaultPath As String = Path.Combine(Place.Root, "Preferences")
            Assert.Equal(DefaultPath, Tools.GlobalPathInfos.DefaultPreferencesPath)

            Dim Chosen As String = Path.Combine(Place.Root, "Shared")
            Directory.CreateDirectory(Chosen)
            Assert.True(Tools.GlobalPathInfos.SaveGlobalPath(Chosen, Tools.ToolPath))
            Assert.Equal(Chosen, Tools.GlobalPathInfos.SavedPreferencesPath)
            Assert.Equal(Chosen, Tools.GlobalPathInfos.PreferencesPath)
            Assert.Equal(DefaultPath, Tools.GlobalPathInfos.DefaultPreferencesPath)

            Assert.True(Tools.GlobalPathInfos.SaveGlobalPath("", Tools.ToolPath))
            Assert.Equal("", Tools.GlobalPathInfos.SavedPreferencesPath)
            Assert.Equal(DefaultPath, Tools.GlobalPathInfos.PreferencesPath)
        End Using
    End Sub

    ''' <summary>
    ''' The live command texts the add-in asks for carry the icon file back (map 019 §5 item 8).
    ''' </summary>
    <Fact>
    Public Sub CurrentToolTexts_GiveTheIconFileBack()
        Using Place As New LoaderPlace
            Dim Provider As New ToolLicenseProvider(New LicenseRegistryReader(SEVersion), Nothing, SEVersion)
            Dim Tools As SEAddinTools = LoadTools(Place, Provider)
            Dim Free As SEAddinToolInfo = Tools.Item(100)
            Dim Caption As String = "", ToolTip As String = "", Description As String = "", ImageFile As String = "old.png"
            Assert.True(Free.GetCurrentToolTexts(0, Caption, ToolTip, Description, ImageFile))
            Assert.Equal("TstFree command", Caption)
            Assert.Equal("TstFree.png", ImageFile)
        End Using
    End Sub

End Class
