<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormTransAdmin
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormTransAdmin))
    Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
    Me.ContextMenuFile = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.InstalledPreferenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.GlobalPreferenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.LangKeyList = New BrightIdeasSoftware.DataListView()
    Me.ContextMenuKey = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.MenuAddKey = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuEditKey = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuDeleteKey = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuDeleteKeyLang = New System.Windows.Forms.ToolStripMenuItem()
    Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
    Me.LabelCategories = New System.Windows.Forms.Label()
    Me.CboCategory = New System.Windows.Forms.ComboBox()
    Me.ContextMenuCat = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.MenuAddCat = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuDeleteCat = New System.Windows.Forms.ToolStripMenuItem()
    Me.LabelLanguages = New System.Windows.Forms.Label()
    Me.CboLang = New System.Windows.Forms.ComboBox()
    Me.ContextMenuLang = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.MenuAddLang = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuDeleteLang = New System.Windows.Forms.ToolStripMenuItem()
    Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
    Me.ExportCategory = New System.Windows.Forms.Button()
    Me.ExportAll = New System.Windows.Forms.Button()
    Me.ImportExcel = New System.Windows.Forms.Button()
    Me.BtnSave = New System.Windows.Forms.Button()
    Me.BtnHelp = New System.Windows.Forms.Button()
    Me.LabelStatus = New System.Windows.Forms.Label()
    Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
    Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
    Me.TranslationList = New BrightIdeasSoftware.DataListView()
    Me.OlvColumn1 = New BrightIdeasSoftware.OLVColumn()
    Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
    Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
    Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
    CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SplitContainer1.Panel1.SuspendLayout()
    Me.SplitContainer1.Panel2.SuspendLayout()
    Me.SplitContainer1.SuspendLayout()
    Me.TableLayoutPanel1.SuspendLayout()
    Me.ContextMenuFile.SuspendLayout()
    CType(Me.LangKeyList, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.ContextMenuKey.SuspendLayout()
    Me.FlowLayoutPanel1.SuspendLayout()
    Me.ContextMenuCat.SuspendLayout()
    Me.ContextMenuLang.SuspendLayout()
    Me.FlowLayoutPanel2.SuspendLayout()
    Me.StatusStrip1.SuspendLayout()
    CType(Me.TranslationList, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'SplitContainer1
    '
    resources.ApplyResources(Me.SplitContainer1, "SplitContainer1")
    Me.SplitContainer1.Name = "SplitContainer1"
    '
    'SplitContainer1.Panel1
    '
    Me.SplitContainer1.Panel1.Controls.Add(Me.TableLayoutPanel1)
    '
    'SplitContainer1.Panel2
    '
    Me.SplitContainer1.Panel2.Controls.Add(Me.StatusStrip1)
    Me.SplitContainer1.Panel2.Controls.Add(Me.TranslationList)
    resources.ApplyResources(Me.SplitContainer1.Panel2, "SplitContainer1.Panel2")
    '
    'TableLayoutPanel1
    '
    resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
    Me.TableLayoutPanel1.Controls.Add(Me.LangKeyList, 1, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel2, 2, 0)
    Me.TableLayoutPanel1.Controls.Add(Me.LabelStatus, 0, 1)
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    '
    'ContextMenuFile
    '
    Me.ContextMenuFile.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InstalledPreferenceToolStripMenuItem, Me.GlobalPreferenceToolStripMenuItem})
    Me.ContextMenuFile.Name = "ContextMenuFile"
    resources.ApplyResources(Me.ContextMenuFile, "ContextMenuFile")
    '
    'InstalledPreferenceToolStripMenuItem
    '
    Me.InstalledPreferenceToolStripMenuItem.Name = "InstalledPreferenceToolStripMenuItem"
    resources.ApplyResources(Me.InstalledPreferenceToolStripMenuItem, "InstalledPreferenceToolStripMenuItem")
    '
    'GlobalPreferenceToolStripMenuItem
    '
    Me.GlobalPreferenceToolStripMenuItem.Name = "GlobalPreferenceToolStripMenuItem"
    resources.ApplyResources(Me.GlobalPreferenceToolStripMenuItem, "GlobalPreferenceToolStripMenuItem")
    '
    'LangKeyList
    '
    resources.ApplyResources(Me.LangKeyList, "LangKeyList")
    Me.LangKeyList.AlternateRowBackColor = System.Drawing.Color.LightGreen
    Me.LangKeyList.CellEditUseWholeCell = False
    Me.LangKeyList.ContextMenuStrip = Me.ContextMenuKey
    Me.LangKeyList.DataSource = Nothing
    Me.LangKeyList.GridLines = True
    Me.LangKeyList.HasCollapsibleGroups = False
    Me.LangKeyList.HideSelection = False
    Me.LangKeyList.HighlightBackgroundColor = System.Drawing.Color.Empty
    Me.LangKeyList.HighlightForegroundColor = System.Drawing.Color.Empty
    Me.LangKeyList.Name = "LangKeyList"
    Me.TableLayoutPanel1.SetRowSpan(Me.LangKeyList, 2)
    Me.LangKeyList.ShowGroups = False
    Me.LangKeyList.UseCompatibleStateImageBehavior = False
    Me.LangKeyList.View = System.Windows.Forms.View.Details
    '
    'ContextMenuKey
    '
    Me.ContextMenuKey.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuAddKey, Me.MenuEditKey, Me.MenuDeleteKey, Me.MenuDeleteKeyLang})
    Me.ContextMenuKey.Name = "ContextMenuCat"
    resources.ApplyResources(Me.ContextMenuKey, "ContextMenuKey")
    '
    'MenuAddKey
    '
    Me.MenuAddKey.Name = "MenuAddKey"
    resources.ApplyResources(Me.MenuAddKey, "MenuAddKey")
    '
    'MenuEditKey
    '
    Me.MenuEditKey.Name = "MenuEditKey"
    resources.ApplyResources(Me.MenuEditKey, "MenuEditKey")
    '
    'MenuDeleteKey
    '
    Me.MenuDeleteKey.Name = "MenuDeleteKey"
    resources.ApplyResources(Me.MenuDeleteKey, "MenuDeleteKey")
    '
    'MenuDeleteKeyLang
    '
    Me.MenuDeleteKeyLang.Name = "MenuDeleteKeyLang"
    resources.ApplyResources(Me.MenuDeleteKeyLang, "MenuDeleteKeyLang")
    '
    'FlowLayoutPanel1
    '
    Me.FlowLayoutPanel1.Controls.Add(Me.LabelCategories)
    Me.FlowLayoutPanel1.Controls.Add(Me.CboCategory)
    Me.FlowLayoutPanel1.Controls.Add(Me.LabelLanguages)
    Me.FlowLayoutPanel1.Controls.Add(Me.CboLang)
    resources.ApplyResources(Me.FlowLayoutPanel1, "FlowLayoutPanel1")
    Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
    '
    'LabelCategories
    '
    resources.ApplyResources(Me.LabelCategories, "LabelCategories")
    Me.LabelCategories.Name = "LabelCategories"
    '
    'CboCategory
    '
    Me.CboCategory.ContextMenuStrip = Me.ContextMenuCat
    Me.CboCategory.FormattingEnabled = True
    resources.ApplyResources(Me.CboCategory, "CboCategory")
    Me.CboCategory.Name = "CboCategory"
    '
    'ContextMenuCat
    '
    Me.ContextMenuCat.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuAddCat, Me.MenuDeleteCat})
    Me.ContextMenuCat.Name = "ContextMenuCat"
    resources.ApplyResources(Me.ContextMenuCat, "ContextMenuCat")
    '
    'MenuAddCat
    '
    Me.MenuAddCat.Name = "MenuAddCat"
    resources.ApplyResources(Me.MenuAddCat, "MenuAddCat")
    '
    'MenuDeleteCat
    '
    Me.MenuDeleteCat.Name = "MenuDeleteCat"
    resources.ApplyResources(Me.MenuDeleteCat, "MenuDeleteCat")
    '
    'LabelLanguages
    '
    resources.ApplyResources(Me.LabelLanguages, "LabelLanguages")
    Me.LabelLanguages.Name = "LabelLanguages"
    '
    'CboLang
    '
    Me.CboLang.ContextMenuStrip = Me.ContextMenuLang
    Me.CboLang.FormattingEnabled = True
    resources.ApplyResources(Me.CboLang, "CboLang")
    Me.CboLang.Name = "CboLang"
    '
    'ContextMenuLang
    '
    Me.ContextMenuLang.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuAddLang, Me.MenuDeleteLang})
    Me.ContextMenuLang.Name = "ContextMenuCat"
    resources.ApplyResources(Me.ContextMenuLang, "ContextMenuLang")
    '
    'MenuAddLang
    '
    Me.MenuAddLang.Name = "MenuAddLang"
    resources.ApplyResources(Me.MenuAddLang, "MenuAddLang")
    '
    'MenuDeleteLang
    '
    Me.MenuDeleteLang.Name = "MenuDeleteLang"
    resources.ApplyResources(Me.MenuDeleteLang, "MenuDeleteLang")
    '
    'FlowLayoutPanel2
    '
    Me.FlowLayoutPanel2.Controls.Add(Me.ExportCategory)
    Me.FlowLayoutPanel2.Controls.Add(Me.ExportAll)
    Me.FlowLayoutPanel2.Controls.Add(Me.ImportExcel)
    Me.FlowLayoutPanel2.Controls.Add(Me.BtnSave)
    Me.FlowLayoutPanel2.Controls.Add(Me.BtnHelp)
    resources.ApplyResources(Me.FlowLayoutPanel2, "FlowLayoutPanel2")
    Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
    Me.TableLayoutPanel1.SetRowSpan(Me.FlowLayoutPanel2, 2)
    '
    'ExportCategory
    '
    resources.ApplyResources(Me.ExportCategory, "ExportCategory")
    Me.ExportCategory.Name = "ExportCategory"
    Me.ExportCategory.UseVisualStyleBackColor = True
    '
    'ExportAll
    '
    resources.ApplyResources(Me.ExportAll, "ExportAll")
    Me.ExportAll.Name = "ExportAll"
    Me.ExportAll.UseVisualStyleBackColor = True
    '
    'ImportExcel
    '
    resources.ApplyResources(Me.ImportExcel, "ImportExcel")
    Me.ImportExcel.Name = "ImportExcel"
    Me.ImportExcel.UseVisualStyleBackColor = True
    '
    'BtnSave
    '
    resources.ApplyResources(Me.BtnSave, "BtnSave")
    Me.BtnSave.Name = "BtnSave"
    Me.BtnSave.UseVisualStyleBackColor = True
    '
    'BtnHelp
    '
    resources.ApplyResources(Me.BtnHelp, "BtnHelp")
    Me.BtnHelp.Name = "BtnHelp"
    Me.BtnHelp.UseVisualStyleBackColor = True
    '
    'LabelStatus
    '
    resources.ApplyResources(Me.LabelStatus, "LabelStatus")
    Me.LabelStatus.Name = "LabelStatus"
    '
    'StatusStrip1
    '
    Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
    resources.ApplyResources(Me.StatusStrip1, "StatusStrip1")
    Me.StatusStrip1.Name = "StatusStrip1"
    '
    'ToolStripStatusLabel1
    '
    Me.ToolStripStatusLabel1.AutoToolTip = True
    Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
    resources.ApplyResources(Me.ToolStripStatusLabel1, "ToolStripStatusLabel1")
    Me.ToolStripStatusLabel1.Spring = True
    '
    'TranslationList
    '
    Me.TranslationList.AllColumns.Add(Me.OlvColumn1)
    Me.TranslationList.AlternateRowBackColor = System.Drawing.Color.LightGreen
    Me.TranslationList.CellEditActivation = BrightIdeasSoftware.ObjectListView.CellEditActivateMode.SingleClickAlways
    Me.TranslationList.CellEditUseWholeCell = False
    Me.TranslationList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.OlvColumn1})
    Me.TranslationList.Cursor = System.Windows.Forms.Cursors.Default
    Me.TranslationList.DataSource = Nothing
    resources.ApplyResources(Me.TranslationList, "TranslationList")
    Me.TranslationList.GridLines = True
    Me.TranslationList.HasCollapsibleGroups = False
    Me.TranslationList.HideSelection = False
    Me.TranslationList.HighlightBackgroundColor = System.Drawing.Color.Empty
    Me.TranslationList.HighlightForegroundColor = System.Drawing.Color.Empty
    Me.TranslationList.LargeImageList = Me.SmallImageList
    Me.TranslationList.Name = "TranslationList"
    Me.TranslationList.ShowGroups = False
    Me.TranslationList.SmallImageList = Me.SmallImageList
    Me.TranslationList.UseCompatibleStateImageBehavior = False
    Me.TranslationList.View = System.Windows.Forms.View.Details
    '
    'OlvColumn1
    '
    Me.OlvColumn1.AspectName = "Key"
    resources.ApplyResources(Me.OlvColumn1, "OlvColumn1")
    '
    'SmallImageList
    '
    Me.SmallImageList.ImageStream = CType(resources.GetObject("SmallImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.SmallImageList.TransparentColor = System.Drawing.Color.Transparent
    Me.SmallImageList.Images.SetKeyName(0, "Edit")
    '
    'OpenFileDialog1
    '
    Me.OpenFileDialog1.FileName = "OpenFileDialog1"
    '
    'FormTransAdmin
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.SplitContainer1)
    Me.Name = "FormTransAdmin"
    Me.SplitContainer1.Panel1.ResumeLayout(False)
    Me.SplitContainer1.Panel1.PerformLayout()
    Me.SplitContainer1.Panel2.ResumeLayout(False)
    Me.SplitContainer1.Panel2.PerformLayout()
    CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.SplitContainer1.ResumeLayout(False)
    Me.TableLayoutPanel1.ResumeLayout(False)
    Me.TableLayoutPanel1.PerformLayout()
    Me.ContextMenuFile.ResumeLayout(False)
    CType(Me.LangKeyList, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ContextMenuKey.ResumeLayout(False)
    Me.FlowLayoutPanel1.ResumeLayout(False)
    Me.FlowLayoutPanel1.PerformLayout()
    Me.ContextMenuCat.ResumeLayout(False)
    Me.ContextMenuLang.ResumeLayout(False)
    Me.FlowLayoutPanel2.ResumeLayout(False)
    Me.StatusStrip1.ResumeLayout(False)
    Me.StatusStrip1.PerformLayout()
    CType(Me.TranslationList, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
  Friend WithEvents TranslationList As BrightIdeasSoftware.DataListView
  Friend WithEvents OlvColumn1 As BrightIdeasSoftware.OLVColumn
  Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents LangKeyList As BrightIdeasSoftware.DataListView
  Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
  Friend WithEvents LabelCategories As System.Windows.Forms.Label
  Friend WithEvents CboCategory As System.Windows.Forms.ComboBox
  Friend WithEvents LabelLanguages As System.Windows.Forms.Label
  Friend WithEvents CboLang As System.Windows.Forms.ComboBox
  Friend WithEvents ExportCategory As System.Windows.Forms.Button
  Friend WithEvents FlowLayoutPanel2 As System.Windows.Forms.FlowLayoutPanel
  Friend WithEvents ExportAll As System.Windows.Forms.Button
  Friend WithEvents ImportExcel As System.Windows.Forms.Button
  Friend WithEvents BtnSave As System.Windows.Forms.Button
  Friend WithEvents ContextMenuCat As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents MenuDeleteCat As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents MenuAddCat As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ContextMenuLang As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents MenuDeleteLang As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents MenuAddLang As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ContextMenuKey As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents MenuDeleteKey As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents MenuAddKey As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents SmallImageList As System.Windows.Forms.ImageList
  Friend WithEvents MenuDeleteKeyLang As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents MenuEditKey As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
  Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
  Friend WithEvents BtnHelp As System.Windows.Forms.Button
  Friend WithEvents ContextMenuFile As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents InstalledPreferenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents GlobalPreferenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
  Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents LabelStatus As System.Windows.Forms.Label

End Class
