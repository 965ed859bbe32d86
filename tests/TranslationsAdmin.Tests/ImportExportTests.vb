Imports TranslationsAdmin
Imports DocumentFormat.OpenXml.Packaging
Imports Xl = DocumentFormat.OpenXml.Spreadsheet

''' <summary>
''' The import merge into a store and the export of a category to a workbook read back.
''' The store is the default Preferences/Translations.xml that ships with TranslationsAdmin (EN=1, DE=2; LAYERS, PROPERTIES).
''' </summary>
Public Class ImportExportTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, named with a fresh GUID in "N"
    ''' form (32 hex digits, no hyphens), so tests that copy stores and write workbooks never share
    ''' files.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "ta_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Works on a copy of the store, so merges and saves in one test cannot alter the shipped file
    ''' or what another test reads.
    ''' </summary>
    Private ReadOnly Editor As LangTranslationEditor

    ''' <summary>
    ''' xUnit builds a new instance for every fact, so this runs before each test; the folder is
    ''' created first because File.Copy needs its target directory to exist.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Folder)
        Dim store As String = Path.Combine(Folder, "Translations.xml")
        ' The source lies in Preferences beside the test assembly; File.Copy without overwrite
        ' would throw on an existing target, which the fresh folder rules out.
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(ImportExportTests).Assembly.Location), "Preferences", "Translations.xml"), store)
        Editor = New LangTranslationEditor(New LangTranslationXML(store))
    End Sub

    ''' <summary>
    ''' xUnit calls Dispose after each fact; the recursive delete removes the copied store and any
    ''' workbook written next to it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Builds an in-memory sheet of string columns, the shape the merge tests hand to
    ''' MergeImportToTranslations; passing no rows gives a table with only its header.
    ''' </summary>
    Private Shared Function Sheet(name As String, columns As String(), ParamArray rows As String()()) As DataTable
        Dim dt As New DataTable(name)
        For Each c In columns
            dt.Columns.Add(c, GetType(String))
        Next
        For Each r In rows
            ' DataRowCollection.Add with a String array takes it as item values in column order,
            ' so {"Hatch", "Hatch", "Schraffur neu"} fills Keyword, EN and DE.
            dt.Rows.Add(r)
        Next
        Return dt
    End Function

    <Fact>
    Public Sub Merge_AddsAndOverwritesKnownCategoryAndSkipsEmptyCells()
        Dim ds As New DataSet
        ds.Tables.Add(Sheet("LAYERS", {"Keyword", "EN", "DE"},
                            {"Hatch", "Hatch", "Schraffur neu"},
                            {"Frame", "Frame", ""}))
        ds.Tables.Add(Sheet("NOCATEGORY", {"Keyword", "EN"})) ' unknown and empty: ignored without a message

        ' With overwrite True the non-empty DE cell of Hatch may replace the stored text, and the
        ' merge is expected to report a change.
        Assert.True(ImportExport.MergeImportToTranslations(Editor, ds, True, New NLS))

        Dim rd = Editor.TranslationReader
        Assert.Equal("Schraffur neu", rd.GetTranslation("LAYERS", "DE", "Hatch"))
        Assert.Equal("Frame", rd.GetTranslation("LAYERS", "EN", "Frame"))
        ' The empty DE cell of Frame leaves no DE entry at all rather than storing an empty text.
        Assert.False(rd.HasTranslationKey("LAYERS", "DE", "Frame"))
        ' CategoryIndex gives -1 for a name not in the store, so the unknown sheet created no
        ' category.
        Assert.Equal(-1, rd.CategoryIndex("NOCATEGORY"))
        Assert.True(Editor.TranslationStorage.DataChanged)
    End Sub

    <Fact>
    Public Sub Merge_WithoutOverwriteKeepsExistingTexts()
        Dim ds As New DataSet
        ds.Tables.Add(Sheet("LAYERS", {"Keyword", "DE"}, {"Hatch", "Anders"}))
        ' With overwrite False the stored DE text of Hatch stays and the merge returns False,
        ' which the test takes as nothing changed.
        Assert.False(ImportExport.MergeImportToTranslations(Editor, ds, False, New NLS))
        Assert.Equal("Schraffur", Editor.TranslationReader.GetTranslation("LAYERS", "DE", "Hatch"))
    End Sub

    <Fact>
    Public Sub ExportCategory_ReadsBackFromWorkbook()
        Dim file As String = Path.Combine(Folder, "layers.xlsx")
        ' Exports LAYERS in every language of the store, giving one table of Keyword followed by
        ' one column per language.
        Dim export = Editor.GenerateTranslationDataSet("LAYERS", Editor.TranslationReader.Languages)
        Assert.True(ImportExport.SaveDatasetToExcelFile(export, file))

        ' 1 and 2 are the header row and the first data row of each sheet, one-based as in the
        ' worksheet.
        Dim back = ImportExport.ImportExcelFileToDataset(file, 1, 2)
        ' Assert.Single both checks that the workbook yielded exactly one sheet and returns that
        ' table.
        Dim dt = Assert.Single(back.Tables.Cast(Of DataTable))
        Assert.Equal("LAYERS", dt.TableName)
        Assert.Equal({"Keyword", "EN", "DE"}, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray)
        Assert.Equal(export.Tables(0).Rows.Count, dt.Rows.Count)
        ' DataTable.Select filters with an expression string; Single fails unless exactly one
        ' Hatch row came back.
        Dim hatch = dt.Select("Keyword = 'Hatch'").Single
        Assert.Equal("Schraffur", hatch("DE"))

        ' what was exported merges back unchanged into the store it came from
        Assert.False(ImportExport.MergeImportToTranslations(Editor, back, False, New NLS))
    End Sub

    ''' <summary>
    ''' The workbook is built by hand so its cells hold shared string indexes instead of inline
    ''' text, the form the importer must resolve.
    ''' </summary>
    <Fact>
    Public Sub Import_ReadsSharedStringCells()
        ' Excel keeps the cell texts in the workbook's shared string table; a cell holds an index into it
        Dim file As String = Path.Combine(Folder, "shared.xlsx")
        ' Disposing the document at the end of the Using block saves the package, so the file is
        ' complete before the import reads it.
        Using doc = SpreadsheetDocument.Create(file, DocumentFormat.OpenXml.SpreadsheetDocumentType.Workbook)
            Dim wb = doc.AddWorkbookPart()
            wb.Workbook = New Xl.Workbook()
            ' Item order fixes the indexes: Keyword 0, EN 1, Hatch 2, Hatching 3, which the
            ' SharedCell calls refer to.
            wb.AddNewPart(Of SharedStringTablePart)().SharedStringTable =
                New Xl.SharedStringTable({"Keyword", "EN", "Hatch", "Hatching"}.Select(Function(t) New Xl.SharedStringItem(New Xl.Text(t))))
            Dim ws = wb.AddNewPart(Of WorksheetPart)()
            ' Row 1 is the header (A1 Keyword, B1 EN) and row 2 the data (A2 Hatch, B2 Hatching),
            ' matching header row 1 and data row 2 passed to the importer.
            ws.Worksheet = New Xl.Worksheet(New Xl.SheetData(
                New Xl.Row(SharedCell("A1", 0), SharedCell("B1", 1)) With {.RowIndex = 1UI},
                New Xl.Row(SharedCell("A2", 2), SharedCell("B2", 3)) With {.RowIndex = 2UI}))
            ' Id links the sheet entry to its worksheet part; the sheet name becomes the table
            ' name looked up below.
            wb.Workbook.AppendChild(New Xl.Sheets(New Xl.Sheet With {.Id = wb.GetIdOfPart(ws), .SheetId = 1UI, .Name = "LAYERS"}))
        End Using

        ' The table must hold texts, not indexes: A2 index 2 resolves to "Hatch", B2 index 3 to
        ' "Hatching".
        Dim dt = ImportExport.ImportExcelFileToDataset(file, 1, 2).Tables("LAYERS")
        Assert.Equal({"Keyword", "EN"}, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray)
        Dim row = Assert.Single(dt.Rows.Cast(Of DataRow))
        Assert.Equal("Hatch", row("Keyword"))
        Assert.Equal("Hatching", row("EN"))
    End Sub

    Private Shared Function SharedCell(reference As String, index As Integer) As Xl.Cell
        ' DataType SharedString marks the CellValue as a zero-based index into the shared string
        ' table rather than literal text.
        Return New Xl.Cell(New Xl.CellValue(index.ToString())) With {.CellReference = reference, .DataType = Xl.CellValues.SharedString}
    End Function

    <Fact>
    Public Sub Import_RejectsDataRowNotBelowHeader()
        ' ArgumentException is expected when the data row is not below the header, even with a
        ' file name the test never created.
        Assert.Throws(Of ArgumentException)(Function() ImportExport.ImportExcelFileToDataset("x.xlsx", 2, 2))
    End Sub

End Class
