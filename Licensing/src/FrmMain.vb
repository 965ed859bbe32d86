' Runs the license manager window. On load it creates the options, the tool collection and the
' text lookup. InitForm then sets captions and the controls that depend on admin rights, and
' FillForm reads licenses from the registry and fills the tool list. Opening a license file
' creates a second provider that pairs a file reader with a registry writer. Saving writes those
' licenses and then the per-tool check states, after which the registry is read again.
' _WaitForUserChanges is cleared around every refill of lvwProducts done by code, and a process
' without the administrator role cannot toggle tool checks.
Imports VALRETIA.Framework.Text

Public Class FrmMain

#Region "Members"
	''' <summary>
	''' Text lookup for the current language, used for every caption, message and column header in
	''' this form; its language is switched by the language menu.
	''' </summary>
	Private _MyNLS As NLS
	''' <summary>
	''' Shared error output for the text lookups. Every GetNLString call here passes it, and
	''' InitForm tests it right after the title lookup to fall back to PROG_TITLE.
	''' </summary>
	Private NLSErr As Integer

	Private _ProgOptions As MyProgramOptions
	''' <summary>
	''' Set by InitForm from the Windows role check. It gates the check-box handler, the preferences
	''' edit mode, the save button and the path and license-file groups.
	''' </summary>
	Private _IsRunAsAdmin As Boolean

    ''' <summary>
    ''' Suffix appended to the license group caption. InitForm fills it only for a process without
    ''' the administrator role, so for an admin it stays empty and the caption is the plain text.
    ''' </summary>
    Private _AdminHint As String = ""

    Private _MyTools As SEAddinTools
	''' <summary>
	''' Provider that reads licenses from the registry. FillForm and a forced reread replace it with
	''' a new one; a non-forced reread reuses the existing instance.
	''' </summary>
	Private _LicRegistryProvider As ToolLicenseProvider
    ''' <summary>
    ''' Set when a license file is opened. It pairs the file reader with a registry writer, and
    ''' StoreNewLicenses writes its licenses only while it is not Nothing.
    ''' </summary>
    Private _LicFileProvider As ToolLicenseProvider
	''' <summary>
	''' Guard flag. It is False while code rebuilds or re-checks lvwProducts, so the ItemCheck and
	''' ItemChecked handlers let programmatic changes through and do not enable save. It is True
	''' when the list waits for the user.
	''' </summary>
	Private _WaitForUserChanges As Boolean

    Private _MyPreferencesForm As Preferences
	Private _MyToolInfoForm As ToolInfo

	Private _LangToolStripItems As List(Of ToolStripMenuItem)

	Private Const PROG_TITLE As String = "SE Tools License manager"
	''' <summary>
	''' Tag of the first language menu entry. Choosing it stores an empty language preference, so
	''' the tools follow the host culture instead of a fixed language.
	''' </summary>
	Private Const USE_SE_CULTURE_TAG As String = "SolidEdge"

#End Region

#Region "Load / close"
    ''' <summary>
    ''' The order matters: the tools object must exist before the text object can take its culture,
    ''' and the global path display and tool list depend on both. The path display and its messages
    ''' run only when the tools object reports a non-empty tool path.
    ''' </summary>
    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim Config As ToolPrivateProperties

        ' I want a new instance of the toolconfig - do not mix with singleton derivation!
        _ProgOptions = New MyProgramOptions("") ' Get private & global options
        _MyTools = New SEAddinTools(My.Application.Info.DirectoryPath & "\Tools", False)

		_MyNLS = New VALRETIA.Framework.Text.NLS()
		_MyNLS.AppName = My.Application.Info.AssemblyName()
		_MyNLS.LangFilePath = My.Application.Info.DirectoryPath & "\Languages"
		' The text language follows the culture chosen by the tools object. On a load error the
		' message box reports it and says the default language is used.
		_MyNLS.Language = _MyTools.CultureInfos.Culture
		If _MyNLS.LastError <> "" Then
			MsgBox("Error while loading texts: " & vbCrLf & _MyNLS.LastError & vbCrLf & vbCrLf & "using default Language", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
		End If

		If _MyTools.ToolPath <> "" Then
			SetupGlobalPathDisplay(_MyTools)
			SetupButtonsDependentOnGlobal(_MyTools)
			ShowGlobalPathMessages(_MyTools)
		End If

		' The stored bounds are passed through WindowsForms.CorrectWindowPositions and then
		' applied to the form's top, left, width and height.
		Config = _ProgOptions.PrivateConfig
		' Form position and size
		WindowsForms.CorrectWindowPositions(Me, Config.MainFormTop, Config.MainFormLeft, _
			Config.MainFormWidth, Config.MainFormHeight)
		Me.Top = Config.MainFormTop
		Me.Left = Config.MainFormLeft
		Me.Width = Config.MainFormWidth
		Me.Height = Config.MainFormHeight

		' Last used directory
		If Config.LastUsedLicPath = "" Then
			' An empty last-used folder falls back to My Documents, which the license file dialog
			' then opens in.
			Config.LastUsedLicPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
		End If

		' The guard is off while InitForm and FillForm fill the list, so the check handlers treat
		' those check states as setup rather than user edits.
		_WaitForUserChanges = False
		InitForm(_MyTools)
		FillForm(_MyTools)
		_WaitForUserChanges = True

	End Sub
	''' <summary>
	''' Closing through the window frame saves position and size. The cancel button does the same
	''' itself because it ends the program with End.
	''' </summary>
	Private Sub Mainform_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		SaveFormPosition()
	End Sub

	Private Sub HelpToolStripMenuHelp_Click(sender As Object, e As EventArgs) Handles HelpToolStripMenuHelp.Click
		Dim LocaleString As String = "", HelpURL As String

		' An empty URL means no release help was found; the message then shows the base help path
		' instead of opening anything.
		HelpURL = _MyTools.ToolHelp.GetReleaseHelpURL(LocaleString)
		If HelpURL = "" Then
			MsgBox("Help not found in: " & _MyTools.ToolHelp.BaseHelpPath)
			Return
		End If
		Help.ShowHelp(Me, HelpURL)

	End Sub
#End Region

#Region "Controls"
	''' <summary>
	''' Any error from the dialog, the license load or the parent-folder lookup jumps to HandleErr
	''' and is reported with Err.Description. The last-used folder is updated and saved only when
	''' the load returned normally.
	''' </summary>
	Private Sub OpenFile_Click(sender As Object, e As EventArgs) Handles btnOpenFile.Click
		Dim Result As DialogResult
        On Error GoTo HandleErr

		OpenFileDialog.FileName = ""
		OpenFileDialog.Title = _MyNLS.GetNLString("MainForm.FileDialogTitle", NLSErr)
		OpenFileDialog.InitialDirectory = _ProgOptions.PrivateConfig.LastUsedLicPath
        Result = OpenFileDialog.ShowDialog()
		' Cancel leaves the previous file text, the licenses shown and the saved folder unchanged.
		If Result <> Windows.Forms.DialogResult.OK Then Return
        txtInputFile.Text = OpenFileDialog.FileName
        LoadLicensesFromFile(OpenFileDialog.FileName, _MyTools)

        btnSave.Focus()

		' The folder of the chosen file becomes the start folder of the next open dialog.
		_ProgOptions.PrivateConfig.LastUsedLicPath = System.IO.Directory.GetParent(OpenFileDialog.FileName).FullName
		_ProgOptions.SaveMyUserChanges()
		Return


HandleErr:
        MsgBox("Error while trying to read lic file: " & vbCrLf & Err.Description)

		Return
	End Sub

	''' <summary>
	''' A typed path is stored only if the directory exists. The display is refreshed in every case,
	''' so text for a missing folder is replaced by the saved path or the default text from
	''' GetPrefPathText.
	''' </summary>
	Private Sub txtGlobalPref_Leave(sender As Object, e As EventArgs) Handles txtGlobalPref.Leave
        If System.IO.Directory.Exists(txtGlobalPref.Text) Then
            _MyTools.GlobalPathInfos.SaveGlobalPath(txtGlobalPref.Text, _MyTools.ToolPath)
        End If

        SetupGlobalPathDisplay(_MyTools)
        SetupButtonsDependentOnGlobal(_MyTools)
    End Sub
	''' <summary>
	''' The dialog starts at the saved global path, or at the effective preferences path when
	''' nothing is saved, but only if the path exists and is online. Otherwise it starts at the My
	''' Computer special folder.
	''' </summary>
	Private Sub btnPreferencePath_Click(sender As Object, e As EventArgs) Handles btnPreferencePath.Click
		Dim Result As DialogResult

		FolderBrowserDialog.Reset()
		FolderBrowserDialog.Description = _MyNLS.GetNLString("MainForm.FolderDialogTitle", NLSErr)

        If (_MyTools.GlobalPathInfos.PathExists And Not _MyTools.GlobalPathInfos.PathIsOffline) Then
            FolderBrowserDialog.SelectedPath = _MyTools.GlobalPathInfos.SavedPreferencesPath
            If _MyTools.GlobalPathInfos.SavedPreferencesPath = "" Then
                FolderBrowserDialog.SelectedPath = _MyTools.GlobalPathInfos.PreferencesPath
            End If
        Else
            FolderBrowserDialog.SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.MyComputer)
        End If

        ' SendKeys.Send queues the keystrokes now; they are processed once ShowDialog runs its
        ' message loop, so they reach the folder dialog rather than this form.
        SendKeys.Send("{TAB}{TAB}{RIGHT}") ' to get the treeview - otherwize the expand must be from my computer node..

        Result = FolderBrowserDialog.ShowDialog()

        ' Cancel keeps the current global path and display.
        If Result <> DialogResult.OK Then Return

		_MyTools.GlobalPathInfos.SaveGlobalPath(FolderBrowserDialog.SelectedPath, _MyTools.ToolPath)
		' After saving, the text box shows the path that was actually stored, not the raw dialog
		' selection.
		txtGlobalPref.Text = _MyTools.GlobalPathInfos.SavedPreferencesPath

        SetupGlobalPathDisplay(_MyTools)
		SetupButtonsDependentOnGlobal(_MyTools)

    End Sub

    ''' <summary>
    ''' Saving an empty global path makes GetPrefPathText show the default text, since it treats an
    ''' empty saved path like the default one.
    ''' </summary>
    Private Sub BtnPrefReset_Click(sender As System.Object, e As System.EventArgs) Handles BtnPrefReset.Click
        _MyTools.GlobalPathInfos.SaveGlobalPath("", _MyTools.ToolPath)
        SetupGlobalPathDisplay(_MyTools)
        SetupButtonsDependentOnGlobal(_MyTools)
    End Sub

    ''' <summary>
    ''' Non-forced reread: the existing registry provider is reused instead of building a new one.
    ''' </summary>
    Private Sub ButtonReread_Click(sender As Object, e As EventArgs) Handles btnReread.Click
		RereadFromRegistry(_MyTools, False)

    End Sub



#End Region

#Region "Buttons"
    ''' <summary>
    ''' Unsaved changes are recognized by btnSave being enabled. Position is saved first because the
    ''' End statement stops the program at once, without raising FormClosing. A failed store only
    ''' shows the admin message; the program ends either way.
    ''' </summary>
    Private Sub ButtonAbbrechen_Click(sender As Object, e As EventArgs) Handles btnAbbrechen.Click
		SaveFormPosition()

		If btnSave.Enabled Then
			If MsgBox(_MyNLS.GetNLString("Save.AskSave", NLSErr), MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
				If Not StoreNewLicenses(_MyTools) Then
					MsgBox(_MyNLS.GetNLString("Errors.SaveNoAdmin", NLSErr), MsgBoxStyle.Exclamation)
				End If

			End If

			End
		End If

		End
	End Sub

	''' <summary>
	''' Storing comes first, then a reread with a new registry provider, so the list shows what the
	''' registry now holds. The reread also runs after a failed store, so the list drops the
	''' selection that was not saved.
	''' </summary>
	Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
		Dim aSuccess As Boolean

		aSuccess = StoreNewLicenses(_MyTools)
		RereadFromRegistry(_MyTools, True)
		If Not aSuccess Then
			MsgBox(_MyNLS.GetNLString("Errors.SaveNoAdmin", NLSErr), MsgBoxStyle.Exclamation)
			Return
		End If

		' After success both buttons are disabled, since the registry and the list now agree.
		btnReread.Enabled = False
		btnSave.Enabled = False

	End Sub

	''' <summary>
	''' With a selected row, the info form is filled with that tool's details and commands. With no
	''' selection it shows the tool path, the preferences path, release help and the list of all
	''' tools. The ToolInfo form is created once and reused, so GlobalInfo is cleared first to drop
	''' rows from the previous showing.
	''' </summary>
	Private Sub btnInfo_Click(sender As Object, e As EventArgs) Handles btnInfo.Click
		Dim TheToolKey As Integer, TheTool As SEAddinToolInfo, HelpURL As String, StartLink As String = ""
        Dim commandCount As Short, cmdInfoList As List(Of ToolCommandInfoHelper), cmdInfo As ToolCommandInfoHelper

        If _MyToolInfoForm Is Nothing Then
            _MyToolInfoForm = New ToolInfo
        End If

        _MyToolInfoForm.GlobalInfo.Clear()
		_MyToolInfoForm.ProgramOptions = _ProgOptions
		If lvwProducts.SelectedItems.Count > 0 Then
			' Row tags hold the tool key. Rows for license entries without a loaded tool carry a
			' key not found in _MyTools, which leads to the not-found message below.
			TheToolKey = lvwProducts.SelectedItems(0).Tag
			If _MyTools.ContainsKey(TheToolKey) Then
				TheTool = _MyTools.Item(TheToolKey)

				_MyToolInfoForm.Text = _MyNLS.GetNLString("ToolsInfo.ToolInfo", NLSErr, TheTool.AsmName)
				_MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.ToolName", NLSErr), TheTool.SEToolInfo.ToolName))

				_MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.FileVersion", NLSErr), TheTool.FileVersion))
				_MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.ToolInternalName", NLSErr), TheTool.SEToolInfo.ToolShortName))
				_MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.ToolDescription", NLSErr), TheTool.SEToolInfo.ToolDescription))
				_MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.ToolID", NLSErr), TheTool.SEToolInfo.ToolIndex.ToString))
				_MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.ToolLanguage", NLSErr), TheTool.SEToolInfo.DefaultLanguage))
				_MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.ToolLicense", NLSErr), GetLicenseString(TheTool)))

				' The tool is initialized with the preferences and local help paths before the
				' help URL and command data are read below.
				TheTool.DoInitialize(Nothing, Nothing, _MyTools.GlobalPathInfos.PreferencesPath, _MyTools.ToolHelp.LocalHelpPath)

				Dim HasLocalHtmlHelp As Boolean = (TheTool.ToolKeyIndex >= 100)

				HelpURL = ""
				Dim SetupVersion As New Version(TheTool.FileVersion)
				If HasLocalHtmlHelp Then
					HelpURL = _MyTools.ToolHelp.GetLocalHelpURL(TheTool.SEToolInfo.ToolShortName, TheTool.ToolHelpFile)
                Else
                    HelpURL = _MyTools.ToolHelp.GetCommandHelpURL(TheTool.SEToolInfo.ToolShortName, TheTool.SEToolInfo.ToolIndex, TheTool.ToolHelpFile, SetupVersion.Build, "", StartLink)
                End If

                ' When no URL was found, the help row shows "??" followed by the start link the
                ' help lookup returned.
                If HelpURL = "" Then
                    ' Maybe beta version then
                    _MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.GlobalNameHelp", NLSErr), "??" & StartLink))
                Else
                    _MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.GlobalNameHelp", NLSErr), HelpURL))
                End If
                _MyToolInfoForm.HelpLink = HelpURL
                _MyToolInfoForm.StartLink = StartLink

                commandCount = TheTool.CommandCount
                _MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.ToolCommands", NLSErr), commandCount.ToString))

                cmdInfoList = New List(Of ToolCommandInfoHelper)
                If TheTool.Commands.Count > 0 Then
                    ' The command, tooltip, status bar, group, icon and style collections are read
                    ' by the same index, so each needs CommandCount entries. The loop runs only
                    ' when Commands is not empty.
                    For Index As Short = 0 To commandCount - 1
                        cmdInfo = New ToolCommandInfoHelper
                        cmdInfo.ID = Index
                        cmdInfo.Command = TheTool.Commands(Index)
                        cmdInfo.Description = TheTool.ToolTipTexts(Index)
                        cmdInfo.Message = TheTool.StatusBarTexts(Index)
                        cmdInfo.Group = TheTool.Groups(Index)
                        cmdInfo.Icon = TheTool.Icons(Index)
                        cmdInfo.Style = TheTool.CommandStyles(Index)
                        cmdInfoList.Add(cmdInfo)
                    Next
                End If

                ' An invalid ID or version is added as an extra row holding the raw index or
                ' version value.
                If TheTool.SEToolInfo.HasValidID = False Then
                    _MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.WrongToolID", NLSErr, ""), TheTool.SEToolInfo.ToolIndex))
                End If
                If TheTool.SEToolInfo.HasValidVersion = False Then
                    _MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.WrongToolVersion", NLSErr, ""), TheTool.SEToolInfo.ToolSEVersion))

                End If

                _MyToolInfoForm.SetupCommandList(cmdInfoList, _MyNLS)
                _MyToolInfoForm.ShowDialog()


            Else
                MsgBox(_MyNLS.GetNLString("ToolsInfo.ToolNotFound", NLSErr), MsgBoxStyle.Exclamation)
            End If
        Else
            ' With no tools loaded only a message is shown, not the info form.
            _MyToolInfoForm.Text = _MyNLS.GetNLString("ToolsInfo.ToolsInfo", NLSErr, "")
            If _MyTools.Count > 0 Then
                _MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.GlobalNamePath", NLSErr), _MyTools.ToolPath))
                _MyToolInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(_MyNLS.GetNLString("ToolsInfo.GlobalNamePreferences", NLSErr), _MyTools.GlobalPathInfos.PreferencesPath))

                HelpURL = _MyTools.ToolHelp.GetReleaseHelpURL(StartLink)
                _MyToolInfoForm.HelpLink = HelpURL
                _MyToolInfoForm.StartLink = StartLink

                _MyToolInfoForm.SetupToolList(_MyTools.Tools, _MyNLS)

                _MyToolInfoForm.ShowDialog()
            Else
                MsgBox(_MyNLS.GetNLString("ToolsInfo.NoTools", NLSErr), MsgBoxStyle.Information)
            End If
        End If


    End Sub
