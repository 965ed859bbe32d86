''' <summary>
''' Writes a small Translations.xml (schema inside) into a temp folder and opens it.
''' Languages EN(1), DE(2); categories 0 (captions), 1 GENERAL, 2 MENU.
''' </summary>
Friend Class StoreFixture
    Implements IDisposable

    ''' <summary>
    ''' A GUID-named folder per fixture keeps repeated or parallel tests from sharing one store
    ''' file.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "nls_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly FileName As String

    Public Sub New()
        Directory.CreateDirectory(Folder)
        FileName = Path.Combine(Folder, "Translations.xml")
        ' Builds the three tables the store is read from, joined through CatID/CategoryID and
        ' LangID.
        Dim ds As New DataSet("Translations")
        Dim c = ds.Tables.Add("P_Categories")
        c.Columns.Add("CatID", GetType(Integer)) : c.Columns.Add("CategoryName", GetType(String))
        Dim l = ds.Tables.Add("P_Languages")
        l.Columns.Add("LangID", GetType(Integer)) : l.Columns.Add("LocalName", GetType(String)) : l.Columns.Add("LongLocalName", GetType(String))
        Dim t = ds.Tables.Add("P_Translations")
        t.Columns.Add("CategoryID", GetType(Integer)) : t.Columns.Add("LangID", GetType(Integer))
        t.Columns.Add("Keyword", GetType(String)) : t.Columns.Add("LocalText", GetType(String))
        c.Rows.Add(0, "CATEGORIES") : c.Rows.Add(1, "GENERAL") : c.Rows.Add(2, "MENU")
        l.Rows.Add(1, "EN", "English") : l.Rows.Add(2, "DE", "German")
        ' Category 0 holds the captions: its keyword is a category name and LocalText that
        ' category's caption, here only a DE caption for GENERAL.
        t.Rows.Add(0, 2, "GENERAL", "Allgemein")
        t.Rows.Add(1, 1, "Yes", "Yes") : t.Rows.Add(1, 2, "Yes", "Ja")
        t.Rows.Add(1, 1, "No", "No") : t.Rows.Add(1, 2, "No", "Nein")
        t.Rows.Add(2, 1, "GENERAL", "General settings") ' a key named like a category, not a caption
        t.Rows.Add(2, 1, "File", "File")
        ' WriteSchema stores the column types in the file, so the IDs read back as integers and
        ' not as strings.
        ds.WriteXml(FileName, XmlWriteMode.WriteSchema)
    End Sub

    Public Function OpenEditor() As LangTranslationEditor
        Return New LangTranslationEditor(New LangTranslationXML(FileName))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Delete errors are swallowed, so a file still held open cannot fail a test from Dispose.
        Try
            Directory.Delete(Folder, True)
        Catch
        End Try
    End Sub
End Class
