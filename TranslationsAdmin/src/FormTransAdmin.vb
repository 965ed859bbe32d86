' Administers a translations XML file in a Windows Forms window. On load, GetLanguageAndVersion
' picks the culture for the form's own texts, NLS loads those texts, and the translations file is
' looked up first under the registry's global preferences path and then in a local Preferences
' folder. One LangTranslationEditor wraps the loaded file and is shared by every handler, with
' TranslationRead as its reader. InitTablesAndCombos rebuilds the combo boxes and list columns
' after each structural change. Changes stay in memory until BtnSave writes the XML, and Excel
' export and import go through ImportExport.
Option Explicit On

Imports Microsoft.Win32
Imports System.IO
Imports BrightIdeasSoftware
Imports System.Text
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Text

Public Class FormTransAdmin
  ''' <summary>
  ''' Set in Form1_Load from TranslationEdit.TranslationReader and used here for language lookups,
  ''' names and counts, while every change goes through TranslationEdit.
  ''' </summary>
  Friend TranslationRead As LangTranslationReader
  Friend TranslationEdit As LangTranslationEditor
  ''' <summary>
  ''' Supplies the form's own interface strings through NLTranslate(section, key, arguments...), in
  ''' the language chosen by GetLanguageAndVersion.
  ''' </summary>
  Private MyNLS As NLS
  ''' <summary>
  ''' Culture name produced by GetLanguageAndVersion and handed to MyNLS.Language at load.
  ''' </summary>
  Private Culture As String
  ''' <summary>
  ''' Describes where the culture candidates came from, in the form "OS: &lt;name&gt;,
  ''' HKEY_CURRENT_USER: &lt;name&gt;", with ", SE: &lt;name&gt;" added when the installation's
  ''' culture was consulted.
  ''' </summary>
  Private CultureSource As String
  ''' <summary>
  ''' Holds the major version string once GetLanguageAndVersion has run, and GetToolsGlobalPath
  ''' passes it to ToolsRegistryPath to choose the version subkey.
  ''' </summary>
  Private SE_Version As Object = ""
  Private Const USER_ROOT As String = "HKEY_CURRENT_USER"
  Private Const MACHINE_ROOT As String = "HKEY_LOCAL_MACHINE"
  ''' <summary>
  ''' Format for the version subkey under REG_KEY_TOOLS_BASE; for example, version "7" gives
  ''' "Version 7".
  ''' </summary>
  Private Const REG_KEY_TOOLS_VERSION As String = "Version {0}"
  Private Const REG_KEY_TOOLS_BASE As String = "Software\VALRETIA\SE Tools"
  Private Const REG_VAL_GLOB_PREF_PATH As String = "GlobalPreferencesPath"
  Private Const REG_VAL_STD_CULTURE As String = "DefaultCulture"
  ''' <summary>
  ''' File name that is searched for in the global preferences folder and then in the local one.
  ''' </summary>
  Private TransFile As String = "Translations.xml"
  ''' <summary>
  ''' Text telling which folder the translations came from, shown in the status strip by
  ''' InitTablesAndCombos.
  ''' </summary>
  Private TranslationFileFrom As String = ""
  ''' <summary>
  ''' PrimLang, DisplayLang and SecLang hold language IDs returned by LanguageIndex, not positions
  ''' in the combo box or in the Languages list.
  ''' </summary>
  Private PrimLang As Integer
  Private DisplayLang As Integer
  ''' <summary>
  ''' Starts at 0 and is overwritten by CboLang_SelectedIndexChanged as soon as FillLanguagesCombo
  ''' selects its first entry.
  ''' </summary>
  Private SecLang As Integer = 0
  ''' <summary>
  ''' When True, DefineTranslationListColumns makes the third TranslationList column editable with a
  ''' single click.
  ''' </summary>
  Private EnableEdit As Boolean = True
  ''' <summary>
  ''' Set after a cell edit that changed a value, or after an import whose merge reported changes.
  ''' </summary>
  Private CellChanged As Boolean = False

  <STAThread()>
  Public Shared Sub Main()
    ' Passes the form's Visual Basic default instance, so the shown window is the same object that
    ' FormTransAdmin refers to elsewhere.
    Application.Run(FormTransAdmin)
  End Sub

  ''' <summary>
  ''' The order here matters: the culture must be known before NLS loads texts, the texts before
  ''' InitLanguageStrings, and the translations file before InitTablesAndCombos, because that method
  ''' reads TranslationEdit.
  ''' </summary>
  Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Dim PrefFolder As String = ""

    GetLanguageAndVersion()

    MyNLS = New NLS
    MyNLS.AppName = My.Application.Info.AssemblyName
    MyNLS.LangFilePath = My.Application.Info.DirectoryPath & "\Languages" ' Textdatei im prog-Verzeichnis
    MyNLS.Language = Culture

    ' A non-empty LastError means the texts for Culture could not be loaded, so the form switches
    ' to en-US.
    If MyNLS.LastError <> "" Then
      MsgBox("Error while loading texts: " & vbCrLf & MyNLS.LastError & vbCrLf + vbCrLf + "using default Language", MsgBoxStyle.Exclamation, My.Application.Info.Title)
      MyNLS.Language = "en-US"
    End If

    ' init strings from language file
    InitLanguageStrings(MyNLS)

    LangKeyList.FullRowSelect = True
    LangKeyList.UseTranslucentSelection = True
    ' Save starts disabled, and InitTablesAndCombos then sets it from the storage's DataChanged
    ' flag.
    BtnSave.Enabled = False

    ' Zuerst im Registry nach globaler Pref suchen
    ' =============================================================
    Dim PathTransFile As String = ""
    ' GetToolsGlobalPath returns an empty string when the registry key or value is missing.
    PrefFolder = GetToolsGlobalPath()
    PathTransFile = Path.Combine(PrefFolder, TransFile)
    ' The PrefFolder check is needed because Path.Combine("", TransFile) yields the bare file
    ' name, which would otherwise resolve against the working directory and be treated as the
    ' global path.
    If PrefFolder <> "" AndAlso File.Exists(PathTransFile) Then
      TranslationFileFrom = MyNLS.NLTranslate("TransAdmForm", "GlobalPath", TransFile, PrefFolder)
    Else
      ' Locale preferences suchen
      PrefFolder = "Preferences"
      ' The relative "Preferences" folder is resolved against the current working directory, as
      ' the full path in the error message shows.
      PathTransFile = Path.Combine(PrefFolder, TransFile)
      If File.Exists(PathTransFile) Then
        TranslationFileFrom = MyNLS.NLTranslate("TransAdmForm", "LocalPath", TransFile, PrefFolder)
      Else
        ' With no file in either place, the message shows the local full path and End stops the
        ' whole application at once.
        MsgBox(MyNLS.NLTranslate("Messages", "FileNotFound", Path.GetFullPath(PathTransFile)), MsgBoxStyle.Exclamation, My.Application.Info.Title)
        End
      End If
    End If

    ' load translations from XML
    TranslationEdit = New LangTranslationEditor(New LangTranslationXML(PathTransFile))
    ' InitTablesAndCombos and the handlers use this reader for index, name and count lookups.
    TranslationRead = TranslationEdit.TranslationReader

    InitTablesAndCombos(MyNLS)

    For Each sLang As String In TranslationEdit.TranslationReader.Languages
    Next

  End Sub

  '----------------------------------------------
  ' set current language strings  
  Private Sub InitLanguageStrings(ByVal myNLS As NLS)

    Me.Text = myNLS.NLTranslate("TransAdmForm", "FormName")
    LabelCategories.Text = myNLS.NLTranslate("TransAdmForm", "LblCategories")
    LabelLanguages.Text = myNLS.NLTranslate("TransAdmForm", "LblLanguages")
    BtnHelp.Text = myNLS.NLTranslate("TransAdmForm", "BtnHelp")
    BtnSave.Text = myNLS.NLTranslate("TransAdmForm", "BtnSave")
    ExportCategory.Text = myNLS.NLTranslate("TransAdmForm", "BtnExportCategory")
    ExportAll.Text = myNLS.NLTranslate("TransAdmForm", "BtnExportAll")
    ImportExcel.Text = myNLS.NLTranslate("TransAdmForm", "BtnImport")

    ContextMenuCat.Items(0).Text = myNLS.NLTranslate("ContextMenu", "AddCategory")
    ContextMenuCat.Items(1).Text = myNLS.NLTranslate("ContextMenu", "DeleteCategory")

    ContextMenuLang.Items(0).Text = myNLS.NLTranslate("ContextMenu", "AddLanguage")
    ContextMenuLang.Items(1).Text = myNLS.NLTranslate("ContextMenu", "DeleteLanguage")

    ContextMenuKey.Items(0).Text = myNLS.NLTranslate("ContextMenu", "AddKey")
    ContextMenuKey.Items(1).Text = myNLS.NLTranslate("ContextMenu", "EditKey")
    ContextMenuKey.Items(2).Text = myNLS.NLTranslate("ContextMenu", "DeleteKey")
    ContextMenuKey.Items(3).Text = myNLS.NLTranslate("ContextMenu", "DeleteKeyLanguage")

  End Sub

  ''' <summary>
  ''' Rebuilds the status texts, both combos and both lists' columns from TranslationEdit. The
  ''' optional indices restore the previous selection after a change; an index at or beyond the new
  ''' item count leaves the selection as the fill left it.
  ''' </summary>
  Private Sub InitTablesAndCombos(ByVal myNLS As NLS, Optional ByVal currentCategory As Integer = 0,
                                  Optional ByVal currentLanguage As Integer = 0)

    ' fill combo boxes
    ToolStripStatusLabel1.Text = TranslationFileFrom
    ' The LblInfo text receives three arguments: the counts of categories, languages and
    ' translations.
    LabelStatus.Text = myNLS.NLTranslate("TransAdmForm", "LblInfo",
                                         CStr(TranslationEdit.TranslationStorage.CategoryCount),
                                         CStr(TranslationEdit.TranslationStorage.LanguageCount),
                                         CStr(TranslationEdit.TranslationStorage.TranslationCount))

    ' Maps the storage's primary language code to its ID; this language fills TranslationList's
    ' read-only column.
    PrimLang = TranslationRead.LanguageIndex(TranslationEdit.TranslationStorage.PrimaryLanguage)
    ' Category names in the combo are shown in the language "DE", whatever the interface culture
    ' is.
    DisplayLang = TranslationRead.LanguageIndex("DE")

    ' Categories are filled first, because FillLanguagesCombo raises CboLang_SelectedIndexChanged,
    ' and that handler reads CboCategory.SelectedItem and PrimLang.
    FillCategoriesCombo(TranslationEdit, DisplayLang, CboCategory)

    FillLanguagesCombo(TranslationEdit, PrimLang, CboLang)
    ' define Columns in 2 listviews
    DefineLangKeyListColumns(myNLS)
    ' SecLang already holds the first language's ID at this point, set by the handler that
    ' FillLanguagesCombo triggered.
    DefineTranslationListColumns(PrimLang, SecLang, myNLS)


    ' The guards keep SelectedIndex in range after a category or language was deleted; for
    ' example, restoring index 2 when only 2 items remain is skipped.
    If currentCategory < CboCategory.Items.Count Then
      CboCategory.SelectedIndex = currentCategory
    End If
    If currentLanguage < CboLang.Items.Count Then
      CboLang.SelectedIndex = currentLanguage
    End If
    BtnSave.Enabled = TranslationEdit.TranslationStorage.DataChanged

  End Sub

  ' fill categories combo
  Private Sub FillCategoriesCombo(ByVal TheTrans As LangTranslationEditor, ByVal DisplayLanguage As Integer,
                                  ByRef cbo As ComboBox)

    ' Uses category names translated into DisplayLanguage. If every category has a translation,
    ' that list is bound directly; otherwise the list from GetCategories is bound, with the
    ' Translation of each matching CatID overwritten. For example, with 3 categories of which 2
    ' are translated, Count 2 is less than 3, so the merged list is used.
    Dim CatsTranslated As List(Of LangTranslationEditor.CategoryTranslated) = TheTrans.GetCategoriesTranslated(DisplayLanguage)
    If CatsTranslated.Count > 0 And CatsTranslated.Count >= TheTrans.TranslationStorage.CategoryCount Then

      cbo.DataSource = TheTrans.GetCategoriesTranslated(DisplayLanguage)
      cbo.DisplayMember = "Translation"
      cbo.ValueMember = "CatID"

    Else
      Dim GlobCats As List(Of LangTranslationEditor.CategoryTranslated) = TheTrans.GetCategories
      ' When no category is translated, GetCategories is bound unchanged.
      If CatsTranslated.Count > 0 Then
        For i As Integer = 0 To GlobCats.Count - 1
          For Each item As LangTranslationEditor.CategoryTranslated In CatsTranslated
            If item.CatID = GlobCats(i).CatID Then
              GlobCats(i).Translation = item.Translation

            End If
          Next
        Next
      End If
      ' Handlers cast SelectedItem back to CategoryTranslated and use its CatName, so the bound
      ' items must be of that type.
      cbo.DataSource = GlobCats
      cbo.DisplayMember = "Translation"
      cbo.ValueMember = "CatID"
    End If


  End Sub

  ' fill languages combo
  Private Sub FillLanguagesCombo(ByVal TheTrans As LangTranslationEditor, ByVal PrimLang As Integer,
                                 ByRef cbo As ComboBox)

    ' Items are anonymous objects, and the handlers read their Name and Index through late binding
    ' on SelectedItem.
    cbo.Items.Clear()
    ' Walks the languages from 1 to LanguageCount and reads Languages(ind - 1), so Languages must
    ' hold at least LanguageCount entries.
    For ind As Integer = 1 To TheTrans.TranslationStorage.LanguageCount
      ' Index is the language's ID (LanguageIndex), not its position in Languages.
      ' CboLang_SelectedIndexChanged copies it into SecLang.
      cbo.Items.Add(New With {.Name = TheTrans.TranslationReader.Languages(ind - 1), .Index = TheTrans.TranslationReader.LanguageIndex(TheTrans.TranslationReader.Languages(ind - 1))})

    Next
    cbo.DisplayMember = "Name"
    cbo.ValueMember = "Index"


    ' Selecting entry 0 raises CboLang_SelectedIndexChanged, and it throws
    ' ArgumentOutOfRangeException when the storage has no languages.
    cbo.SelectedIndex = 0

  End Sub

  ' helper function
  Private Sub PrintDataset(ByVal DSin As DataSet)

    Dim bu As New StringBuilder
    Dim intCount As Integer
    Dim rowLoop As IEnumerator

    For intCount = 0 To DSin.Tables.Count - 1
      rowLoop = DSin.Tables(intCount).Rows.GetEnumerator()
      Do While rowLoop.MoveNext()
        Dim Row As DataRow = CType(rowLoop.Current, DataRow)
        bu.Clear()
        bu.Append("Row: ")
        For Each o As Object In Row.ItemArray
          bu.AppendFormat("'{0}'/", o.ToString())
        Next
      Loop
    Next

  End Sub

  ''' <summary>
  ''' Clears and recreates the three columns, so repeated calls do not add duplicates. The aspect
  ''' names Key, Translation and LangCount must match properties of the items from
  ''' GetTranslationKeyInfo.
  ''' </summary>
  Private Sub DefineLangKeyListColumns(ByVal MyNLS As NLS)

    LangKeyList.AllColumns.Clear()

    Dim ColKey As New OLVColumn(MyNLS.NLTranslate("LanguageKeyList", "ColKey"), "Key")
    ' Each column is first sized to its header and then given a minimum width.
    ColKey.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
    ColKey.MinimumWidth = 50
    LangKeyList.AllColumns.Add(ColKey)

    Dim ColTrans As New OLVColumn(MyNLS.NLTranslate("LanguageKeyList", "ColTrans"), "Translation")
    ColTrans.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
    ColTrans.MinimumWidth = 80
    LangKeyList.AllColumns.Add(ColTrans)

    Dim ColLang As New OLVColumn(MyNLS.NLTranslate("LanguageKeyList", "ColLang"), "LangCount")
    ColLang.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
    ColLang.MinimumWidth = 50
    LangKeyList.AllColumns.Add(ColLang)

    LangKeyList.RebuildColumns()
  End Sub


  '-----------------------------------------------
  ' Dynamic creation of the huge list of translations
  Private Sub DefineTranslationListColumns(ByVal PrimLang As Integer, ByVal SecLang As Integer, ByVal MyNLS As NLS)

    Try

      TranslationList.FullRowSelect = True
      TranslationList.CellEditUseWholeCell = True
      TranslationList.UseExplorerTheme = True
      TranslationList.AllColumns(0).Text = MyNLS.NLTranslate("TranslationList", "ColKey")
      TranslationList.AllColumns(0).IsEditable = False

      ' The header shows the language code, and the tooltip shows the language name.
      TranslationList.AllColumns(1).Text = TranslationRead.GetLanguage(PrimLang)
      TranslationList.AllColumns(1).ToolTipText = TranslationRead.GetLanguageName(PrimLang)
      TranslationList.AllColumns(1).IsEditable = False

      TranslationList.AllColumns(2).Text = TranslationRead.GetLanguage(SecLang)
      TranslationList.AllColumns(2).ToolTipText = TranslationRead.GetLanguageName(SecLang)

      ' The "Edit" key refers to an image in the list's header image list and marks the editable
      ' column.
      TranslationList.AllColumns(2).HeaderImageKey = "Edit"

      If EnableEdit Then
        ' SELECT SINGLE: you can select one cell in listview to edit
        TranslationList.CellEditActivation = ObjectListView.CellEditActivateMode.SingleClick
        ' is 2nd column editable
        TranslationList.AllColumns(2).IsEditable = True
      Else
        TranslationList.CellEditActivation = ObjectListView.CellEditActivateMode.None
      End If
    Catch ex As Exception


    End Try

    TranslationList.RebuildColumns()

  End Sub

  ' -------------------------------------------------------
  ' Export translations for current category
  Private Sub ExportCategory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportCategory.Click
    ' Exports only the selected category, with the languages in Languages order. The filter string
    ' takes the form "<text> (*.xlsx)|*.xlsx".
    Dim Ds As DataSet
    ' set filetype and start Save Dialog
    SaveFileDialog1.Filter = MyNLS.NLTranslate("FileDialog", "ExcelFile") & " (*.xlsx)|*.xlsx"
    SaveFileDialog1.FilterIndex = 1
    SaveFileDialog1.RestoreDirectory = True

    If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
      Ds = TranslationEdit.GenerateTranslationDataSet(CType(CboCategory.SelectedItem, LangTranslationEditor.CategoryTranslated).CatName,
                                                      TranslationRead.Languages)

      ImportExport.SaveDatasetToExcelFile(Ds, SaveFileDialog1.FileName)

    End If

  End Sub


  '-----------------------------------------------------------
  ' export all translations to Excel file
  Private Sub ExportAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportAll.Click

    Dim Ds As DataSet

    ' set filetype and start Save Dialog
    SaveFileDialog1.Filter = MyNLS.NLTranslate("FileDialog", "ExcelFile") & " (*.xlsx)|*.xlsx"
    SaveFileDialog1.FilterIndex = 1
    SaveFileDialog1.RestoreDirectory = True

    If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
      ' Passes an empty category name together with the sorted language list for the export of all
      ' translations.
      Ds = TranslationEdit.GenerateTranslationDataSet("",
                                                      TranslationRead.LanguagesSorted)

      ImportExport.SaveDatasetToExcelFile(Ds, SaveFileDialog1.FileName)

    End If

  End Sub

  ''' <summary>
  ''' Reads the chosen workbook into a DataSet, merges it into TranslationEdit, and then rebuilds
  ''' the view. The rebuild runs with default arguments, so both combos fall back to their first
  ''' entry.
  ''' </summary>
  Private Sub ImportExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportExcel.Click

    OpenFileDialog1.InitialDirectory = "c:\"
    OpenFileDialog1.Filter = MyNLS.NLTranslate("FileDialog", "ExcelFile") & " (*.xlsx)|*.xlsx"
    OpenFileDialog1.FilterIndex = 1
    OpenFileDialog1.RestoreDirectory = True


    If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
      Try
        Dim Ds As DataSet

        Ds = ImportExport.ImportExcelFileToDataset(OpenFileDialog1.FileName, 1, 2)
        ' A True result means the merge changed data, so CellChanged is set.
        If ImportExport.MergeImportToTranslations(TranslationEdit, Ds, True, MyNLS) Then
          CellChanged = True
        End If

        'fill combo boxes
        InitTablesAndCombos(MyNLS)

      Catch ex As Exception

        ' Any failure while reading or merging is only shown to the user, and the rebuild is
        ' skipped.
        MsgBox(ex.Message)
      End Try

    End If

  End Sub

  Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click

    ' Writes the in-memory storage back to its XML file; the button's enabled state is refreshed
    ' only on the next InitTablesAndCombos.
    TranslationEdit.TranslationStorage.SaveToXMLFile(True)

  End Sub

  ''' <summary>
  ''' Refills both lists for the chosen category, and also runs when InitTablesAndCombos binds or
  ''' selects categories.
  ''' </summary>
  Private Sub CboCategory_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboCategory.SelectedIndexChanged

    ' neue Liste in Liste langkeylist
    LangKeyList.DataSource = TranslationEdit.GetTranslationKeyInfo(0,
                                                                   CType(CboCategory.SelectedItem, LangTranslationEditor.CategoryTranslated).CatName)
    ' Deletion is offered only for categories after the first one, matching DecideRightClickMenu,
    ' which disables key actions on index 0.
    MenuDeleteCat.Enabled = CboCategory.SelectedIndex > 0
    For Each Col As OLVColumn In LangKeyList.AllColumns
      Col.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)

    Next

    ' neue Liste in TranslationList
    TranslationList.DataSource = TranslationEdit.GetTranslationList(PrimLang,
                                                                    SecLang,
                                                                    CType(CboCategory.SelectedItem, LangTranslationEditor.CategoryTranslated).CatName)
    ' The key column is sized to its header with a minimum of 50, and the language columns are
    ' sized to their content with a minimum of 100.
    For Each Col As OLVColumn In TranslationList.AllColumns
      If Col.Index = 0 Then
        Col.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
        Col.MinimumWidth = 50
      Else
        Col.AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
        Col.MinimumWidth = 100
      End If
    Next

  End Sub

  ' ------------------------------------------
  ' new language was selected
  Private Sub CboLang_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboLang.SelectedIndexChanged

    ' Index is the language ID stored by FillLanguagesCombo, so SecLang can be passed straight to
    ' GetTranslationList and GetLanguage.
    SecLang = CInt(CboLang.SelectedItem.Index)

    ' refill datalistview
    TranslationList.DataSource = TranslationEdit.GetTranslationList(PrimLang,
                                                                    SecLang,
                                                                    CType(CboCategory.SelectedItem, LangTranslationEditor.CategoryTranslated).CatName)
    ' set caption for secondary language
    TranslationList.AllColumns(2).Text = TranslationRead.GetLanguage(SecLang)
    TranslationList.AllColumns(2).ToolTipText = TranslationRead.GetLanguageName(SecLang)

    ' update contextmenu
    MenuDeleteLang.Enabled = Not (SecLang = PrimLang)
    MenuDeleteKeyLang.Enabled = Not (SecLang = PrimLang)

  End Sub

  ' -------------------------------------------
  ' action after editing cell in Translation listview
  Private Sub TranslationList_CellEditFinished(ByVal sender As Object, ByVal e As BrightIdeasSoftware.CellEditEventArgs) Handles TranslationList.CellEditFinished

    ' The comparison is made on Object values through late binding. An unchanged value skips the
    ' storage update and leaves the Save button as it is.
    If Not e.Value = e.NewValue Then
      CellChanged = True
      ' change text,the subitem changed to
      TranslationEdit.AddTranslation(CType(CboCategory.SelectedItem, LangTranslationEditor.CategoryTranslated).CatName,
                                     CStr(CboLang.SelectedItem.Name),
                                     e.ListViewItem.Text, CStr(e.NewValue), True)
      ' refill langkeylist
      LangKeyList.DataSource = TranslationEdit.GetTranslationKeyInfo(0,
                                                                     CType(CboCategory.SelectedItem, LangTranslationEditor.CategoryTranslated).CatName)

      ' The key list is refreshed so that its LangCount column reflects the new translation.
      BtnSave.Enabled = True
    End If

  End Sub