#End Region

#Region "Menue"

    ''' <summary>
    ''' Attached in InitForm to each language item. The choice first goes to the tools' culture
    ''' settings. The help URLs and the NLS language are then taken from the culture those settings
    ''' produce. The form is rebuilt with the guard off, which also rebuilds this menu with new
    ''' items and handlers.
    ''' </summary>
    Private Sub ToolStripLang_Click(sender As Object, e As EventArgs)
		Dim LTag As String

		LTag = CType(sender, ToolStripMenuItem).Tag.ToString()
		If LTag = USE_SE_CULTURE_TAG Then LTag = ""
        _MyTools.CultureInfos.SetLanguagePreference(LTag)

        _MyTools.ToolHelp.SetupWebHelp(_MyTools.CultureInfos.Culture, _MyTools.CultureInfos.DefaultCulture, _
                                       InternetHelper.ToolsBaseURL)

        _MyNLS.Language = _MyTools.CultureInfos.Culture

        _WaitForUserChanges = False
        InitForm(_MyTools)
        FillForm(_MyTools)
        _WaitForUserChanges = True

    End Sub
#End Region

#Region "ListBox"
    ''' <summary>
    ''' Runs before a check changes. For a process without the administrator role, user clicks are
    ''' undone by restoring the current value. While the guard is off, code can still set checks
    ''' regardless of rights.
    ''' </summary>
    Private Sub lvwProducts_ItemCheck(sender As Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles lvwProducts.ItemCheck
		If _WaitForUserChanges And Not _IsRunAsAdmin Then
			e.NewValue = e.CurrentValue
		End If
	End Sub
	''' <summary>
	''' Runs after a check changed. A user change enables save and reread only for a tool that is
	''' free or licensed. Otherwise, or when the row key has no tool, the box is cleared again.
	''' </summary>
	Private Sub lvwProducts_ItemChecked(sender As Object, e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwProducts.ItemChecked
		Dim TKey As Integer, TTool As SEAddinToolInfo

		If Not _WaitForUserChanges Then Return
		TKey = CInt(e.Item.Tag)
		If _MyTools.ContainsKey(TKey) Then
			TTool = _MyTools.Item(TKey)
			' The condition reduces to: the tool does not need a license, or it is licensed.
			If TTool.NeedsLicense = False Or (TTool.NeedsLicense = True And TTool.IsLicensed) Then
				btnSave.Enabled = True
				btnReread.Enabled = True
			Else
				e.Item.Checked = False

			End If
		Else
			e.Item.Checked = False
		End If

	End Sub
	''' <summary>
	''' Enables and highlights the preferences button for tools with global preferences. It does
	''' nothing while the button is hidden, which SetupButtonsDependentOnGlobal does for an offline
	''' network path or a path changed to default.
	''' </summary>
	Private Sub lvwProducts_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles lvwProducts.SelectedIndexChanged
		Dim TKey As Integer
		Dim TTool As SEAddinToolInfo

		If Not BtnPreferences.Visible Then Return
		If lvwProducts.SelectedItems.Count = 0 Then Return
		TKey = CInt(lvwProducts.SelectedItems(0).Tag)
		If _MyTools.ContainsKey(TKey) Then
			TTool = _MyTools.Item(TKey)
			BtnPreferences.Enabled = TTool.ToolHasGlobalPrefs
			If BtnPreferences.Enabled Then
				BtnPreferences.BackColor = SystemColors.MenuHighlight

			Else
				BtnPreferences.BackColor = SystemColors.Control
			End If

        End If ' Not Tools.ContainsKey

    End Sub
    ''' <summary>
    ''' The preferences form is built once and reused. Nothing is shown for an unknown key or a tool
    ''' without global preference types. EditMode follows the admin state, and ShowDialog is skipped
    ''' when InitForm could not initialize the form.
    ''' </summary>
    Private Sub BtnPreferences_Click(sender As Object, e As EventArgs) Handles BtnPreferences.Click

        Dim TKey As Integer

        If lvwProducts.SelectedItems.Count <= 0 Then Return
        TKey = CInt(lvwProducts.SelectedItems(0).Tag)

        If _MyPreferencesForm Is Nothing Then
            _MyPreferencesForm = New Preferences
        End If

        If (Not _MyTools.ContainsKey(TKey) OrElse _MyTools.Item(TKey).ToolGlobalPrefTypes.Count <= 0) Then Return

		_MyPreferencesForm.ProgramOptions = _ProgOptions
		_MyPreferencesForm.Tools = _MyTools
		_MyPreferencesForm.ToolKey = TKey

		_MyPreferencesForm.MsgNLS = _MyNLS
		_MyPreferencesForm.EditMode = _IsRunAsAdmin

		_MyPreferencesForm.InitForm()
		If Not _MyPreferencesForm.IsInitialized Then Return

        _MyPreferencesForm.ShowDialog()

    End Sub
#End Region

#Region "Version Messages"
    ''' <summary>
    ''' Also runs whenever InitForm changes Checked, since these handlers are not guarded by
    ''' _WaitForUserChanges. The per-user box is usable only while the all-users box is checked.
    ''' </summary>
    Private Sub CbxShowNewVersion_CheckedChanged(sender As Object, e As EventArgs) Handles CbxShowNewVersion.CheckedChanged
        ToolsPreferences.ChangeVersionMessageHidden(CbxShowNewVersion.Checked)


        CbxUserShowNewVersion.Enabled = CbxShowNewVersion.Checked

    End Sub

    Private Sub CbxUserShowNewVersion_CheckedChanged(sender As Object, e As EventArgs) Handles CbxUserShowNewVersion.CheckedChanged
        ToolsPreferences.ChangeUserVersionMessageHidden(CbxUserShowNewVersion.Checked)
    End Sub
#End Region

#Region "Initialize form"
    ''' <summary>
    ''' Uses the token of the current Windows identity. Under UAC, a process started without
    ''' elevation reports False even for an administrator account.
    ''' </summary>
    Private Function GetIsRunAsAdmin() As Boolean
        Dim IsAdmin As Boolean
        Dim rights As New Security.Principal.WindowsPrincipal(Security.Principal.WindowsIdentity.GetCurrent)
        IsAdmin = rights.IsInRole(Security.Principal.WindowsBuiltInRole.Administrator)
        Return IsAdmin

    End Function

    ''' <summary>
    ''' Called on load and after each language change, so everything here must be repeatable. The
    ''' admin state is re-evaluated, the language menu is cleared and rebuilt, and all captions are
    ''' fetched again in the current language. A host main version of 0 disables most actions.
    ''' </summary>
    Private Sub InitForm(Tools As SEAddinTools)
		Dim ToolStripI As ToolStripMenuItem
		Dim PossibleLanguages As List(Of KeyValuePair(Of String, String)), Lan As KeyValuePair(Of String, String)
		Dim ProgTitle As String

		_IsRunAsAdmin = GetIsRunAsAdmin

        ToolStripMenuLang.DropDownItems.Clear()

        If Tools.SEMainVersion = 0 Then
            btnInfo.Enabled = False
            BtnPreferences.Enabled = False
            btnOpenFile.Enabled = False
            BtnPrefReset.Enabled = False
            CbxShowNewVersion.Enabled = False
            CbxUserShowNewVersion.Enabled = False
            ToolStripMenuLang.Enabled = False
            HelpToolStripMenuHelp.Enabled = False
        End If

        PossibleLanguages = GetPossibleLanguages(Tools, _MyNLS.LangFilePath)
		' Errors while building the language menu are caught and ignored, leaving the entries
		' added so far.
		Try
			For Each Lan In PossibleLanguages
				ToolStripI = New ToolStripMenuItem
				ToolStripI.Text = Lan.Value
				ToolStripI.Tag = Lan.Key
				' The host-culture entry is checked when the tools follow the host culture, and
				' then no other entry is checked. Otherwise the entry whose tag equals the current
				' NLS language is checked.
				If Lan.Key = USE_SE_CULTURE_TAG Then
					ToolStripI.Checked = Tools.CultureInfos.UseCultureFromSolidEdge
				Else
					If Not Tools.CultureInfos.UseCultureFromSolidEdge Then
						ToolStripI.Checked = (Lan.Key = _MyNLS.Language)
					End If
				End If
				ToolStripMenuLang.DropDownItems.Add(ToolStripI)
				AddHandler ToolStripI.Click, AddressOf ToolStripLang_Click
			Next
		Catch ex As Exception
		End Try

		ProgTitle = _MyNLS.GetNLString("MainForm.Title", NLSErr)
		' A failed title lookup leaves NLSErr above 0, and the built-in title is used instead.
		If NLSErr > 0 Then
			ProgTitle = PROG_TITLE
		End If
		If Not _IsRunAsAdmin Then
			_AdminHint = ". " & _MyNLS.GetNLString("MainForm.NoAdmin", NLSErr)
		End If

        ' Example caption: title, a dash, the setup version, two spaces, the application version
        ' in parentheses, then [Admin]; a process without the administrator role ends with []
        ' instead.
        Me.Text = ProgTitle & " - " & _MyTools.SetupVersion.ToString & "  (" & My.Application.Info.Version.ToString & ") " & IIf(_IsRunAsAdmin, "[Admin]", "[]").ToString

        gboxPreferences.Enabled = _IsRunAsAdmin
        gboxReadLicense.Enabled = _IsRunAsAdmin

        If Not _IsRunAsAdmin Then gboxLicenses.ForeColor = Color.Crimson
		' Save follows the admin state here but is turned off again further down, so it starts
		' disabled until a change is made.
		btnSave.Enabled = _IsRunAsAdmin
		ToolStripMenuLang.Text = _MyNLS.GetNLString("MainForm.LanguageMenu", NLSErr)
        HelpToolStripMenuHelp.Text = _MyNLS.GetNLString("MainForm.HelpMenu", NLSErr)

        LblNewVersionMessage.Text = _MyNLS.GetNLString("MainForm.ShowNewVersionInSE", NLSErr) ' "Show SE ToolAuto update info"
        CbxShowNewVersion.Text = _MyNLS.GetNLString("MainForm.ShowAllUsersVersionMessage", NLSErr) ' "All Users"

        ' The version message boxes show the stored hidden flags inverted, and the all-users box
        ' is editable only by an admin.
        If Tools.SEMainVersion > 0 Then
            CbxShowNewVersion.Checked = Not (ToolsPreferences.IsVersionMessageHidden())
            CbxShowNewVersion.Enabled = _IsRunAsAdmin
            CbxUserShowNewVersion.Text = My.User.Name
            CbxUserShowNewVersion.Checked = Not (ToolsPreferences.IsUserVersionMessageHidden())
            CbxUserShowNewVersion.Enabled = CbxShowNewVersion.Checked
        End If

        If Tools.SEMainVersion <> 0 Then
            Dim VersionInfo As String
            Dim PrintSetupVersion As String
            Dim PrintSEVersion As String

            VersionInfo = ""
            If Tools.SetupVersion IsNot Nothing Then
                PrintSetupVersion = ""
                PrintSEVersion = ""
                ' NewVersionAvailable fills the two print strings, and a True result gives red
                ' text. A False result with both strings empty means the installation is current
                ' and is shown in green. A non-empty string, where "?" means no version
                ' information, also turns the label red and adds a message. The host and setup
                ' messages are joined by a comma.
                If Tools.ToolVersionInfo.NewVersionAvailable(Tools.SetupVersion, Tools.SEVersion, PrintSetupVersion, PrintSEVersion) Then
                    labInstalledSEVersion.ForeColor = Color.Red
                ElseIf PrintSEVersion = "" And PrintSetupVersion = "" Then
                    labInstalledSEVersion.ForeColor = Color.Green
                    VersionInfo = _MyNLS.GetNLString("MainForm.ValidVersion", NLSErr, PrintSetupVersion)
                End If

                If PrintSEVersion <> "" Then
                    labInstalledSEVersion.ForeColor = Color.Red
                    If PrintSEVersion = "?" Then
                        VersionInfo = "Solid Edge " & _MyNLS.GetNLString("MainForm.NoVersionInfo", NLSErr) ' "VersionINFO"
                    Else
                        VersionInfo = _MyNLS.GetNLString("MainForm.NewSolidEdgeMP", NLSErr, PrintSEVersion)
                    End If
                End If

                If PrintSetupVersion <> "" Then
                    labInstalledSEVersion.ForeColor = Color.Red
                    If VersionInfo <> "" Then VersionInfo &= ", "
                    If PrintSetupVersion = "?" Then
                        VersionInfo &= "VAR SE Tools " & _MyNLS.GetNLString("MainForm.NoVersionInfo", NLSErr) ' "VersionINFO"
                    Else
                        VersionInfo &= _MyNLS.GetNLString("MainForm.NewVersion", NLSErr, PrintSetupVersion)
                    End If
                End If
            End If
            ' The computer line carries the computer name, the host version and the version
            ' message built above.
            labInstalledSEVersion.Text = _MyNLS.GetNLString("MainForm.ComputerInfo", NLSErr, My.Computer.Name, _MyTools.SEVersion.ToString, VersionInfo)
        Else ' SEMainVersion = 0
            labInstalledSEVersion.Text = _MyNLS.GetNLString("MainForm.ComputerInfoSEUnknown", NLSErr, My.Computer.Name)
            labInstalledSEVersion.ForeColor = Color.Red
        End If

        gboxPreferences.Text = _MyNLS.GetNLString("MainForm.GroupGlobalPreferences", NLSErr)

        gboxReadLicense.Text = _MyNLS.GetNLString("MainForm.GroupReadLic", NLSErr)
		txtInputFile.Text = _MyNLS.GetNLString("MainForm.FileReadText", NLSErr)
		gboxLicenses.Text = _MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr) & _AdminHint
		labVersion.Text = _MyNLS.GetNLString("MainForm.LableVersion", NLSErr, "?")
		labLicType.Text = _MyNLS.GetNLString("MainForm.LableLicType", NLSErr, "?")
        labVonBis.Text = ""


        ' Enter triggers save, and Escape triggers the cancel button, which ends the program.
        Me.AcceptButton = btnSave
        Me.CancelButton = btnAbbrechen

		ToolTip1.SetToolTip(btnPreferencePath, _MyNLS.GetNLString("MainForm.BtnGlobPathTip", NLSErr))
        BtnPrefReset.Text = _MyNLS.GetNLString("MainForm.BtnResetGlobal", NLSErr)
        ToolTip1.SetToolTip(BtnPrefReset, _MyNLS.GetNLString("MainForm.BtnResetGlobalTip", NLSErr))
        ToolTip1.SetToolTip(btnOpenFile, _MyNLS.GetNLString("MainForm.BtnLicFileTip", NLSErr))
		btnAbbrechen.Text = _MyNLS.GetNLString("MainForm.BtnAbort", NLSErr)
		ToolTip1.SetToolTip(btnAbbrechen, _MyNLS.GetNLString("MainForm.BtnAbortTip", NLSErr))
		btnReread.Enabled = False
		btnReread.Text = _MyNLS.GetNLString("MainForm.BtnReread", NLSErr)
		ToolTip1.SetToolTip(btnReread, _MyNLS.GetNLString("MainForm.BtnRereadTip", NLSErr))
		btnSave.Enabled = False
		btnSave.Text = _MyNLS.GetNLString("MainForm.BtnSave", NLSErr)
		ToolTip1.SetToolTip(btnSave, _MyNLS.GetNLString("MainForm.BtnSaveTip", NLSErr))
		btnInfo.Text = _MyNLS.GetNLString("MainForm.BtnInfo", NLSErr)
		ToolTip1.SetToolTip(btnInfo, _MyNLS.GetNLString("MainForm.BtnInfoTip", NLSErr))
        ToolTip1.SetToolTip(BtnPreferences, _MyNLS.GetNLString("MainForm.BtnPreferencesTip", NLSErr))

        ' Legend colors match the row colors used by DisplayLicenseModel: light blue for licensed,
        ' wheat for not licensed, light green for free and light pink for errors.
        TextBoxLicense.Text = _MyNLS.GetNLString("MainForm.ListLegendLicensed", NLSErr)
        TextBoxLicense.BackColor = Color.LightBlue

        TextBoxNoLicense.Text = _MyNLS.GetNLString("MainForm.ListLegendNotLicensed", NLSErr)
        TextBoxNoLicense.BackColor = Color.Wheat

        TextBoxFree.Text = _MyNLS.GetNLString("MainForm.ListLegendFree", NLSErr)
        TextBoxFree.BackColor = Color.LightGreen

        TextBoxError.Text = _MyNLS.GetNLString("MainForm.ListLegendError", NLSErr)
        TextBoxError.BackColor = Color.LightPink


        If Tools.SEMainVersion = 0 Then
            btnOpenFile.Enabled = False
            labInstalledSEVersion.ForeColor = Color.DarkRed
        End If

        BtnPreferences.Visible = True
    End Sub
    ''' <summary>
    ''' Returns the saved global path. It returns the default text in parentheses when nothing is
    ''' saved or the saved path equals the default one.
    ''' </summary>
    Private Function GetPrefPathText() As String
        Dim retString As String

        If _MyTools.GlobalPathInfos.SavedPreferencesPath = "" Or _MyTools.GlobalPathInfos.SavedPreferencesPath = _MyTools.GlobalPathInfos.DefaultPreferencesPath Then

            retString = String.Format("({0})", _MyNLS.GetNLString("MainForm.GlobalPathDefaultText", NLSErr))
        Else
            retString = _MyTools.GlobalPathInfos.SavedPreferencesPath
        End If

        Return retString

    End Function

