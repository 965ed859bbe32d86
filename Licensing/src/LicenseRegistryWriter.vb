Option Strict On
Option Explicit On
Option Infer On

''' <summary>
''' Writes the licence header values and one Lic\NN key per tool for one major version under HKLM.
''' SetValue creates missing keys.
''' </summary>
Friend Class LicenseRegistryWriter
    Implements ILicenseProviderWriter

#Region " Definitions "

    ''' <summary>Provider type for this data store </summary>
    Private _LicenseProviderType As ILicenseProviderWriter.ELicenseProviderType

    ''' <summary>Part of the registry key name</summary>
    Private _RegKeyBase As String

    ''' <summary>Date value without relevance</summary>
    Private _NullDate As Date = New Date(1800, 1, 1)
#End Region

    ''' <summary>
    ''' Blocks creating a writer without a product version, because the version selects the base
    ''' key.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Sub New(ByVal productVersion As Version)

        _LicenseProviderType = ILicenseProviderWriter.ELicenseProviderType.Registry

        'get base
        _RegKeyBase = "VALRETIA\SE Tools\Version "
        ' The threshold and base strings must match LicenseRegistryReader, or written licences are
        ' not found.
        If productVersion.Major >= 226 Then _RegKeyBase = "TeldaVio\SE Tools\Version "

    End Sub

    Public ReadOnly Property LicenseProviderType As ILicenseProviderWriter.ELicenseProviderType Implements ILicenseProviderWriter.LicenseProviderType
        Get
            Return _LicenseProviderType
        End Get
    End Property

    Public Function WriteLicenses(ByVal productVersion As Version, ByVal licensedToolsCount As Integer, ByVal licenseType As ILicenseProviderWriter.ELicenseType, ByVal licenseCount As Integer, ByVal licenses As List(Of ToolLicenseInfo)) As Boolean Implements ILicenseProviderWriter.WriteLicenses

        ' Without dates, both are written as the null date, i.e. "18000101".
        Return WriteLicenses(productVersion, licensedToolsCount, licenseType, licenseCount, _NullDate, _NullDate, licenses)

    End Function

    Public Function WriteLicenses(productVersion As Version, licensedToolsCount As Integer, licenseType As ILicenseProviderWriter.ELicenseType, licenseCount As Integer, startDate As Date, endDate As Date, licenses As List(Of ToolLicenseInfo)) As Boolean Implements ILicenseProviderWriter.WriteLicenses

        ' An empty list writes nothing and leaves the registry unchanged.
        If licenses.Count = 0 Then Return False

        Return WriteRegistry(productVersion.Major, licensedToolsCount, licenseType, licenseCount, startDate, endDate, licenses)

    End Function

    Private Function WriteRegistry(ByVal licenseVersion As Integer, ByVal licenseToolsCount As Integer, ByVal licenseType As ILicenseProviderWriter.ELicenseType, ByVal licenseCount As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal licenses As List(Of ToolLicenseInfo)) As Boolean

        Dim ok As Boolean = False
        ' Major 0 names no key, so nothing is written.
        If licenseVersion = 0 Then Return ok
        'the name of the key must be of the form "Software\Company<:...>\Product\Something"\Version xx\Something
        Dim RegKeyBase As String = "Software\" & _RegKeyBase & CStr(licenseVersion)
        Dim RegKeyBasePath As String = "HKEY_LOCAL_MACHINE\" & RegKeyBase

        ' Blanking mode and properties first means an interrupted write leaves no encrypted
        ' properties and no type. The reader then reports no licences rather than mixing old and
        ' new tools.
        Try
            'write the client data Tool version
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - LicenseMode (Format LicFrom-LicCount-LicBegin-LicUntil)
            Microsoft.Win32.Registry.SetValue(RegKeyBasePath, LicenseRegistryReader.REG_MODE, "")
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - ToolCount (the number of tools licensed Format: #)
            Microsoft.Win32.Registry.SetValue(RegKeyBasePath, LicenseRegistryReader.REG_TOOL_COUNT, "0")
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - LicenseCount (number of licenses per user issued Format: # 0 or negative for unlimited number of debug licenses per user)
            Microsoft.Win32.Registry.SetValue(RegKeyBasePath, LicenseRegistryReader.REG_LIC_COUNT, "0")
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - ToolLicProps (Format LicFrom:LicCount:LicBegin:LicUntil)
            Microsoft.Win32.Registry.SetValue(RegKeyBasePath, LicenseRegistryReader.REG_LIC_PROPS, "")

            ' delete existing license informations
            ok = DeleteLMRegistryKey(_RegKeyBase & CStr(licenseVersion), LicenseRegistryReader.REG_KEY_LIC)

            ' add new license for each tool
            For Each lic As ToolLicenseInfo In licenses
                ' Nothing entries and empty UIDs are skipped, because a Nothing string equals ""
                ' in VB comparisons.
                If lic?.LicUID <> "" Then
                    ok = SaveLicense(licenseVersion, lic, licenseCount)
                    ' After the first failed tool, no later tools are written.
                    If Not ok Then Exit For
                End If
            Next

            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - ToolLicProps (Format LicFrom:LicCount:LicBegin:LicUntil)
            Microsoft.Win32.Registry.SetValue(RegKeyBasePath, LicenseRegistryReader.REG_LIC_PROPS, CryptText(CombineLicenseProps(licenseType.ToString, licenseCount, startDate, endDate)))
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - LicenseMode (Format LicFrom-LicCount-LicBegin-LicUntil)
            Microsoft.Win32.Registry.SetValue(RegKeyBasePath, LicenseRegistryReader.REG_MODE, licenseType.ToString)
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - LicenseCount (number of licenses per user issued Format: # 0 or negative for unlimited number of debug licenses per user)
            Microsoft.Win32.Registry.SetValue(RegKeyBasePath, LicenseRegistryReader.REG_LIC_COUNT, licenseCount.ToString)
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - ToolCount (the number of tools licensed Format: #)
            Microsoft.Win32.Registry.SetValue(RegKeyBasePath, LicenseRegistryReader.REG_TOOL_COUNT, licenseToolsCount.ToString)
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - TestStartDate (the Validity start date formated yyyymmdd)
            Microsoft.Win32.Registry.SetValue(RegKeyBasePath, LicenseRegistryReader.REG_TEST_START, DateToCompactDate(startDate))
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37 - TestEndDate (the Validity end date formated yyyymmdd)
            Microsoft.Win32.Registry.SetValue(RegKeyBasePath, LicenseRegistryReader.REG_TEST_END, DateToCompactDate(endDate))

            ' Reached once every header value is written.
            ok = True
        Catch ex As Exception
            Return False
        End Try
        Return ok

    End Function

    Private Function SaveLicense(ByVal prodVersion As Integer, ByVal license As ToolLicenseInfo, ByVal licenseCount As Integer) As Boolean

        If license.LicUID = "" Then Return False

        'the name of the key must be of the form "Software\Company<:...>\Product\Something"
        Dim RegKey As String = String.Format("Software\{0}{1}\{2}\{3}",
                                              _RegKeyBase,
                                              prodVersion,
                                              LicenseRegistryReader.REG_KEY_LIC,
                                              Format(license.LicIndex, "00"))
        Dim RegKeyPath As String = "HKEY_LOCAL_MACHINE\" & RegKey

        Try
            'Writes license data per tool
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37\Lic01 - ShortName (the SEToolsShortName for display)
            Microsoft.Win32.Registry.SetValue(RegKeyPath, LicenseRegistryReader.REG_TOOL_SHORT_NAME, license.LicShortName)
            'STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37\Lic01 - Name (the SEToolsName for display)
            Microsoft.Win32.Registry.SetValue(RegKeyPath, LicenseRegistryReader.REG_TOOL_NAME, license.LicName)
            ' STATIC key value:  HKLM - SOFTWARE\<Provider>\<Product>\Forms37\Lic01 - Key (Format UID:version:from:to:count)
            Microsoft.Win32.Registry.SetValue(RegKeyPath, LicenseRegistryReader.REG_TOOL_KEY,
                                              CryptText( _
                                                 CombineToolKey(license.LicUID, license.LicVersion.Major,
                                                                DateToCompactDate(license.LicStartDate), DateToCompactDate(license.LicEndDate), licenseCount)))

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Function CombineLicenseProps(ByVal licenseForm As String, ByVal licenseCount As Integer, ByVal licenseStart As Date, ByVal licenseEnd As Date) As String
        ' Demo, count 1 and null dates give "Demo:1:18000101:18000101", the layout
        ' SplitLicenseProps expects.
        Return String.Join(":", licenseForm, licenseCount, DateToCompactDate(licenseStart), DateToCompactDate(licenseEnd))
    End Function

    Private Function CombineToolKey(ByVal UID As String, ByVal version As Integer, ByVal fromDate As String, ByVal toDate As String, licenseCount As Integer) As String
        Dim LK As String = UID & ":" & version.ToString & ":" & fromDate & ":" & toDate & ":" & licenseCount.ToString
        Return LK
    End Function

    ''' <summary>
    ''' Deletes the subtree valueName under HKLM\SOFTWARE\subKey. Returns False when subKey is
    ''' missing or the deletion throws, e.g. when the subtree does not exist yet.
    ''' </summary>
    Private Function DeleteLMRegistryKey(ByVal subKey As String, ByVal valueName As String) As Boolean
        Dim oReg As Microsoft.Win32.RegistryKey = Nothing
        Dim oKey As Microsoft.Win32.RegistryKey = Nothing
        Dim ok As Boolean = False

        Try
            oReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
            Try
                oKey = oReg.OpenSubKey(subKey, True)
                If oKey IsNot Nothing Then
                    oKey.DeleteSubKeyTree(valueName)
                    ok = True
                End If
            Catch ex As Exception
                ok = False
            End Try
            If oKey IsNot Nothing Then oKey.Close()
            If oReg IsNot Nothing Then oReg.Close()
        Catch ex As Exception
            ok = False
        End Try
        Return ok

    End Function

    Private Function DateToCompactDate(ByVal DateIn As Date) As String

        ' The null date gives "18000101", which CompactDateToDate reads back unchanged.
        DateToCompactDate = Format$(DateIn, "yyyy") & Format$(DateIn, "MM") & Format$(DateIn, "dd")

    End Function

End Class