#Region "Menu Actions start here"

  '------------------------------------------------
  ' setup of contextmenu is done here
  Private Sub LangKeyList_CellRightClick(ByVal sender As Object, ByVal e As BrightIdeasSoftware.CellRightClickEventArgs) Handles LangKeyList.CellRightClick

    ' ObjectListView shows the strip assigned to e.MenuStrip, and Nothing suppresses the menu.
    e.MenuStrip = DecideRightClickMenu(e.Model, e.Column)

  End Sub

  '-----------------------------------------------------
  ' show help
  Private Sub BtnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnHelp.Click

    ' The relative help path is resolved against the current working directory.
    Help.ShowHelp(Me, ".\Docs\TransAdmin_DE.html")

  End Sub

  '-----------------------------------------------------
  ' delete key and all translations
  Private Sub MenuDeleteKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDeleteKey.Click

    ' Confirms and then deletes a key in every language. When the key has no translations,
    ' keycount is 0, no question is asked and nothing is deleted.
    Dim keycount As Integer
    Dim CatName As String = CType(CboCategory.SelectedItem, LangTranslationEditor.CategoryTranslated).CatName
    Dim KeyName As String = CType(LangKeyList.SelectedItem.RowObject, LangTranslationEditor.TranslationInfo).Key

    keycount = TranslationRead.TranslationCountByKey(CatName, KeyName)

    If keycount > 0 AndAlso
      MsgBox(MyNLS.NLTranslate("Messages", "AskDeleteAllKeyTranslations", CStr(keycount), KeyName), MsgBoxStyle.YesNo, My.Application.Info.Title) = MsgBoxResult.Yes Then

      ' An empty language argument is used here for removing the key from all languages.
      TranslationEdit.DeleteKey(CatName, "", KeyName)
      InitTablesAndCombos(MyNLS, CboCategory.SelectedIndex, CboLang.SelectedIndex)
    End If

  End Sub

  '-----------------------------------------------------
  ' delete only language (a whole column)
  Private Sub MenuDeleteKeyLang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDeleteKeyLang.Click

    ' Removes only the selected key's translation in the language chosen in CboLang, without
    ' asking for confirmation.
    TranslationEdit.DeleteKey(CType(CboCategory.SelectedItem, LangTranslationEditor.CategoryTranslated).CatName, CStr(CboLang.SelectedItem.Name),
                           CType(LangKeyList.SelectedItem.RowObject, LangTranslationEditor.TranslationInfo).Key)
    InitTablesAndCombos(MyNLS, CboCategory.SelectedIndex, CboLang.SelectedIndex)

  End Sub

  '-----------------------------------------------------
  ' add new key
  Private Sub MenuAddKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddKey.Click

    ' Opens NewValuesForm in key mode and adds the new key with its text in the primary language.
    Dim tbTransName As String = ""
    Dim tbTranslation As String = ""
    Dim formNewKey As NewValuesForm

    formNewKey = New NewValuesForm
    formNewKey.MyNls = MyNLS
    formNewKey.LabelInfo.Text = MyNLS.NLTranslate("NewKeyForm", "LabelInfoNewKey")
    formNewKey.LblValue1.Text = MyNLS.NLTranslate("NewKeyForm", "ValKey1")
    formNewKey.LblValue2.Text = MyNLS.NLTranslate("NewKeyForm", "ValKey2")
    formNewKey.TransEdit = TranslationEdit
    formNewKey.CurrentCategory = CType(CboCategory.SelectedItem, LangTranslationEditor.CategoryTranslated).CatName
    formNewKey.ValidateType = NewValuesForm.EValidateType.Key

    'Ausführen Dialog "add key"
    If formNewKey.ShowDialog() = Windows.Forms.DialogResult.OK Then
      tbTransName = formNewKey.TBoxValue1.Text.Trim()
      tbTranslation = formNewKey.TBoxValue2.Text.Trim()
      ' The input is rejected only when both fields are empty; when just one is empty, it is
      ' passed on as an empty string.
      If Not (String.IsNullOrEmpty(tbTransName) And String.IsNullOrEmpty(tbTranslation)) Then
        ' tbTransName und tbTranslation speichern in xml
        TranslationEdit.AddKey(CType(CboCategory.SelectedItem, LangTranslationEditor.CategoryTranslated).CatName,
                                         TranslationRead.GetLanguage(PrimLang),
                                         tbTransName, tbTranslation)

      Else
        MsgBox(MyNLS.NLTranslate("Messages", "EnterValues"), MsgBoxStyle.Information, My.Application.Info.Title)
      End If

      'fill combo boxes
      InitTablesAndCombos(MyNLS, CboCategory.SelectedIndex, CboLang.SelectedIndex)


    End If
  End Sub


  '-----------------------------------------------------
  ' Edit key and translations
  Private Sub MenuEditKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditKey.Click

    ' Prefills the dialog with the selected key and its primary-language text. ChangeKey then
    ' receives both the old and the new pair, so it can rename the key and update the text
    ' together.
    Dim tbTransName As String = ""
    Dim tbTranslation As String = ""
    Dim oldKey As String
    Dim oldTranslation As String
    Dim formNewKey As NewValuesForm

    formNewKey = New NewValuesForm
    formNewKey.MyNls = MyNLS
    formNewKey.LabelInfo.Text = MyNLS.NLTranslate("NewKeyForm", "LabelInfoChangeKey")
    formNewKey.LblValue1.Text = MyNLS.NLTranslate("NewKeyForm", "ValKey1")
    formNewKey.LblValue2.Text = MyNLS.NLTranslate("NewKeyForm", "ValKey2")
    formNewKey.TransEdit = TranslationEdit
    formNewKey.CurrentCategory = CType(CboCategory.SelectedItem, LangTranslationEditor.CategoryTranslated).CatName
    oldKey = CType(LangKeyList.SelectedItem.RowObject, LangTranslationEditor.TranslationInfo).Key
    oldTranslation = TranslationRead.GetTranslation(formNewKey.CurrentCategory,
                                                          TranslationRead.GetLanguage(PrimLang),
                                                          oldKey)

    'Dialog mit alten Feldwerten füllen
    formNewKey.TBoxValue1.Text = oldKey
    formNewKey.TBoxValue2.Text = oldTranslation
    ' The dialog receives the old key alongside ValidateType Key.
    formNewKey.OldKey = oldKey
    formNewKey.ValidateType = NewValuesForm.EValidateType.Key

    If formNewKey.ShowDialog() = Windows.Forms.DialogResult.OK Then
      tbTransName = formNewKey.TBoxValue1.Text.Trim()
      tbTranslation = formNewKey.TBoxValue2.Text.Trim()
      If Not (String.IsNullOrEmpty(tbTransName) And String.IsNullOrEmpty(tbTranslation)) Then

        TranslationEdit.ChangeKey(formNewKey.CurrentCategory,
                                   TranslationRead.GetLanguage(PrimLang),
                                   oldKey, oldTranslation, tbTransName, tbTranslation)

      Else
        MsgBox(MyNLS.NLTranslate("Messages", "EnterValues"), MsgBoxStyle.Information, My.Application.Info.Title)
      End If

      'fill combo boxes
      InitTablesAndCombos(MyNLS, CboCategory.SelectedIndex, CboLang.SelectedIndex)


    End If

  End Sub


  ' DeleteLanguage (delete column with all translations)
  Private Sub MenuDeleteLang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDeleteLang.Click

    ' The language is identified by its code from the combo item's Name. When it has no
    ' translations, the condition is False and nothing is removed.
    Dim CurrentLanguage As String = CStr(CboLang.SelectedItem.Name)
    Dim iCount As Integer

    iCount = TranslationRead.TranslationCountByLanguage(CurrentLanguage)

    If iCount > 0 AndAlso
      MsgBox(MyNLS.NLTranslate("Messages", "AskDeleteAllLanguageTranslations",
                               TranslationRead.FindLanguageName(CurrentLanguage), CStr(iCount)),
             MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, My.Application.Info.Title) = MsgBoxResult.Yes Then

      ' All translations are removed before the language itself.
      TranslationEdit.DeleteAllTranslationsForLanguage(CurrentLanguage)
      TranslationEdit.DeleteLanguage(CurrentLanguage)
      ' After a deletion, the restored language index may exceed the new count; for example, index
      ' 2 with 2 languages left keeps entry 0 selected.
      InitTablesAndCombos(MyNLS, CboCategory.SelectedIndex, CboLang.SelectedIndex)
    End If

  End Sub


  ' Add Language (add column)
  Private Sub MenuAddLang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddLang.Click

    Dim tbTransName As String = ""
    Dim formNewKey As NewValuesForm = New NewValuesForm

    'Initialisierung Dialog "add language"
    formNewKey.MyNls = MyNLS
    formNewKey.LabelInfo.Text = MyNLS.NLTranslate("NewKeyForm", "LabelInfoNewLang")
    formNewKey.LblValue1.Text = MyNLS.NLTranslate("NewKeyForm", "ValLang1")
    formNewKey.LblValue2.Text = MyNLS.NLTranslate("NewKeyForm", "ValLang2")
    ' Only the culture code is entered; the display name is derived from CultureInfo below.
    formNewKey.TBoxValue2.Enabled = False
    formNewKey.TransEdit = TranslationEdit
    formNewKey.ValidateType = NewValuesForm.EValidateType.Language

    'Ausführen Dialog "add language"
    If formNewKey.ShowDialog() = Windows.Forms.DialogResult.OK Then
      tbTransName = formNewKey.TBoxValue1.Text.Trim()
      Try
        ' The CultureInfo constructor throws for an unknown culture name, and the catch then
        ' skips AddLanguage and shows the message. EnglishName becomes the display name; for example,
        ' "de-DE" gives "German (Germany)".
        Dim ci As Globalization.CultureInfo = New Globalization.CultureInfo(tbTransName)
        TranslationEdit.AddLanguage(tbTransName, ci.EnglishName)
      Catch ex As Exception
        MsgBox(ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.Title)
      End Try

      'fill combo boxes
      InitTablesAndCombos(MyNLS, CboCategory.SelectedIndex, CboLang.SelectedIndex)


    End If
  End Sub


  '-----------------------------------------------------
  ' DeleteCategory
  Private Sub MenuDeleteCat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDeleteCat.Click

    ' Result starts as DialogResult.None. The MsgBox answer is cast to DialogResult, which works
    ' because both enums use the value 6 for Yes.
    Dim CurrentCategory As String = CType(CboCategory.SelectedItem, LangTranslationEditor.CategoryTranslated).CatName
    Dim Result As DialogResult
    Dim iCount As Integer

    iCount = TranslationRead.TranslationCountByCategory(CurrentCategory)

    If iCount > 0 Then
      Result = CType(MsgBox(MyNLS.NLTranslate("Messages", "AskDeleteAllCategoryTranslations", CurrentCategory, CStr(iCount)),
             MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, My.Application.Info.Title), DialogResult)
    End If
    ' A category without translations is deleted without confirmation, because iCount = 0
    ' satisfies the condition.
    If Result = DialogResult.Yes Or iCount = 0 Then

      ' Erst die ganzen Übersetzungen löschen
      TranslationEdit.DeleteAllTranslationsForCategory(CurrentCategory)
      TranslationEdit.DeleteCategory(CurrentCategory)

      'fill combo boxes
      InitTablesAndCombos(MyNLS, 0, CboLang.SelectedIndex)
    End If

  End Sub

  '---------------------------------------------------------------
  ' add new Category
  Private Sub MenuAddCat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddCat.Click

    ' Adds a category by its name and, if a second value is given, adds that value as the
    ' category's translation in the storage's primary language, passed as a language code.
    Dim tbTransName As String = ""
    Dim tbTranslation As String = ""
    Dim formNewKey As NewValuesForm

    formNewKey = New NewValuesForm
    formNewKey.MyNls = MyNLS
    formNewKey.LabelInfo.Text = MyNLS.NLTranslate("NewKeyForm", "LabelInfoNewCategory")
    formNewKey.LblValue1.Text = MyNLS.NLTranslate("NewKeyForm", "ValCat1")
    formNewKey.LblValue2.Text = MyNLS.NLTranslate("NewKeyForm", "ValCat2")
    formNewKey.TransEdit = TranslationEdit
    formNewKey.CurrentCategory = ""
    formNewKey.ValidateType = NewValuesForm.EValidateType.Category

    'Ausführen Dialog "add category"
    If formNewKey.ShowDialog() = Windows.Forms.DialogResult.OK Then
      tbTransName = formNewKey.TBoxValue1.Text.Trim()
      tbTranslation = formNewKey.TBoxValue2.Text.Trim()
      ' Only the category name is required; an empty translation just skips
      ' AddCategoryTranslation.
      If Not String.IsNullOrEmpty(tbTransName) Then
        ' tbTransName und tbTranslation speichern in xml
        TranslationEdit.AddCategory(tbTransName)
        If Not String.IsNullOrEmpty(tbTranslation) Then
          TranslationEdit.AddCategoryTranslation(tbTransName,
                                                 TranslationEdit.TranslationStorage.PrimaryLanguage,
                                                 tbTranslation)
        End If
      Else
        MsgBox(MyNLS.NLTranslate("Messages", "EnterNewCategory"), MsgBoxStyle.Information, My.Application.Info.Title)
      End If

      'fill combo boxes
      InitTablesAndCombos(MyNLS, CboCategory.SelectedIndex, CboLang.SelectedIndex)


    End If
  End Sub


  '-----------------------------------------------------------------
  ' hole den tools pref path aus global config
  ' die Pfade in der Registry können die folgenden sein bzw. umfassen:
  '   HKEY_LOCAL_MACHINE\Software\VALRETIA\SE Tools\Version X
  '   HKEY_LOCAL_MACHINE\Software\VALRETIA\SE Tools\GlobalPreferencesPath
  '   HKEY_LOCAL_MACHINE\Software\VALRETIA\SE Tools\DefaultCulture
  Private Function GetToolsGlobalPath() As String

    ' Always reads from the machine root under the version subkey built from SE_Version. A missing
    ' key makes GetValue return Nothing, its ToString throws, and the catch leaves RV as an empty
    ' string.
    Dim CurrKey As String
    Dim RV As String = ""

    CurrKey = ToolsRegistryPath(False, CStr(SE_Version))

    Try
      RV = Registry.GetValue(CurrKey, REG_VAL_GLOB_PREF_PATH, "").ToString()
    Catch ex As Exception
    End Try

    Return RV

  End Function

  ''' <summary>
  ''' Builds a full registry key path. For example, FromUser False with version "12" gives
  ''' "HKEY_LOCAL_MACHINE\Software\...\SE Tools\Version 12", and "0" gives the base key without a
  ''' version subkey.
  ''' </summary>
  Private Function ToolsRegistryPath(ByVal FromUser As Boolean, ByVal CurrentSEVersion As String) As String

    Dim root As String
    Dim RegPath As String

    If FromUser Then root = USER_ROOT Else root = MACHINE_ROOT

    ' The version must be convertible to Double; a non-numeric string such as "" makes CType throw
    ' InvalidCastException.
    If CType(CurrentSEVersion, Double) = 0 Then
      RegPath = root & "\" & REG_KEY_TOOLS_BASE
    Else
      RegPath = root & "\" & REG_KEY_TOOLS_BASE & "\" & String.Format(REG_KEY_TOOLS_VERSION, CurrentSEVersion)
    End If

    Return RegPath

  End Function


#End Region

  '--------------------------------------------------------------------
  ' Get language and version from environment and/or registry
  Private Sub GetLanguageAndVersion()

    Dim SeInstall As SolidEdgeInstallData_VALRETIA.SEInstallData = Nothing
    Dim cultureOS As String = ""
    Dim CultureUser As String = ""
    Dim CultureSE As String = ""
    Dim CultureKey As String

    Culture = ""
    CultureSource = ""

    ' 1. Versuch: nach Defaultculture in der NET-Umgebung (OS-Setting)
    CultureKey = ToolsRegistryPath(True, CStr(0))
    Try
      ' A missing key makes GetValue return Nothing, its ToString throws, and the catch leaves
      ' CultureUser empty.
      CultureUser = Registry.GetValue(CultureKey, REG_VAL_STD_CULTURE, "").ToString()
    Catch ex As Exception
    End Try
    cultureOS = Globalization.CultureInfo.CurrentUICulture.Name
    CultureSource = "OS: " & cultureOS & ", HKEY_CURRENT_USER: " & CultureUser

    ' A New expression never yields Nothing, so the following block runs whenever the constructor
    ' returns.
    SeInstall = New SolidEdgeInstallData_VALRETIA.SEInstallData

    ' wenn kein SE vorhanden ist, steht die nachfolgende Variable auf Nothing
    If SeInstall IsNot Nothing Then

      ' Stored for GetToolsGlobalPath, which Form1_Load calls after this method.
      SE_Version = SeInstall.GetMajorVersion.ToString

      ' 2. Versuch: nach Language and Culture in der SE-Installation (ohne Berücksichtigung von Service Packs)
      If CultureUser = "" Then
        ' The installation's language ID is turned into a culture name, and this is only consulted
        ' when no user culture is set.
        CultureSE = Globalization.CultureInfo.GetCultureInfo(SeInstall.GetLanguageID()).Name
        CultureSource = CultureSource & ", SE: " & CultureSE
      End If

      ' The wrapper is released explicitly when it is a COM object, rather than waiting for
      ' garbage collection.
      If System.Runtime.InteropServices.Marshal.IsComObject(SeInstall) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(SeInstall)

    End If

    ' Entscheidung für Kultur der Fehlertexte:
    ' Nimm Einstellung von OS wenn keine Verbandstools Kultur gesetzt ist und kein SE vorhanden ist
    If CultureUser = "" And CultureSE = "" Then
      Culture = cultureOS
      Registry.SetValue(CultureKey, REG_VAL_STD_CULTURE, cultureOS)
      CultureUser = cultureOS
    End If

    ' Nimm die Defaults von SE, wenn keine Verbandstools Kultur gesetzt ist
    If CultureUser = "" And Not CultureSE = "" Then
      Registry.SetValue(CultureKey, REG_VAL_STD_CULTURE, CultureSE)
      Culture = CultureSE
    Else
      Culture = CultureUser
    End If

  End Sub

  '---------------------------------------------------------------
  ' try saving eddited value
  Private Sub SaveEditedValues()

    Dim item As LangTranslationEditor.TranslationPrimSec
    Dim enumitem As IEnumerator = TranslationList.Objects.GetEnumerator

    Do While enumitem.MoveNext()
      item = CType(enumitem.Current, LangTranslationEditor.TranslationPrimSec)

    Loop


  End Sub

#Region "Context menu strip "

  '----------------------------------------------------
  ' decide which contextmenu should be active
  Private Function DecideRightClickMenu(ByVal Model As Object, ByVal Column As BrightIdeasSoftware.OLVColumn) As ContextMenuStrip

    If CboCategory.SelectedIndex < 0 Then
      Return Nothing

    ElseIf CboCategory.SelectedIndex > 0 Then
      If Model Is Nothing Then
        ' only add key available
        ContextMenuKey.Items(0).Enabled = True
        ContextMenuKey.Items(1).Enabled = False
        ContextMenuKey.Items(2).Enabled = False
        ContextMenuKey.Items(3).Enabled = False
        Return ContextMenuKey
      Else
        ' edit symbols, full menu
        ContextMenuKey.Items(0).Enabled = True
        ContextMenuKey.Items(1).Enabled = True
        ContextMenuKey.Items(2).Enabled = True
        ContextMenuKey.Items(3).Enabled = True
        Return ContextMenuKey
      End If

    Else

      ' only general category is shown in cbocategory;
      ' disable all menu entries in keymenu
      ContextMenuKey.Items(0).Enabled = False
      ContextMenuKey.Items(1).Enabled = False
      ContextMenuKey.Items(2).Enabled = False
      ContextMenuKey.Items(3).Enabled = False
      Return ContextMenuKey
    End If

  End Function

#End Region

End Class
