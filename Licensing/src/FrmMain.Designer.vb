<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

#Region "Windows Form-Designer generierter Code"

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.gboxReadLicense = New System.Windows.Forms.GroupBox()
        Me.txtInputFile = New System.Windows.Forms.TextBox()
        Me.btnOpenFile = New System.Windows.Forms.Button()
        Me.Images = New System.Windows.Forms.ImageList(Me.components)
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.btnAbbrechen = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.gboxLicenses = New System.Windows.Forms.GroupBox()
        Me.TextBoxNoLicense = New System.Windows.Forms.TextBox()
        Me.TextBoxError = New System.Windows.Forms.TextBox()
        Me.TextBoxFree = New System.Windows.Forms.TextBox()
        Me.TextBoxLicense = New System.Windows.Forms.TextBox()
        Me.lvwProducts = New System.Windows.Forms.ListView()
        Me.labVersion = New System.Windows.Forms.Label()
        Me.labVonBis = New System.Windows.Forms.Label()
        Me.labLicType = New System.Windows.Forms.Label()
        Me.labInstalledSEVersion = New System.Windows.Forms.Label()
        Me.btnReread = New System.Windows.Forms.Button()
        Me.btnInfo = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuLang = New System.Windows.Forms.ToolStripMenuItem()
        Me.XyzToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.gboxPreferences = New System.Windows.Forms.GroupBox()
        Me.BtnPrefReset = New System.Windows.Forms.Button()
        Me.txtGlobalPref = New System.Windows.Forms.TextBox()
        Me.btnPreferencePath = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.BtnPreferences = New System.Windows.Forms.Button()
        Me.CbxShowNewVersion = New System.Windows.Forms.CheckBox()
        Me.CbxUserShowNewVersion = New System.Windows.Forms.CheckBox()
        Me.LblNewVersionMessage = New System.Windows.Forms.Label()
        Me.gboxReadLicense.SuspendLayout()
        Me.gboxLicenses.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.gboxPreferences.SuspendLayout()
        Me.SuspendLayout()
        '
        'gboxReadLicense
        '
        Me.gboxReadLicense.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gboxReadLicense.Controls.Add(Me.txtInputFile)
        Me.gboxReadLicense.Controls.Add(Me.btnOpenFile)
        Me.gboxReadLicense.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboxReadLicense.Location = New System.Drawing.Point(9, 161)
        Me.gboxReadLicense.Name = "gboxReadLicense"
        Me.gboxReadLicense.Size = New System.Drawing.Size(513, 55)
        Me.gboxReadLicense.TabIndex = 0
        Me.gboxReadLicense.TabStop = False
        Me.gboxReadLicense.Text = "Lizenzdatei Lesen"
        '
        'txtInputFile
        '
        Me.txtInputFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInputFile.Location = New System.Drawing.Point(6, 19)
        Me.txtInputFile.Name = "txtInputFile"
        Me.txtInputFile.ReadOnly = True
        Me.txtInputFile.Size = New System.Drawing.Size(463, 20)
        Me.txtInputFile.TabIndex = 0
        '
        'btnOpenFile
        '
        Me.btnOpenFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOpenFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOpenFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenFile.ImageKey = "Open.bmp"
        Me.btnOpenFile.ImageList = Me.Images
        Me.btnOpenFile.Location = New System.Drawing.Point(475, 17)
        Me.btnOpenFile.Name = "btnOpenFile"
        Me.btnOpenFile.Size = New System.Drawing.Size(32, 23)
        Me.btnOpenFile.TabIndex = 0
        Me.btnOpenFile.UseVisualStyleBackColor = True
        '
        'Images
        '
        Me.Images.ImageStream = CType(resources.GetObject("Images.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Images.TransparentColor = System.Drawing.Color.Transparent
        Me.Images.Images.SetKeyName(0, "112_ArrowReturnLeft_Blue_32x32_72.png")
        Me.Images.Images.SetKeyName(1, "Dateieigenschaften.ico")
        Me.Images.Images.SetKeyName(2, "Open.bmp")
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.FileName = "OpenFileDialog"
        Me.OpenFileDialog.Filter = "lic Dateien|*.lic"
        Me.OpenFileDialog.Title = "Lizenzierung für SE_Tools"
        '
        'btnAbbrechen
        '
        Me.btnAbbrechen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAbbrechen.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAbbrechen.Location = New System.Drawing.Point(446, 430)
        Me.btnAbbrechen.Name = "btnAbbrechen"
        Me.btnAbbrechen.Size = New System.Drawing.Size(76, 32)
        Me.btnAbbrechen.TabIndex = 4
        Me.btnAbbrechen.Text = "Abbrechen"
        Me.btnAbbrechen.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Enabled = False
        Me.btnSave.Location = New System.Drawing.Point(352, 430)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(88, 32)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "Speichern"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'gboxLicenses
        '
        Me.gboxLicenses.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gboxLicenses.Controls.Add(Me.TextBoxNoLicense)
        Me.gboxLicenses.Controls.Add(Me.TextBoxError)
        Me.gboxLicenses.Controls.Add(Me.TextBoxFree)
        Me.gboxLicenses.Controls.Add(Me.TextBoxLicense)
        Me.gboxLicenses.Controls.Add(Me.lvwProducts)
        Me.gboxLicenses.Controls.Add(Me.labVersion)
        Me.gboxLicenses.Controls.Add(Me.labVonBis)
        Me.gboxLicenses.Controls.Add(Me.labLicType)
        Me.gboxLicenses.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gboxLicenses.Location = New System.Drawing.Point(12, 222)
        Me.gboxLicenses.Name = "gboxLicenses"
        Me.gboxLicenses.Size = New System.Drawing.Size(513, 202)
        Me.gboxLicenses.TabIndex = 3
        Me.gboxLicenses.TabStop = False
        Me.gboxLicenses.Text = "Vorhandene Lizenzen"
        '
        'TextBoxNoLicense
        '
        Me.TextBoxNoLicense.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBoxNoLicense.BackColor = System.Drawing.SystemColors.Desktop
        Me.TextBoxNoLicense.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxNoLicense.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.TextBoxNoLicense.Location = New System.Drawing.Point(139, 179)
        Me.TextBoxNoLicense.Margin = New System.Windows.Forms.Padding(5)
        Me.TextBoxNoLicense.Name = "TextBoxNoLicense"
        Me.TextBoxNoLicense.ReadOnly = True
        Me.TextBoxNoLicense.ShortcutsEnabled = False
        Me.TextBoxNoLicense.Size = New System.Drawing.Size(119, 15)
        Me.TextBoxNoLicense.TabIndex = 26
        Me.TextBoxNoLicense.TabStop = False
        Me.TextBoxNoLicense.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TextBoxNoLicense.WordWrap = False
        '
        'TextBoxError
        '
        Me.TextBoxError.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBoxError.BackColor = System.Drawing.SystemColors.Desktop
        Me.TextBoxError.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxError.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.TextBoxError.Location = New System.Drawing.Point(378, 179)
        Me.TextBoxError.Margin = New System.Windows.Forms.Padding(5)
        Me.TextBoxError.Name = "TextBoxError"
        Me.TextBoxError.ReadOnly = True
        Me.TextBoxError.ShortcutsEnabled = False
        Me.TextBoxError.Size = New System.Drawing.Size(124, 15)
        Me.TextBoxError.TabIndex = 25
        Me.TextBoxError.TabStop = False
        Me.TextBoxError.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TextBoxError.WordWrap = False
        '
        'TextBoxFree
        '
        Me.TextBoxFree.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBoxFree.BackColor = System.Drawing.SystemColors.Desktop
        Me.TextBoxFree.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxFree.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.TextBoxFree.Location = New System.Drawing.Point(268, 179)
        Me.TextBoxFree.Margin = New System.Windows.Forms.Padding(5)
        Me.TextBoxFree.Name = "TextBoxFree"
        Me.TextBoxFree.ReadOnly = True
        Me.TextBoxFree.ShortcutsEnabled = False
        Me.TextBoxFree.Size = New System.Drawing.Size(100, 15)
        Me.TextBoxFree.TabIndex = 24
        Me.TextBoxFree.TabStop = False
        Me.TextBoxFree.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TextBoxFree.WordWrap = False
        '
        'TextBoxLicense
        '
        Me.TextBoxLicense.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBoxLicense.BackColor = System.Drawing.SystemColors.Desktop
        Me.TextBoxLicense.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxLicense.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.TextBoxLicense.Location = New System.Drawing.Point(6, 179)
        Me.TextBoxLicense.Name = "TextBoxLicense"
        Me.TextBoxLicense.ReadOnly = True
        Me.TextBoxLicense.ShortcutsEnabled = False
        Me.TextBoxLicense.Size = New System.Drawing.Size(125, 15)
        Me.TextBoxLicense.TabIndex = 0
        Me.TextBoxLicense.TabStop = False
        Me.TextBoxLicense.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TextBoxLicense.WordWrap = False
        '
        'lvwProducts
        '
        Me.lvwProducts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwProducts.BackColor = System.Drawing.SystemColors.Control
        Me.lvwProducts.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvwProducts.HideSelection = False
        Me.lvwProducts.Location = New System.Drawing.Point(9, 87)
        Me.lvwProducts.MultiSelect = False
        Me.lvwProducts.Name = "lvwProducts"
        Me.lvwProducts.ShowItemToolTips = True
        Me.lvwProducts.Size = New System.Drawing.Size(498, 84)
        Me.lvwProducts.TabIndex = 5
        Me.lvwProducts.TabStop = False
        Me.lvwProducts.UseCompatibleStateImageBehavior = False
        Me.lvwProducts.View = System.Windows.Forms.View.Details
        '
        'labVersion
        '
        Me.labVersion.AutoSize = True
        Me.labVersion.Location = New System.Drawing.Point(6, 28)
        Me.labVersion.Name = "labVersion"
        Me.labVersion.Size = New System.Drawing.Size(63, 16)
        Me.labVersion.TabIndex = 21
        Me.labVersion.Text = "Version : "
        '
        'labVonBis
        '
        Me.labVonBis.AutoSize = True
        Me.labVonBis.Location = New System.Drawing.Point(168, 54)
        Me.labVonBis.Name = "labVonBis"
        Me.labVonBis.Size = New System.Drawing.Size(39, 16)
        Me.labVonBis.TabIndex = 2
        Me.labVonBis.Text = "von : "
        '
        'labLicType
        '
        Me.labLicType.AutoSize = True
        Me.labLicType.Location = New System.Drawing.Point(6, 54)
        Me.labLicType.Name = "labLicType"
        Me.labLicType.Size = New System.Drawing.Size(91, 16)
        Me.labLicType.TabIndex = 0
        Me.labLicType.Text = "License Typ : "
        '
        'labInstalledSEVersion
        '
        Me.labInstalledSEVersion.AutoSize = True
        Me.labInstalledSEVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labInstalledSEVersion.Location = New System.Drawing.Point(12, 74)
        Me.labInstalledSEVersion.MaximumSize = New System.Drawing.Size(500, 0)
        Me.labInstalledSEVersion.Name = "labInstalledSEVersion"
        Me.labInstalledSEVersion.Size = New System.Drawing.Size(141, 16)
        Me.labInstalledSEVersion.TabIndex = 4
        Me.labInstalledSEVersion.Text = "labInstalledSEVersion"
        '
        'btnReread
        '
        Me.btnReread.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnReread.Location = New System.Drawing.Point(12, 430)
        Me.btnReread.Name = "btnReread"
        Me.btnReread.Size = New System.Drawing.Size(181, 32)
        Me.btnReread.TabIndex = 2
        Me.btnReread.Text = "Reread"
        Me.btnReread.UseVisualStyleBackColor = True
        '
        'btnInfo
        '
        Me.btnInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnInfo.Location = New System.Drawing.Point(199, 430)
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.Size = New System.Drawing.Size(90, 32)
        Me.btnInfo.TabIndex = 6
        Me.btnInfo.TabStop = False
        Me.btnInfo.Text = "info"
        Me.btnInfo.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuLang, Me.HelpToolStripMenuHelp})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(534, 24)
        Me.MenuStrip1.TabIndex = 7
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolStripMenuLang
        '
        Me.ToolStripMenuLang.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.XyzToolStripMenuItem})
        Me.ToolStripMenuLang.Name = "ToolStripMenuLang"
        Me.ToolStripMenuLang.Size = New System.Drawing.Size(76, 20)
        Me.ToolStripMenuLang.Text = "LangMenu"
        '
        'XyzToolStripMenuItem
        '
        Me.XyzToolStripMenuItem.Name = "XyzToolStripMenuItem"
        Me.XyzToolStripMenuItem.Size = New System.Drawing.Size(91, 22)
        Me.XyzToolStripMenuItem.Text = "xyz"
        '
        'HelpToolStripMenuHelp
        '
        Me.HelpToolStripMenuHelp.BackColor = System.Drawing.Color.GreenYellow
        Me.HelpToolStripMenuHelp.Name = "HelpToolStripMenuHelp"
        Me.HelpToolStripMenuHelp.Size = New System.Drawing.Size(42, 20)
        Me.HelpToolStripMenuHelp.Text = "help"
        '
        'gboxPreferences
        '
        Me.gboxPreferences.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gboxPreferences.Controls.Add(Me.BtnPrefReset)
        Me.gboxPreferences.Controls.Add(Me.txtGlobalPref)
        Me.gboxPreferences.Controls.Add(Me.btnPreferencePath)
        Me.gboxPreferences.Location = New System.Drawing.Point(12, 27)
        Me.gboxPreferences.Name = "gboxPreferences"
        Me.gboxPreferences.Size = New System.Drawing.Size(513, 44)
        Me.gboxPreferences.TabIndex = 10
        Me.gboxPreferences.TabStop = False
        Me.gboxPreferences.Text = "Preferences"
        '
        'BtnPrefReset
        '
        Me.BtnPrefReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnPrefReset.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnPrefReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnPrefReset.ImageIndex = 0
        Me.BtnPrefReset.ImageList = Me.Images
        Me.BtnPrefReset.Location = New System.Drawing.Point(472, 15)
        Me.BtnPrefReset.Name = "BtnPrefReset"
        Me.BtnPrefReset.Size = New System.Drawing.Size(32, 23)
        Me.BtnPrefReset.TabIndex = 12
        Me.BtnPrefReset.UseVisualStyleBackColor = True
        '
        'txtGlobalPref
        '
        Me.txtGlobalPref.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGlobalPref.Location = New System.Drawing.Point(9, 18)
        Me.txtGlobalPref.Name = "txtGlobalPref"
        Me.txtGlobalPref.Size = New System.Drawing.Size(422, 20)
        Me.txtGlobalPref.TabIndex = 10
        '
        'btnPreferencePath
        '
        Me.btnPreferencePath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPreferencePath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPreferencePath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPreferencePath.ImageKey = "Open.bmp"
        Me.btnPreferencePath.ImageList = Me.Images
        Me.btnPreferencePath.Location = New System.Drawing.Point(434, 16)
        Me.btnPreferencePath.Name = "btnPreferencePath"
        Me.btnPreferencePath.Size = New System.Drawing.Size(32, 23)
        Me.btnPreferencePath.TabIndex = 11
        Me.btnPreferencePath.UseVisualStyleBackColor = True
        '
        'BtnPreferences
        '
        Me.BtnPreferences.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnPreferences.BackColor = System.Drawing.SystemColors.MenuHighlight
        Me.BtnPreferences.ImageKey = "Dateieigenschaften.ico"
        Me.BtnPreferences.ImageList = Me.Images
        Me.BtnPreferences.Location = New System.Drawing.Point(295, 430)
        Me.BtnPreferences.Name = "BtnPreferences"
        Me.BtnPreferences.Size = New System.Drawing.Size(43, 32)
        Me.BtnPreferences.TabIndex = 11
        Me.BtnPreferences.TabStop = False
        Me.BtnPreferences.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnPreferences.UseVisualStyleBackColor = False
        '
        'CbxShowNewVersion
        '
        Me.CbxShowNewVersion.AutoSize = True
        Me.CbxShowNewVersion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CbxShowNewVersion.Location = New System.Drawing.Point(15, 138)
        Me.CbxShowNewVersion.Name = "CbxShowNewVersion"
        Me.CbxShowNewVersion.Size = New System.Drawing.Size(128, 17)
        Me.CbxShowNewVersion.TabIndex = 12
        Me.CbxShowNewVersion.Text = "CbxShowNewVersion"
        Me.CbxShowNewVersion.UseVisualStyleBackColor = True
        '
        'CbxUserShowNewVersion
        '
        Me.CbxUserShowNewVersion.AutoSize = True
        Me.CbxUserShowNewVersion.Location = New System.Drawing.Point(230, 138)
        Me.CbxUserShowNewVersion.Name = "CbxUserShowNewVersion"
        Me.CbxUserShowNewVersion.Size = New System.Drawing.Size(150, 17)
        Me.CbxUserShowNewVersion.TabIndex = 13
        Me.CbxUserShowNewVersion.Text = "CbxUserShowNewVersion"
        Me.CbxUserShowNewVersion.UseVisualStyleBackColor = True
        '
        'LblNewVersionMessage
        '
        Me.LblNewVersionMessage.AutoSize = True
        Me.LblNewVersionMessage.Location = New System.Drawing.Point(15, 119)
        Me.LblNewVersionMessage.Name = "LblNewVersionMessage"
        Me.LblNewVersionMessage.Size = New System.Drawing.Size(83, 13)
        Me.LblNewVersionMessage.TabIndex = 14
        Me.LblNewVersionMessage.Text = "new vesion msg"
        '
        'FrmMain
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnAbbrechen
        Me.ClientSize = New System.Drawing.Size(534, 465)
        Me.Controls.Add(Me.LblNewVersionMessage)
        Me.Controls.Add(Me.CbxUserShowNewVersion)
        Me.Controls.Add(Me.CbxShowNewVersion)
        Me.Controls.Add(Me.BtnPreferences)
        Me.Controls.Add(Me.gboxPreferences)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.btnReread)
        Me.Controls.Add(Me.labInstalledSEVersion)
        Me.Controls.Add(Me.gboxLicenses)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnAbbrechen)
        Me.Controls.Add(Me.gboxReadLicense)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(550, 500)
        Me.Name = "FrmMain"
        Me.Text = "Form1"
        Me.gboxReadLicense.ResumeLayout(False)
        Me.gboxReadLicense.PerformLayout()
        Me.gboxLicenses.ResumeLayout(False)
        Me.gboxLicenses.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.gboxPreferences.ResumeLayout(False)
        Me.gboxPreferences.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

	Friend WithEvents gboxReadLicense As System.Windows.Forms.GroupBox
	Friend WithEvents btnOpenFile As System.Windows.Forms.Button
	Friend WithEvents txtInputFile As System.Windows.Forms.TextBox
    Protected WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
	Friend WithEvents btnAbbrechen As System.Windows.Forms.Button
	Friend WithEvents btnSave As System.Windows.Forms.Button
	Friend WithEvents gboxLicenses As System.Windows.Forms.GroupBox
	Friend WithEvents labLicType As System.Windows.Forms.Label
	Friend WithEvents labVonBis As System.Windows.Forms.Label
	Friend WithEvents labVersion As System.Windows.Forms.Label
	Friend WithEvents lvwProducts As System.Windows.Forms.ListView
	Friend WithEvents labInstalledSEVersion As System.Windows.Forms.Label
	Friend WithEvents btnReread As System.Windows.Forms.Button
	Friend WithEvents btnInfo As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TextBoxError As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxFree As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxLicense As System.Windows.Forms.TextBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStripMenuLang As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XyzToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TextBoxNoLicense As System.Windows.Forms.TextBox
    Friend WithEvents gboxPreferences As System.Windows.Forms.GroupBox
    Friend WithEvents txtGlobalPref As System.Windows.Forms.TextBox
    Friend WithEvents btnPreferencePath As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents BtnPrefReset As System.Windows.Forms.Button
    Friend WithEvents Images As System.Windows.Forms.ImageList
    Friend WithEvents BtnPreferences As System.Windows.Forms.Button
    Friend WithEvents CbxShowNewVersion As System.Windows.Forms.CheckBox
    Friend WithEvents CbxUserShowNewVersion As System.Windows.Forms.CheckBox
    Friend WithEvents LblNewVersionMessage As System.Windows.Forms.Label
    Friend WithEvents HelpToolStripMenuHelp As System.Windows.Forms.ToolStripMenuItem
#End Region
End Class
