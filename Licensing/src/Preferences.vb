''' <summary>
''' Windows form that shows one add-in tool's global preference objects in property grids and, when
''' allowed, saves them back with a rotating backup. A caller sets ProgramOptions, Tools, ToolKey,
''' EditMode and MsgNLS, then calls InitForm, which locates the tool's preference file, decides
''' whether it is read-only and builds one tab per preference type. The shared flag EnableSave
''' starts from EditMode and is cleared by a read-only location, a version mismatch or a failed
''' initialization. It gates the Save button both at setup and when grid edits arrive. Form geometry
''' is restored from ProgramOptions.PrivateConfig on load and written back on closing.
''' </summary>
Friend NotInheritable Class Preferences
    Friend Property ProgramOptions As MyProgramOptions
    Friend Property Tools As SEAddinTools

    ''' <summary>
    ''' Key passed to Tools.Item to pick the tool whose preferences are shown, so it must be set
    ''' before InitForm.
    ''' </summary>
    Friend Property ToolKey As Integer
    ''' <summary>
    ''' Set only by DoInitForm: False on an early exit, then the result of global initialization,
    ''' forced False on a version mismatch, and finally the private initialization result when
    ''' saving is enabled.
    ''' </summary>
    Friend ReadOnly Property IsInitialized As Boolean = False
    ' EditMode determines if user changes are allowed, discarded or saved.
    Friend Property EditMode As Boolean
    Friend Property MsgNLS As VALRETIA.Framework.Text.NLS
    ''' <summary>
    ''' Must be called after all the properties above are assigned, because DoInitForm reads Tools,
    ''' ToolKey, EditMode and MsgNLS at once.
    ''' </summary>
    Friend Sub InitForm()
        DoInitForm()
    End Sub


    ''' <summary>
    ''' Whether this session may save. It starts as EditMode and is only ever lowered during setup,
    ''' so PropValueChanged cannot enable Save for a read-only or mismatched file.
    ''' </summary>
    Private EnableSave As Boolean = False
    ''' <summary>
    ''' Set to True by any grid edit except one to FilePrefsVersion.
    ''' </summary>
    Private ValueWasChanged As Boolean = False
    ''' <summary>
    ''' Created by DoInitForm only after the preference location proves reachable, so it stays
    ''' Nothing when DoInitForm exits early.
    ''' </summary>
    Private ToolOptions As VALRETIA.Framework.Config.ProgramOptions

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InitFormPosition()
    End Sub

    ''' <summary>
    ''' Stores the current geometry, lets CorrectWindowPositions adjust it and persists the caller's
    ''' ProgramOptions. Tool preferences held in ToolOptions are written only by BtnSave.
    ''' </summary>
    Private Sub Preferences_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        With ProgramOptions.PrivateConfig
            .PrefsFormTop = Me.Top
            .PrefsFormLeft = Me.Left
            .PrefsFormWidth = Me.Width
            .PrefsFormHeight = Me.Height
            WindowsForms.CorrectWindowPositions(Me, .PrefsFormTop, .PrefsFormLeft, .PrefsFormWidth, .PrefsFormHeight)
        End With
        ProgramOptions.SaveMyUserChanges()
    End Sub

    Private Sub BntAbort_Click(sender As Object, e As EventArgs) Handles BntAbort.Click
    End Sub
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Dim NLSIndex As Integer
        ' Nothing is written unless the user confirms. A backup failure throws before
        ' SaveUserChanges runs, and the exception text is shown.
        If MsgBox(MsgNLS.GetNLString("Preferences.PrefSaveWarning", NLSIndex), MsgBoxStyle.Question + MsgBoxStyle.YesNo) = vbYes Then
            Try
                BackupOptionFile(ToolOptions.PrivateFileName)
                ToolOptions.SaveUserChanges()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End If
    End Sub
    Private Sub InitFormPosition()
        With ProgramOptions.PrivateConfig
            ' Stored geometry passes through CorrectWindowPositions before it is applied, the
            ' reverse of the closing handler's order.
            WindowsForms.CorrectWindowPositions(Me, .PrefsFormTop, .PrefsFormLeft, .PrefsFormWidth, .PrefsFormHeight)
            Me.Top = .PrefsFormTop
            Me.Left = .PrefsFormLeft
            Me.Width = .PrefsFormWidth
            Me.Height = .PrefsFormHeight
        End With
    End Sub
    Private Sub DoInitForm()
        Dim NLSIndex As Integer
        Dim PrefPath As String
        Dim PrefFile As String = ""
        Dim IsOnDefaultPath As Boolean
        Dim IsOnPrivatePath As Boolean
        Dim SEAddinToolInfo As SEAddinToolInfo
        BtnSave.Text = MsgNLS.GetNLString("Preferences.ButtonSave", NLSIndex)
        BntAbort.Text = MsgNLS.GetNLString("Preferences.ButtonAbort", NLSIndex)
        ' Save starts disabled and the flag cleared, so an early exit below leaves a form that
        ' shows no tabs and cannot save.
        BtnSave.Enabled = False
        _IsInitialized = False

        SEAddinToolInfo = Tools.Item(ToolKey)
        Me.Text = MsgNLS.GetNLString("Preferences.PrefTitle", NLSIndex, SEAddinToolInfo.SEToolInfo.ToolName)
        ' An unreachable or offline preference location ends setup here, before ToolOptions is
        ' created or any tab is cleared.
        If Tools.GlobalPathInfos.PathExists = False Or Tools.GlobalPathInfos.PathIsOffline Then
            Exit Sub
        End If


        PrefPath = Tools.GlobalPathInfos.PreferencesPath
        ' On a network path the saved preferences path is searched instead of the live one.
        If Tools.GlobalPathInfos.PathIsOnNetwork Then
            PrefPath = Tools.GlobalPathInfos.SavedPreferencesPath
        End If

        PrefFile = SEAddinToolInfo.ToolGlobalPrefsFile(PrefPath)
        ' An empty result from ToolGlobalPrefsFile means no file was found. The expected name
        ' under PrefPath is then used for display and messages.
        IsOnPrivatePath = PrefFile <> ""
        If IsOnPrivatePath = False Then
            PrefFile = IO.Path.Combine(PrefPath, SEAddinToolInfo.ToolGlobalPrefsFileName)
        End If
        ' Case-insensitive prefix test: PrefFile C:\PREFS\A.CFG with a default path of c:\prefs
        ' gives True.
        IsOnDefaultPath = PrefFile.ToLower.StartsWith(Tools.GlobalPathInfos.DefaultPreferencesPath.ToLower)
        ToolOptions = New VALRETIA.Framework.Config.ProgramOptions(SEAddinToolInfo.SEToolInfo.ToolShortName)
        ToolOptions.GlobalOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypeGlobal.ToolGlobalOptions
        ToolOptions.PrivateOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypePrivate.ToolPrivateOptions
        EnableSave = EditMode ' As default edit mode is False


        ' A found file inside the default path is shown read-only even in edit mode. When no file
        ' is found, the default path is tried. If it has one, that file is shown read-only with a
        ' warning. Otherwise a warning names the expected file and no tabs are built.
        If IsOnPrivatePath Then
            If IsOnDefaultPath Then
                EnableSave = False
                LblStatus.Text = MsgNLS.GetNLString("Preferences.PrefReadOnly", NLSIndex, SEAddinToolInfo.ToolGlobalPrefsFileName())
            Else
                LblStatus.Text = MsgNLS.GetNLString("Preferences.PrefFound", NLSIndex, SEAddinToolInfo.ToolGlobalPrefsFileName)
            End If
        Else
            If IsOnDefaultPath Then
                MsgBox(MsgNLS.GetNLString("Preferences.PrefDefaultNotFound", NLSIndex, PrefFile), MsgBoxStyle.Exclamation)
            Else
                Dim ToolPrefFileOrg As String = PrefFile
                PrefFile = SEAddinToolInfo.ToolGlobalPrefsFile(Tools.GlobalPathInfos.DefaultPreferencesPath)
                IsOnPrivatePath = PrefFile <> "" AndAlso System.IO.File.Exists(PrefFile)
                If IsOnPrivatePath Then
                    MsgBox(MsgNLS.GetNLString("Preferences.PrefNotFound", NLSIndex, ToolPrefFileOrg), MsgBoxStyle.Exclamation)
                    IsOnDefaultPath = True
                    EnableSave = False
                    LblStatus.Text = MsgNLS.GetNLString("Preferences.PrefReadOnly", NLSIndex, SEAddinToolInfo.ToolGlobalPrefsFileName())
                Else
                    PrefFile = IO.Path.Combine(Tools.GlobalPathInfos.PreferencesPath, SEAddinToolInfo.ToolGlobalPrefsFileName)
                    MsgBox(MsgNLS.GetNLString("Preferences.PrefDefaultNotFound", NLSIndex, PrefFile), MsgBoxStyle.Exclamation)
                End If
            End If
        End If

        LblPrefPath.Text = PrefFile
        ' Tabs and options are built only when a file was found, either on the preferences path or
        ' by the fallback to the default path.
        If IsOnPrivatePath Then
            ToolOptions.PrivatePath = PrefPath
            ToolOptions.GlobalFileName = PrefFile
            TabControl1.TabPages.Clear()
            Dim TabIndex As Integer = 0
            ' The same instance of each type goes into both the global and private option lists. A
            ' type that fails to construct gets no tab and does not advance TabIndex. With types
            ' A, B and C where B fails, A lands on tab 0 and C on tab 1, and each is still named
            ' by its own index in ToolGlobalPrefNames.
            For i As Integer = 0 To SEAddinToolInfo.ToolGlobalPrefTypes.Count - 1
                Dim PrefObj
                Try
                    PrefObj = Activator.CreateInstance(SEAddinToolInfo.ToolGlobalPrefTypes.Item(i))
                    If PrefObj IsNot Nothing Then
                        ToolOptions.AddGlobalOption(PrefObj)
                        ToolOptions.AddPrivateOption(PrefObj)
                    End If
                Catch ex As Exception
                    PrefObj = Nothing
                End Try
                TabIndex = AddTabPage(SEAddinToolInfo.ToolGlobalPrefNames.Item(i), PrefObj, TabIndex)
            Next

            If EnableSave Then
                ' If EnableSave then we try to get additional options
                ' These additional options could not saved in Edit mode.
                For Each OptionType As Type In SEAddinToolInfo.ToolGlobalHiddenPrefTypes
                    ' A hidden type that fails to construct is skipped silently. Hidden types
                    ' never get a tab either way.
                    Try
                        Dim PrivateOption
                        PrivateOption = Activator.CreateInstance(OptionType)
                        ToolOptions.AddPrivateOption(PrivateOption)
                    Catch ex As Exception
                    End Try
                Next
            End If

            _IsInitialized = ToolOptions.InitializeGlobal(False)
            If _IsInitialized Then

                Dim ErrorMsg As String = ""

                ' Late-bound reads that fail leave -1, and so does a Nothing option, since member
                ' access on it throws inside the Try. When both read -1 the type is skipped.
                ' Otherwise any difference counts as a mismatch. For example, ToolPrefsVersion 3
                ' with FilePrefsVersion 2, or 3 with no file member, adds a line and disables
                ' Save.
                For i As Integer = 0 To SEAddinToolInfo.ToolGlobalPrefTypes.Count - 1
                    Dim Version As Integer = -1
                    Dim FileVersion As Integer = -1
                    Dim Opt As Object = ToolOptions.GetGlobalOptionByType(SEAddinToolInfo.ToolGlobalPrefTypes.Item(i))
                    Try
                        Version = Opt.ToolPrefsVersion
                    Catch ex As Exception
                        ' Field not found!
                    End Try
                    Try
                        FileVersion = Opt.FilePrefsVersion
                    Catch ex As Exception
                        ' Field not found!
                    End Try
                    If FileVersion >= 0 Or Version >= 0 Then
                        If FileVersion <> Version Then
                            ErrorMsg &= MsgNLS.GetNLString("Preferences.PrefWrongVersionInfo", NLSIndex, Version, FileVersion)
                            EnableSave = False
                        End If
                    End If
                Next
                ' Mismatch lines are collected first so that one message box, headed by the file
                ' name, reports every type.
                If String.IsNullOrEmpty(ErrorMsg) = False Then
                    _IsInitialized = False
                    ErrorMsg = MsgNLS.GetNLString("Preferences.PrefWrongVersion", NLSIndex, ToolOptions.GlobalFileName) & vbNewLine & ErrorMsg
                    MsgBox(ErrorMsg, MsgBoxStyle.Exclamation)
                End If
            Else
                If IsOnDefaultPath Or IsOnPrivatePath Then
                    MsgBox(MsgNLS.GetNLString("Preferences.PrefReadError", NLSIndex, LblPrefPath.Text, ToolOptions.GlobalError), MsgBoxStyle.Exclamation)
                End If
                EnableSave = False
            End If
            ' The button now reflects EnableSave after every lowering above.
            BtnSave.Enabled = EnableSave

            ToolTipPreferences.SetToolTip(LblStatus, "")
            If EnableSave Then
                ' Private options are initialized only in a saveable session. On failure Save is
                ' disabled and the error text goes into the status label and into its tooltip,
                ' which was cleared just before.
                _IsInitialized = ToolOptions.InitializePrivate()
                If _IsInitialized = False Then
                    BtnSave.Enabled = False
                    LblStatus.Text = ToolOptions.PrivateError
                    ToolTipPreferences.SetToolTip(LblStatus, LblStatus.Text)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the index for the next page: unchanged when ToolGlobals is Nothing, otherwise one
    ''' more than the page just added. Because TabPages was cleared first, TabIndex equals the page
    ''' count, so Item(TabIndex) is the new page and its only control, the PropertyGrid, sits at
    ''' index 0.
    ''' </summary>
    Private Function AddTabPage(tabName As String, ToolGlobals As Object, TabIndex As Integer) As Integer
        If ToolGlobals Is Nothing Then
            Return TabIndex
        End If

        TabControl1.TabPages.Add(tabName)
        TabControl1.TabPages.Item(TabIndex).Controls.Add(New PropertyGrid)

        Dim propGrid As PropertyGrid = TabControl1.TabPages.Item(TabIndex).Controls.Item(0)
        propGrid.Dock = DockStyle.Fill
        propGrid.HelpBackColor = Color.LightBlue
        propGrid.SelectedObject = ToolGlobals
        propGrid.PropertySort = PropertySort.Categorized
        ' Every grid reports edits to the same handler, which decides whether Save turns on.
        AddHandler propGrid.PropertyValueChanged, AddressOf PropValueChanged

        Return TabIndex + 1
    End Function
    Private Sub PropValueChanged(s As Object, e As PropertyValueChangedEventArgs)

        ' An edit to FilePrefsVersion is not counted as a user change and never enables Save. The
        ' object gets its old value back and the grid's active control text is set back to ToolPrefsVersion.
        If e.ChangedItem.Label = "FilePrefsVersion" Then
            Try
                CType(s, PropertyGrid).SelectedObject.FilePrefsVersion = e.OldValue
                CType(s, PropertyGrid).ActiveControl.Text = CType(s, PropertyGrid).SelectedObject.ToolPrefsVersion
            Catch ex As Exception
            End Try

        Else
            ' Save can be off in a saveable session after InitializePrivate failed, and any later
            ' edit turns it back on. A session where EnableSave was lowered stays unsaveable.
            ValueWasChanged = True
            If EnableSave Then
                BtnSave.Enabled = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Rotates up to ten numbered backups, then copies the live file to .bak0. With .bak0 to .bak9
    ''' present, .bak9 is deleted, .bak8 becomes .bak9 and so on down to .bak0 becoming .bak1. The
    ''' file is copied, not moved, so it stays in place until SaveUserChanges writes it again.
    ''' </summary>
    Private Sub BackupOptionFile(Filename As String)
        Dim backupFile As String
        Dim i As Integer = 9
        backupFile = Filename & ".bak" & i.ToString
        If System.IO.File.Exists(backupFile) Then
            System.IO.File.Delete(backupFile)
        End If
        ' Counting down means each move goes into a slot already emptied, starting with .bak9, so
        ' Move never meets an existing target.
        For i = 8 To 0 Step -1
            backupFile = Filename & ".bak" & i.ToString
            If System.IO.File.Exists(backupFile) Then
                System.IO.File.Move(backupFile, Filename & ".bak" & (i + 1).ToString)
            End If
        Next
        ' After the loop backupFile holds the .bak0 name. If Filename does not exist there is
        ' nothing to back up.
        If System.IO.File.Exists(Filename) Then
            ' The rotation has just moved any existing .bak0 to .bak1, so Copy finds the .bak0
            ' name free.
            System.IO.File.Copy(Filename, backupFile)
        End If
    End Sub


End Class