#End Region

#Region "SaveProgramOptions"
    ''' <summary>
    ''' Copies the current bounds into the private config, passes them through
    ''' CorrectWindowPositions and persists the user options with SaveMyUserChanges.
    ''' </summary>
    Private Sub SaveFormPosition()
		Dim Config As ToolPrivateProperties

		Config = _ProgOptions.PrivateConfig
		Config.MainFormTop = Me.Top
		Config.MainFormLeft = Me.Left
		Config.MainFormHeight = Me.Height
		Config.MainFormWidth = Me.Width
		WindowsForms.CorrectWindowPositions(Me, Config.MainFormTop, Config.MainFormLeft, _
			Config.MainFormWidth, Config.MainFormHeight)
		_ProgOptions.SaveMyUserChanges()

	End Sub
#End Region

#Region "Fill form"

    ''' <summary>
    ''' Does nothing when the host main version is 0. Without a tool path it reports the tool
    ''' errors, disables info and stops. Otherwise it loads the available tools, assigns licenses
    ''' from a new registry provider, initializes the tools and shows the license model.
    ''' </summary>
    Private Sub FillForm(Tools As SEAddinTools)
		Dim TInError As String = ""

		If Tools.SEMainVersion > 0 Then

			If Tools.ToolPath = "" Then
				TInError = _MyNLS.GetNLString("ToolsInfo.NoTools", NLSErr)
				MsgBox(_MyNLS.GetNLString("MainForm.NoTools", NLSErr, _MyTools.ToolErrors), MsgBoxStyle.Exclamation)
				btnInfo.Enabled = False
				Return
			Else

				' The requested product version is the host main version with minor 0; for
				' example, main version 7 gives 7.0.
				_LicRegistryProvider = New ToolLicenseProvider(New LicenseRegistryReader(Tools.SEVersion), Nothing, New System.Version(Tools.SEMainVersion, 0))

				' Loading, license assignment and initialization run in this order.
				' RereadFromRegistry and LoadLicensesFromFile likewise assign licenses before
				' initializing the tools.
				Tools.LoadSETools() ' that are available
				Tools.AssignToolLicenses(_LicRegistryProvider)
				Tools.IntializeTools(Nothing, Nothing, False, _MyNLS)

				If Tools.ToolErrors <> "" Then
					MsgBox(_MyNLS.GetNLString("MainForm.ToolError", NLSErr) & vbCrLf & Tools.ToolErrors, MsgBoxStyle.Exclamation)
				End If

			End If

            ' The full display needs a tool path, valid licenses and a requested major version
            ' above 0. Enabled states are refreshed before the display so the check boxes reflect
            ' them, and the first row is then selected. Otherwise the model is shown with
            ' TInError.
            If Tools.ToolPath <> "" And Tools.LicenseProvider.LicenseSource.HasValidLicenses And Tools.LicenseProvider.RequestedProductVersion.Major > 0 Then
                ' We have registered tools and a license..
                gboxLicenses.Text = _MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr) & _AdminHint

                Tools.RefreshAllEnabled(Tools.SEVersion.Major)

                DisplayLicenseModel(Tools.LicenseProvider, "")
                lvwProducts.Items(0).Selected = True
            Else
                gboxLicenses.Text = _MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr) & _AdminHint
                DisplayLicenseModel(Tools.LicenseProvider, TInError)
            End If

        End If


    End Sub


    ''' <summary>
    ''' And binds tighter than Or, so the button is hidden when the path is both on the network and
    ''' offline, or whenever it was changed to the default.
    ''' </summary>
    Private Sub SetupButtonsDependentOnGlobal(tools As SEAddinTools)
        If tools.GlobalPathInfos.PathIsOnNetwork And tools.GlobalPathInfos.PathIsOffline Or tools.GlobalPathInfos.PathChangedToDefault Then
            BtnPreferences.Enabled = False
            BtnPreferences.Visible = False
        Else
            BtnPreferences.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' The color checks run in order and later ones override earlier ones: an existing path is pale
    ''' green, a network path beige, an offline path blanched almond with an offline tooltip. A
    ''' missing path gets light coral and a not-found tooltip. The tooltip is cleared first so an
    ''' old warning does not linger.
    ''' </summary>
    Private Sub SetupGlobalPathDisplay(tools As SEAddinTools)

        txtGlobalPref.Text = GetPrefPathText()
        ToolTip1.SetToolTip(txtGlobalPref, "")
        If tools.GlobalPathInfos.PathExists Then
            txtGlobalPref.BackColor = Color.PaleGreen

            If tools.GlobalPathInfos.PathIsOnNetwork Then
                txtGlobalPref.BackColor = Color.Beige
            End If

            If tools.GlobalPathInfos.PathIsOffline Then
                txtGlobalPref.BackColor = Color.BlanchedAlmond
                ToolTip1.SetToolTip(txtGlobalPref, _MyNLS.NLTranslate("MainForm", "TbxGlobalPrefOfflineTip", tools.GlobalPathInfos.PathIsOffline))
            End If
        Else
            txtGlobalPref.BackColor = Color.LightCoral
            ToolTip1.SetToolTip(txtGlobalPref, _MyNLS.NLTranslate("MainForm", "TbxGlobalPrefPathNotFoundTip"))
        End If

    End Sub

    ''' <summary>
    ''' Shows messages only when the global path does not exist. An offline network path gives the
    ''' offline message with its hours. A path changed to default gives that message, plus an error
    ''' if the default folder is missing. A local path equal to the default warns only when the
    ''' folder is missing. Any other local path asks whether to switch to the default. A missing
    ''' network path that is neither offline nor changed to default shows nothing.
    ''' </summary>
    Private Sub ShowGlobalPathMessages(tools As SEAddinTools)
        If tools.GlobalPathInfos.PathExists Then
            Return
        End If

        If tools.GlobalPathInfos.PathIsOnNetwork And tools.GlobalPathInfos.PathIsOffline Then
            MsgBox(_MyNLS.GetNLString("Errors.GlobalPathOffline", NLSErr, tools.GlobalPathInfos.OfflineHours.ToString), MsgBoxStyle.Exclamation)
        Else
            If tools.GlobalPathInfos.PathChangedToDefault Then
                MsgBox(_MyNLS.GetNLString("Errors.GlobalPathUseDefault", NLSErr), MsgBoxStyle.Exclamation)
                ' Check if the directory exists
                If Not (IO.Directory.Exists(tools.GlobalPathInfos.PreferencesPath)) Then
                    MsgBox(_MyNLS.GetNLString("Errors.GlobalDefaultPathError", NLSErr), MsgBoxStyle.Exclamation)
                End If
            Else
                If Not tools.GlobalPathInfos.PathIsOnNetwork Then
                    If tools.GlobalPathInfos.PreferencesPath = tools.GlobalPathInfos.DefaultPreferencesPath Then
                        If Not (IO.Directory.Exists(tools.GlobalPathInfos.PreferencesPath)) Then
                            MsgBox(_MyNLS.GetNLString("Errors.GlobalDefaultPathError", NLSErr), MsgBoxStyle.Exclamation)
                        End If
                    Else
                        If MsgBox(_MyNLS.GetNLString("Errors.GlobalPathNotFound", NLSErr), MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            ' Answering yes stores the default path, and the display and button
                            ' state are refreshed to match.
                            tools.GlobalPathInfos.SaveGlobalPath(tools.GlobalPathInfos.DefaultPreferencesPath, tools.ToolPath)

                            txtGlobalPref.Text = tools.GlobalPathInfos.SavedPreferencesPath
                            SetupGlobalPathDisplay(tools)
                            SetupButtonsDependentOnGlobal(tools)

                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets the file text and reassigns licenses from the registry provider, which is new only
    ''' when forceReread is set. Valid licenses leave both buttons disabled. Otherwise the error
    ''' text is shown and reread stays available while save stays off. The guard is off for the
    ''' whole refill.
    ''' </summary>
    Private Sub RereadFromRegistry(tools As SEAddinTools, forceReread As Boolean)
		_WaitForUserChanges = False
		txtInputFile.Text = _MyNLS.GetNLString("MainForm.FileReadText", NLSErr)
        If forceReread Then
            _LicRegistryProvider = New ToolLicenseProvider(New LicenseRegistryReader(tools.SEVersion), Nothing, New System.Version(tools.SEMainVersion, 0))
        End If
        tools.AssignToolLicenses(_LicRegistryProvider)

        tools.IntializeTools(Nothing, Nothing, False, _MyNLS)
        tools.RefreshAllEnabled(tools.SEMainVersion)

        If tools.LicenseProvider.LicenseSource.HasValidLicenses Then
            DisplayLicenseModel(tools.LicenseProvider, "")
            btnReread.Enabled = False
            btnSave.Enabled = False
        Else
            DisplayLicenseModel(tools.LicenseProvider, tools.LicenseProvider.LicenseSource.LicenseErrorText)
            btnReread.Enabled = True
            btnSave.Enabled = False 'cannot store erroneous licenses

        End If
        gboxLicenses.Text = _MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr) & _AdminHint

		_WaitForUserChanges = True

	End Sub


	''' <summary>
	''' With a license file loaded, its license type is mapped to the writer's enum, with any other
	''' type becoming Undefined, and written through the file provider's registry writer. The tool
	''' check states are saved only if that write succeeded. Without a file, only the check states
	''' are saved. Normal licenses are written without start and end dates; the other types include
	''' them.
	''' </summary>
	Private Function StoreNewLicenses(tools As SEAddinTools) As Boolean
		Dim RetVal As Boolean, WType As ILicenseProviderWriter.ELicenseType

		If _LicFileProvider IsNot Nothing Then
            'we have licenses from the file:
            Select Case _LicFileProvider.LicenseSource.LicenseType
                Case ILicenseProviderReader.ELicenseType.Normal
                    WType = ILicenseProviderWriter.ELicenseType.Normal
                Case ILicenseProviderReader.ELicenseType.Demo
                    WType = ILicenseProviderWriter.ELicenseType.Demo
                Case ILicenseProviderReader.ELicenseType.Subscription
                    WType = ILicenseProviderWriter.ELicenseType.Subscription
                Case Else
                    WType = ILicenseProviderWriter.ELicenseType.Undefined
            End Select

            If WType = ILicenseProviderWriter.ELicenseType.Normal Then
                RetVal = _LicFileProvider.LicenseDestination.WriteLicenses(tools.SEVersion, tools.ToolsLicensedCount, _
                      WType, _LicFileProvider.LicenseSource.LicenseCount _
                      , _LicFileProvider.LicenseSource.LicenseInfos)
            Else
                RetVal = _LicFileProvider.LicenseDestination.WriteLicenses(tools.SEVersion, tools.ToolsLicensedCount, _
                    WType, _LicFileProvider.LicenseSource.LicenseCount, _LicFileProvider.LicenseSource.LicenseStart _
                    , _LicFileProvider.LicenseSource.LicenseEnd, _LicFileProvider.LicenseSource.LicenseInfos)
            End If

            If RetVal Then RetVal = SaveToolChecksToReg(tools)

        Else
            'we do not have new licenses, but only tool selections for existing licenses:
            RetVal = SaveToolChecksToReg(_MyTools)
		End If
		' The guard is left on in both branches, whatever its state was on entry.
		_WaitForUserChanges = True

		Return RetVal

	End Function

    ''' <summary>
    ''' Copies row check states to the tools, matched by row tag. Only keys of 100 or more and tools
    ''' with an available license are touched. A tool built for a host version other than the main
    ''' one is disabled even if checked; for example, tool version 6 under main version 7 is
    ''' disabled, while version 0 follows the check box. Exceptions on a row are swallowed so the
    ''' remaining rows are still handled.
    ''' </summary>
    Private Function SaveToolChecksToReg(TheTools As SEAddinTools) As Boolean
        Dim RetVal As Boolean = True, TheKey As Integer, SEVersion As Integer

        For TheIndex As Integer = 0 To lvwProducts.Items.Count - 1
            TheKey = CInt(lvwProducts.Items(TheIndex).Tag)
            Try
                If TheTools.Count > 0 And TheTools.ContainsKey(TheKey) Then
                    SEVersion = TheTools.Item(TheKey).SEToolInfo.ToolSEVersion
                    If TheKey >= 100 Or TheTools.Item(TheKey).LicenseStatus = ILicenseProvider.ELicenseStatus.LicenseAvailable Then
                        If SEVersion = 0 Or SEVersion = TheTools.SEMainVersion Then
                            TheTools.Item(TheKey).SetEnabled(lvwProducts.Items(TheIndex).Checked)
                        Else
                            TheTools.Item(TheKey).SetEnabled(False)
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
        Next

        Return RetVal

    End Function


    ''' <summary>
    ''' Builds the file provider with the full host version and a registry writer. Licenses are
    ''' applied to the tools only when the file lists at least one tool. If the file lists none but
    ''' its licenses are valid, only the group caption changes.
    ''' </summary>
    Private Sub LoadLicensesFromFile(inputFile As String, tools As SEAddinTools)

        _LicFileProvider = New ToolLicenseProvider(New LicenseFileReader(inputFile, tools.SEVersion), New LicenseRegistryWriter(tools.SEVersion), tools.SEVersion)

        _WaitForUserChanges = False

        gboxLicenses.Text = _MyNLS.GetNLString("MainForm.GroupLicsFile", NLSErr) & _AdminHint

        If _LicFileProvider.LicenseSource.LicenseToolsCount > 0 Then
            btnSave.Enabled = True
            btnReread.Enabled = True

            tools.AssignToolLicenses(_LicFileProvider)
            tools.IntializeTools(Nothing, Nothing, False, _MyNLS)
            tools.RefreshAllEnabled(tools.SEMainVersion)
            DisplayLicenseModel(tools.LicenseProvider, "")
        End If


        ' Invalid file licenses turn save off and reread on. A file major version below the host
        ' main version shows the version message; any other failure shows the provider's error
        ' text.
        If Not _LicFileProvider.LicenseSource.HasValidLicenses Then
            btnReread.Enabled = True
            btnSave.Enabled = False
            gboxLicenses.Text = _MyNLS.GetNLString("MainForm.GroupLicsFileError", NLSErr) & _AdminHint
            If _LicFileProvider.LicenseSource.LicenseProductVersion.Major < tools.SEMainVersion Then
                DisplayLicenseModel(tools.LicenseProvider, _MyNLS.GetNLString("MainForm.InvalidSolidEdgeVersion", NLSErr, _LicFileProvider.LicenseSource.LicenseProductVersion.Major.ToString))
            Else
                DisplayLicenseModel(tools.LicenseProvider, _LicFileProvider.LicenseErrorText)

                btnSave.Enabled = False ' No file licenses => No saving
            End If

        End If

        _WaitForUserChanges = True

    End Sub

    ''' <summary>
    ''' Sets the version, type and date labels from the provider, then rebuilds lvwProducts in three
    ''' passes: license entries from the source, tools that need a license they do not have, and
    ''' tools with keys from 100 up. An Undefined type clears the list and returns before the
    ''' passes.
    ''' </summary>
    Private Sub DisplayLicenseModel(licenses As ILicenseProvider, ErrorString As String)
        Dim Item As ListViewItem, COp As System.Nullable(Of Integer)
        Dim ltext As String = ""
        labVersion.ForeColor = Color.Black
        labLicType.ForeColor = Color.Black
        labVonBis.ForeColor = Color.Black


        ' Version label cases: a license major below 1, or equal to the requested major, shows the
        ' requested version. Any other value shows both; for example, license major 6 with
        ' requested 7.0 gives "6  ((7.0))". Invalid licenses add an error suffix in red.
        If Not (licenses.RequestedProductVersion.Major = 0) Then
            COp = licenses.LicenseSource?.LicenseProductVersion.Major
            Select Case COp.Value
                Case < 1
                    labVersion.Text = _MyNLS.GetNLString("MainForm.LableVersion", NLSErr, licenses.RequestedProductVersion.ToString)
                Case Is = licenses.RequestedProductVersion.Major
                    labVersion.Text = _MyNLS.GetNLString("MainForm.LableVersion", NLSErr, licenses.RequestedProductVersion.ToString)
                Case Else
                    ltext = COp.Value.ToString & "  (" & "(" & licenses.RequestedProductVersion.ToString & "))"
                    labVersion.Text = _MyNLS.GetNLString("MainForm.LableVersion", NLSErr, ltext)
            End Select
            If Not (licenses.LicenseSource.HasValidLicenses) Then
                labVersion.Text &= ":: Error"
                labVersion.ForeColor = Color.Red
            End If
        Else
            labVersion.Text = _MyNLS.GetNLString("MainForm.LableVersion", NLSErr, "?")
        End If

        With licenses.LicenseSource
            Select Case .LicenseType
                Case ILicenseProviderReader.ELicenseType.Demo
                    labLicType.Text = _MyNLS.GetNLString("MainForm.LableLicType", NLSErr, .LicenseType.ToString)
                    labVonBis.Text = _MyNLS.GetNLString("MainForm.LableLicDates", NLSErr, FormatDateTime(.LicenseStart, DateFormat.ShortDate), FormatDateTime(.LicenseEnd, DateFormat.ShortDate))

                    Dim MyTestDaysLeft As Integer = .GetDaysToLicenseEnd(Now)
                    ToolTip1.SetToolTip(labVonBis, _MyNLS.GetNLString("MainForm.LableLicDaysLeft", NLSErr, MyTestDaysLeft.ToString))
                    ' Adding one day to the end makes the end date inclusive: an end at 00:00 of
                    ' day 10 stays valid until day 11 begins. Inside the window the text is green,
                    ' turning orange-red when the days left are at or below the provider's warning
                    ' threshold.
                    If Now >= .LicenseStart And Now < .LicenseEnd.AddDays(1) Then
                        labLicType.ForeColor = Color.Green
                        labVonBis.ForeColor = Color.Green
                        If MyTestDaysLeft <= licenses.LicenseWarnThreshold Then
                            labVonBis.ForeColor = Color.OrangeRed
                        End If
                    Else
                        labVonBis.Text = _MyNLS.GetNLString("MainForm.LableTestExpired", NLSErr, FormatDateTime(.LicenseStart, DateFormat.ShortDate), FormatDateTime(.LicenseEnd, DateFormat.ShortDate))
                        labLicType.ForeColor = Color.Red
                        labVonBis.ForeColor = Color.Red
                    End If
                Case ILicenseProviderReader.ELicenseType.Subscription
                    labLicType.Text = _MyNLS.GetNLString("MainForm.LableLicType", NLSErr, .LicenseType.ToString)

                    Dim SubLicCount As Integer = .LicenseCount
                    Dim SubDaysLeft As Integer = .GetDaysToLicenseEnd(Now)
                    labVonBis.Text = _MyNLS.GetNLString("MainForm.LableLicSubscrDates", NLSErr, SubLicCount, FormatDateTime(.LicenseEnd, DateFormat.ShortDate), SubDaysLeft.ToString)
                    ToolTip1.SetToolTip(labVonBis, _MyNLS.GetNLString("MainForm.LableLicDaysLeft", NLSErr, SubDaysLeft.ToString))

                    If Now >= .LicenseStart And Now < .LicenseEnd.AddDays(1) Then
                        labLicType.ForeColor = Color.Green
                        labVonBis.ForeColor = Color.Green
                        If SubDaysLeft <= licenses.LicenseWarnThreshold Then
                            labVonBis.ForeColor = Color.OrangeRed
                        End If
                    Else
                        labLicType.ForeColor = Color.Red
                        labVonBis.ForeColor = Color.Red
                    End If
                Case ILicenseProviderReader.ELicenseType.Normal
                    labLicType.Text = _MyNLS.GetNLString("MainForm.LableLicType", NLSErr, .LicenseType.ToString)
                    labVonBis.Text = ""
                Case ILicenseProviderReader.ELicenseType.Unknown
                    ' An Unknown type shows the source's error text and clears the list; the
                    ' passes below still run.
                    labLicType.Text = _MyNLS.GetNLString("MainForm.LableInvalidLicType", NLSErr, ": " & .LicenseErrorText)
                    labVonBis.Text = ""
                    lvwProducts.Items.Clear()
                Case ILicenseProviderReader.ELicenseType.Undefined
                    labLicType.Text = _MyNLS.GetNLString("MainForm.LableNoLicenses", NLSErr)
                    labVonBis.Text = ""
                    lvwProducts.Items.Clear()
                    Return

            End Select

        End With

        lvwProducts.CheckBoxes = True
        lvwProducts.View = View.Details
        lvwProducts.FullRowSelect = True
        lvwProducts.ShowItemToolTips = True

		lvwProducts.Items.Clear()
		lvwProducts.FullRowSelect = True

        ' With an error string, or without a tools object, check boxes are turned off and the list
        ' gets one error column of width 340, with the error as its only row.
        If ErrorString <> "" Or _MyTools Is Nothing Then
            lvwProducts.CheckBoxes = False
            lvwProducts.Columns.Clear()
            lvwProducts.Columns.Add(_MyNLS.GetNLString("MainForm.ToolError", NLSErr), 340, HorizontalAlignment.Left)
            Item = New ListViewItem(ErrorString)
            lvwProducts.Items.Add(Item)
        Else
            lvwProducts.Columns.Clear()
            ' Column widths come from the language file as numbers, so each language can size its
            ' own captions.
            lvwProducts.Columns.Add(_MyNLS.GetNLString("MainForm.ListColName", NLSErr), _MyNLS.GetNLInt("MainForm.ListColNameWidth", NLSErr), HorizontalAlignment.Left)
            lvwProducts.Columns.Add(_MyNLS.GetNLString("MainForm.ListColID", NLSErr), _MyNLS.GetNLInt("MainForm.ListColIDWidth", NLSErr), HorizontalAlignment.Center)
            lvwProducts.Columns.Add(_MyNLS.GetNLString("MainForm.ListColVersion", NLSErr), _MyNLS.GetNLInt("MainForm.ListColVersionWidth", NLSErr), HorizontalAlignment.Center)
            lvwProducts.Columns.Add(_MyNLS.GetNLString("MainForm.ListColLicCount", NLSErr), _MyNLS.GetNLInt("MainForm.ListColLicCountWidth", NLSErr), HorizontalAlignment.Left)
            lvwProducts.Columns.Add(_MyNLS.GetNLString("MainForm.ListColTool", NLSErr), _MyNLS.GetNLInt("MainForm.ListColToolWidth", NLSErr), HorizontalAlignment.Left)

            Dim t As SEAddinToolInfo
            Dim LicInfo As ToolLicenseInfo
            If licenses Is Nothing Then
                labLicType.Text = _MyNLS.GetNLString("MainForm.LableNoLicenses", NLSErr)
                labVonBis.Text = ""
                lvwProducts.Items.Clear()
            ElseIf licenses.LicenseSource?.HasValidLicenses = False Then
                labLicType.Text = _MyNLS.GetNLString("MainForm.LableNoLicenses", NLSErr)
                labVonBis.Text = licenses.LicenseErrorText
                lvwProducts.Items.Clear()
            End If

            ' The licensed pass runs only with valid licenses and a positive day count to the end.
            ' Each row is tagged with the license index, which is also the tool key.
            If licenses.LicenseSource.HasValidLicenses AndAlso licenses.LicenseSource.GetDaysToLicenseEnd(Now) > 0 Then
                'first add the licensed
                For Counter As Integer = 0 To licenses.LicenseSource.LicenseInfos.Count - 1
                    LicInfo = licenses.LicenseSource.LicenseInfos(Counter)
                    If LicInfo IsNot Nothing Then
                        With LicInfo
                            Try

                                Item = New ListViewItem(.LicName)
                                Item.Tag = .LicIndex ' Store the licenseid here

                                Item.SubItems.Add(.LicIndex.ToString) 'index

                                ' A license index without a loaded tool gives a light pink row. A
                                ' loaded tool that is not licensed gives no row in this pass.
                                If Not _MyTools.ContainsKey(.LicIndex) Then
                                    Item.BackColor = Color.LightPink
                                    Item.ToolTipText = _MyNLS.GetNLString("MainForm.ToolNotFound", NLSErr)
                                    Item.Checked = False

                                    lvwProducts.Items.Add(Item)
                                Else
                                    t = _MyTools.Item(.LicIndex)
                                    If _MyTools.Item(.LicIndex).IsLicensed Then

                                        Item.Text = _MyTools.Item(.LicIndex).SEToolInfo.ToolName

                                        Item.SubItems.Add(_MyTools.Item(.LicIndex).SEToolInfo.ToolSEVersion.ToString) ' Solid Edge Version
                                        Item.SubItems.Add(.LicenseCount.ToString)
                                        Item.SubItems.Add(_MyTools.Item(.LicIndex).AsmName)

                                        Item.Checked = _MyTools.Item(.LicIndex).Enabled

                                        Item.ToolTipText = GetVersionString(_MyTools.Item(.LicIndex))
                                        Item.ToolTipText &= vbCrLf & " " & GetLicenseString(_MyTools.Item(.LicIndex))
                                        ' The check state is taken from the tool only when its
                                        ' host version matches the main version. Otherwise it is
                                        ' forced off, and the row turns red with a wrong-version
                                        ' tooltip line.
                                        If _MyTools.SEMainVersion = _MyTools.Item(.LicIndex).SEToolInfo.ToolSEVersion Then
                                            Item.Checked = _MyTools.Item(.LicIndex).Enabled
                                        Else
                                            Item.Checked = False
                                            Item.ToolTipText &= vbCrLf & " " & _MyNLS.GetNLString("ToolsInfo.WrongToolVersion", NLSErr, _MyTools.Item(.LicIndex).SEToolInfo.ToolSEVersion)
                                            Item.ForeColor = Color.Red
                                        End If
                                        Item.ToolTipText &= vbCrLf & GetGlobalInfo(t, _MyTools)
                                        Item.BackColor = Color.LightBlue

                                        lvwProducts.Items.Add(Item)
                                    End If

                                End If
                            Catch ex As Exception
                            End Try

                        End With
                    End If
                Next
            End If
            ' DoEvents lets the window repaint between passes while the list grows.
            Windows.Forms.Application.DoEvents()

            'then add the non licensed
            For Counter As Integer = 0 To _MyTools.Count - 1
                t = _MyTools.Values(Counter)
                ' Second pass: tools that need a license whose status is not LicenseAvailable.
                ' These rows are always unchecked and have an empty license-count column. Gray
                ' text means the version matches; red means the tool targets another host version.
                If t.NeedsLicense And Not t.LicenseStatus = ILicenseProvider.ELicenseStatus.LicenseAvailable Then
                    Try
                        Item = New ListViewItem(t.SEToolInfo.ToolName)
                        Item.Tag = t.SEToolInfo.ToolIndex ' Store the licenseid here

                        Item.SubItems.Add(t.SEToolInfo.ToolIndex.ToString) 'index
                        Item.Checked = False
                        Item.SubItems.Add(t.SEToolInfo.ToolSEVersion.ToString) ' Solid Edge Version
                        Item.SubItems.Add("")
                        Item.SubItems.Add(t.AsmName)

                        Item.ToolTipText = GetVersionString(t)
                        Item.ToolTipText &= vbCrLf & " " & GetLicenseString(t)
                        If _MyTools.SEMainVersion = t.SEToolInfo.ToolSEVersion Then
                            Item.ForeColor = Color.Gray
                        Else
                            Item.ToolTipText &= vbCrLf & " " & _MyNLS.GetNLString("ToolsInfo.WrongToolVersion", NLSErr, t.SEToolInfo.ToolSEVersion)
                            Item.ForeColor = Color.Red 'so the user knows action is required
                        End If


                        ' Statuses with an underlying value of 1 or less get wheat,
                        ' LicenseDateFail gets orange, and all others keep the default background.
                        If t.LicenseStatus <= 1 Then
                            Item.BackColor = Color.Wheat
                        ElseIf t.LicenseStatus = ILicenseProvider.ELicenseStatus.LicenseDateFail Then
                            Item.BackColor = Color.Orange
                        End If
                        Item.ToolTipText &= vbCrLf & GetGlobalInfo(t, _MyTools)
                        lvwProducts.Items.Add(Item)

                    Catch ex As Exception
                    End Try
                End If
            Next

            Windows.Forms.Application.DoEvents()
            'Add VAR tools
            For i As Integer = 100 To 200

                ' Third pass walks keys 100 to 200 and stops at the first missing key; for
                ' example, keys 100, 101 and 103 show only 100 and 101. Version 0 counts as
                ' matching any host version, as in SaveToolChecksToReg.
                If Not _MyTools.ContainsKey(i) Then Exit For

                t = _MyTools.Item(i)

                Item = New ListViewItem(t.SEToolInfo.ToolName)
                Item.Tag = i ' Store the licenseid here
                Item.SubItems.Add("-")
                Item.SubItems.Add(t.SEToolInfo.ToolSEVersion.ToString)
                Item.SubItems.Add("")

                Item.Checked = _MyTools.Item(i).Enabled
                Item.BackColor = Color.LightGreen
                Item.ToolTipText = GetVersionString(_MyTools.Item(i))
                Item.ToolTipText &= vbCrLf & " " & GetLicenseString(_MyTools.Item(i))
                Item.SubItems.Add(t.AsmName)

                If _MyTools.SEMainVersion = _MyTools.Item(i).SEToolInfo.ToolSEVersion Or _MyTools.Item(i).SEToolInfo.ToolSEVersion = 0 Then
                    Item.Checked = _MyTools.Item(i).Enabled
                Else
                    Item.Checked = False
                    Item.ToolTipText &= vbCrLf & " " & _MyNLS.GetNLString("ToolsInfo.WrongToolVersion", NLSErr, _MyTools.Item(i).SEToolInfo.ToolSEVersion)
                    Item.ForeColor = Color.Red 'so the user knows action is required
                End If
                Item.ToolTipText &= vbCrLf & GetGlobalInfo(t, _MyTools)
                lvwProducts.Items.Add(Item)

            Next

		End If
	End Sub

    ''' <summary>
    ''' Compiles a message string regarding complex tools' global property state. Returns a string
    ''' regardless if there is no global state.
    ''' </summary>
    ''' <param name="myTool"></param>
    ''' <param name="myTools"></param>
    ''' <returns></returns>
    Private Function GetGlobalInfo(myTool As SEAddinToolInfo, myTools As SEAddinTools) As String
        Dim infoString As String = ""

        If Not myTool.ToolHasGlobalPrefs Then
            Return "No global preferences"
        End If
        ' Lines are appended in order: the global-preferences note, the offline and not-found
        ' flags, then the offline path when offline or the saved path otherwise.
        infoString = "Has global preferences"

        If myTools.GlobalPathInfos.PathIsOffline Then
            infoString &= vbCrLf & "Globals Offline"
        End If

        If Not myTools.GlobalPathInfos.PathExists Then
            infoString &= vbCrLf & "Path not found"
        End If

        infoString += vbCrLf + CStr(IIf(myTools.GlobalPathInfos.PathIsOffline, myTools.GlobalPathInfos.OfflinePath, myTools.GlobalPathInfos.SavedPreferencesPath))

        Return infoString

    End Function


    ''' <summary>
    ''' Starts from the tool description. When AsmVersion contains a comma, the text before the
    ''' first comma and the file version are appended after a blank line; for example, "A, B"
    ''' contributes "A".
    ''' </summary>
    Private Function GetVersionString(TInfo As SEAddinToolInfo) As String
        Dim V As String, TInfoVers() As String

        TInfoVers = TInfo.AsmVersion.Split(","c)
        V = TInfo.SEToolInfo.ToolDescription
        If TInfoVers.Length > 1 Then
            V &= vbCrLf & vbCrLf & _MyNLS.GetNLString("MainForm.ListTT", NLSErr, TInfoVers(0), " File version=" & TInfo.FileVersion)
        End If
        Return V

    End Function

    ''' <summary>
    ''' Tools without a license requirement get the free legend text. For the others the status
    ''' picks a text; LicenseNotNeeded gives an empty string and unknown values give "??".
    ''' </summary>
    Private Function GetLicenseString(TInfo As SEAddinToolInfo) As String
        Dim retVal As String

        If TInfo.NeedsLicense Then
            Select Case TInfo.LicenseStatus
                Case ILicenseProvider.ELicenseStatus.LicenseAvailable
                    retVal = _MyNLS.GetNLString("MainForm.LicOK", NLSErr)
                Case ILicenseProvider.ELicenseStatus.NoLicense
                    retVal = _MyNLS.GetNLString("MainForm.LicNoLicense", NLSErr)
                Case ILicenseProvider.ELicenseStatus.LicenseInvalid
                    retVal = _MyNLS.GetNLString("MainForm.LicInvalid", NLSErr)
                Case ILicenseProvider.ELicenseStatus.LicenseDateFail
                    retVal = _MyNLS.GetNLString("MainForm.LicDate", NLSErr)
                Case ILicenseProvider.ELicenseStatus.LicenseVersionFail
                    retVal = _MyNLS.GetNLString("MainForm.LicVers", NLSErr)
                Case ILicenseProvider.ELicenseStatus.LicenseNotNeeded
                    retVal = ""
                Case Else
                    retVal = "??"
            End Select
        Else
            retVal = _MyNLS.GetNLString("MainForm.ListLegendFree", NLSErr)
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Builds the menu entries as tag and display text pairs. The host-culture entry comes first,
    ''' then one entry per file in DirName named after the assembly with "_lan_", a code and ".txt".
    ''' A separate NLS object loads each candidate so _MyNLS keeps its language. A file is listed
    ''' only if it loads without error and has a MainForm.Language text.
    ''' </summary>
    Private Function GetPossibleLanguages(Tools As SEAddinTools, DirName As String) As List(Of KeyValuePair(Of String, String))
        Dim Retval As New List(Of KeyValuePair(Of String, String))
        Dim DirInf As IO.DirectoryInfo

        DirInf = New IO.DirectoryInfo(DirName)
        Dim Generator As IEnumerable(Of IO.FileInfo)
        Dim Lang As String
        Dim MyLicenseNLS As New VALRETIA.Framework.Text.NLS
        MyLicenseNLS.AppName = My.Application.Info.AssemblyName
        MyLicenseNLS.LangFilePath = My.Application.Info.DirectoryPath & "\Languages"
        Dim LangErr As Integer, LStart, LEnd As Integer
        Dim NewNode As KeyValuePair(Of String, String)

        ' LangErr is not checked for the host-culture entry, so it is added even when its text
        ' lookup fails.
        NewNode = New KeyValuePair(Of String, String)(USE_SE_CULTURE_TAG, _MyNLS.GetNLString("MainForm.SELanguage", LangErr, Tools.CultureInfos.CultureSE))
        Retval.Add(NewNode)

        Generator = DirInf.EnumerateFiles(My.Application.Info.AssemblyName & "_lan_*.txt")

        For Each File As IO.FileInfo In Generator
            ' Example: assembly Lic and file Lic_lan_de.txt give LStart 8 and the first dot at
            ' index 10, so the language code is de.
            LStart = (My.Application.Info.AssemblyName & "_lan_").Length
            LEnd = File.Name.IndexOf("."c)
            If LStart > 0 And LEnd > LStart Then
                Lang = File.Name.Substring(LStart, LEnd - LStart)

                MyLicenseNLS.Language = Lang
                If MyLicenseNLS.LastError = "" Then
                    NewNode = New KeyValuePair(Of String, String)(Lang, MyLicenseNLS.GetNLString("MainForm.Language", LangErr))
                    If LangErr = 0 Then Retval.Add(NewNode)
                End If
            End If
        Next

        Return Retval
    End Function

#End Region


End Class
