''' <summary>
''' Runs LangTranslationEditor against the StoreFixture store, each test on a fresh file that the
''' fixture writes and deletes when its Using block ends. Edits go through the editor and are
''' checked through TranslationReader and TranslationStorage, which see the same data. The tests
''' hold that language and category names match regardless of case and are stored upper-case, that
''' category 0 carries the captions and cannot be deleted, that keys are changed in all languages
''' and deleted in one or all, and that a save writes the schema and reads back the same data.
''' </summary>
Public Class TranslationStoreTests

    <Fact>
    Public Sub Languages_AddValidateDelete()
        Using f As New StoreFixture
            Dim ed = f.OpenEditor()
            Dim code As String = "fr-FR", display As String = ""
            Assert.Equal(LangTranslationEditor.EEditError.Success, ed.ValidateLanguage(code, display))
            ' A name that is no known culture gives Invalid.
            Assert.Equal(LangTranslationEditor.EEditError.Invalid, ed.ValidateLanguage("no-such-culture-xx", display))
            Assert.True(ed.AddLanguage(code, "French"))
            ' "fr-fr" differs from the added "fr-FR" only by case, so it is refused as a
            ' duplicate.
            Assert.False(ed.AddLanguage("fr-fr", "French"))
            ' The new language takes the index after EN 1 and DE 2.
            Assert.Equal(3, ed.TranslationReader.LanguageIndex("fr-FR"))
            Dim again As String = "fr-FR"
            Assert.Equal(LangTranslationEditor.EEditError.Exists, ed.ValidateLanguage(again, display))
            Assert.True(ed.AddTranslation("GENERAL", "FR-FR", "Yes", "Oui"))

            ' The language's translations are removed first, then the language itself.
            Assert.True(ed.DeleteAllTranslationsForLanguage("FR-FR"))
            Assert.True(ed.DeleteLanguage("FR-FR"))
            Assert.Equal(-1, ed.TranslationReader.LanguageIndex("FR-FR"))
            Assert.Equal(2, ed.TranslationStorage.LanguageCount)
            ' Back to the fixture's rows: 1 caption plus 4 GENERAL plus 2 MENU gives 7, the French
            ' row having gone with its language.
            Assert.Equal(7, ed.TranslationStorage.TranslationCount)
            ' DataChanged stays True even though the data equal the fixture again, since edits
            ' were made.
            Assert.True(ed.TranslationStorage.DataChanged)
        End Using
    End Sub

    <Fact>
    Public Sub Categories_AddCaptionDelete()
        Using f As New StoreFixture
            Dim ed = f.OpenEditor()
            Assert.Equal(LangTranslationEditor.EEditError.Success, ed.ValidateCategory("Tools"))
            Assert.True(ed.AddCategory("Tools"))
            Assert.Equal(LangTranslationEditor.EEditError.Exists, ed.ValidateCategory("TOOLS"))
            ' Tools follows CATEGORIES 0, GENERAL 1 and MENU 2, so its index is 3, found here from
            ' lower-case "tools".
            Assert.Equal(3, ed.TranslationReader.CategoryIndex("tools"))
            ' The caption is stored in category 0 under the category name, so it too must go
            ' before the count is back to 7.
            Assert.True(ed.AddCategoryTranslation("TOOLS", "DE", "Werkzeuge"))
            Assert.True(ed.AddTranslation("TOOLS", "EN", "Drill", "Drill"))

            ' Removes both the Drill key and the DE caption of Tools from category 0.
            Assert.True(ed.DeleteAllTranslationsForCategory("TOOLS"))
            Assert.True(ed.DeleteCategory("TOOLS"))
            Assert.Equal(-1, ed.TranslationReader.CategoryIndex("TOOLS"))
            Assert.False(ed.DeleteCategory("CATEGORIES")) ' index 0 is protected
            Assert.Equal(7, ed.TranslationStorage.TranslationCount)
        End Using
    End Sub

    <Fact>
    Public Sub CategoryTranslations_DeleteTheCaptionAndNoKeyOfAnotherCategory()
        Using f As New StoreFixture
            Dim ed = f.OpenEditor()
            ' Removing GENERAL's translations takes its caption from category 0 but must leave
            ' MENU's key that is also named GENERAL.
            Assert.True(ed.DeleteAllTranslationsForCategory("GENERAL"))
            Assert.Equal("General settings", ed.TranslationReader.GetTranslation("MENU", "EN", "GENERAL"))
            ' a name given in lower case still finds the stored uppercased caption
            Assert.True(ed.AddCategoryTranslation("MENU", "DE", "Menü"))
            Assert.True(ed.DeleteAllTranslationsForCategory("menu"))
            ' With the DE captions of GENERAL and MENU both gone, language 2 has no category
            ' caption left.
            Assert.Empty(ed.GetCategoriesTranslated(2))
        End Using
    End Sub

    <Fact>
    Public Sub CategoryCaptions_ComeOnlyFromCategoryZero()
        Using f As New StoreFixture
            Dim ed = f.OpenEditor()
            ' Category 0 holds only the DE caption of GENERAL, so exactly one item comes back.
            Dim de = ed.GetCategoriesTranslated(2)
            Assert.Equal("Allgemein", Assert.Single(de).Translation)
            ' MENU holds an EN key "GENERAL": it is no caption of category GENERAL
            Assert.Empty(ed.GetCategoriesTranslated(1))
        End Using
    End Sub

    <Fact>
    Public Sub Keys_AddChangeDelete()
        Using f As New StoreFixture
            Dim ed = f.OpenEditor()
            Assert.Equal(LangTranslationEditor.EEditError.Exists, ed.ValidateKey("Yes", "GENERAL"))
            Assert.Equal(LangTranslationEditor.EEditError.Exists, ed.ValidateTranslationKey("Yes", "GENERAL"))
            ' A duplicate key is refused, and the stored EN text stays "Yes" rather than "dup".
            Assert.Equal(LangTranslationEditor.EEditError.Exists, ed.AddKey("GENERAL", "EN", "Yes", "dup"))
            Assert.Equal("Yes", ed.TranslationReader.GetTranslation("GENERAL", "EN", "Yes"))

            Assert.Equal(LangTranslationEditor.EEditError.Success, ed.ValidateKey("Maybe", "GENERAL"))
            Assert.Equal(LangTranslationEditor.EEditError.Success, ed.AddKey("GENERAL", "EN", "Maybe", "Maybe"))
            ' The new key exists only in EN, so its count across languages is 1.
            Assert.Equal(1, ed.TranslationReader.TranslationCountByKey("GENERAL", "Maybe"))
            ' an unknown category adds nothing and says so
            Assert.Equal(LangTranslationEditor.EEditError.Invalid, ed.AddKey("NOPE", "EN", "Maybe", "Maybe"))

            ' ChangeKey renames the key in every language: DE "Nein" moves to "Never" as well, and
            ' no "No" entry remains.
            Assert.Equal(LangTranslationEditor.EEditError.Success, ed.ChangeKey("GENERAL", "EN", "No", "No", "Never", "Never"))
            Assert.Equal("Never", ed.TranslationReader.GetTranslation("GENERAL", "EN", "Never"))
            Assert.Equal("Nein", ed.TranslationReader.GetTranslation("GENERAL", "DE", "Never"))
            Assert.Equal(0, ed.TranslationReader.TranslationCountByKey("GENERAL", "No"))
            ' an unknown language changes nothing
            Assert.Equal(LangTranslationEditor.EEditError.Invalid, ed.ChangeKey("GENERAL", "XX", "Never", "", "Nie", "Nie"))
            ' The refused change left both the EN and DE entries of "Never".
            Assert.Equal(2, ed.TranslationReader.TranslationCountByKey("GENERAL", "Never"))

            ' With a language given, only that language's entry goes.
            ed.DeleteKey("GENERAL", "DE", "Never")
            Assert.False(ed.TranslationReader.HasTranslationKey("GENERAL", "DE", "Never"))
            Assert.True(ed.TranslationReader.HasTranslationKey("GENERAL", "EN", "Never"))
            ' An empty language deletes the key in all languages.
            ed.DeleteKey("GENERAL", "", "Yes")
            Assert.Equal(0, ed.TranslationReader.TranslationCountByKey("GENERAL", "Yes"))
        End Using
    End Sub

    <Fact>
    Public Sub Translations_AddOverwriteList()
        Using f As New StoreFixture
            Dim ed = f.OpenEditor()
            ' Without the overwrite flag an existing text is kept and the call returns False.
            Assert.False(ed.AddTranslation("GENERAL", "DE", "Yes", "Jawohl"))
            Assert.Equal("Ja", ed.TranslationReader.GetTranslation("GENERAL", "DE", "Yes"))
            Assert.True(ed.AddTranslation("GENERAL", "DE", "Yes", "Jawohl", True))
            Assert.Equal("Jawohl", ed.TranslationReader.GetTranslation("GENERAL", "DE", "Yes"))
            Assert.False(ed.AddTranslation("GENERAL", "XX", "Yes", "?"))
            Assert.True(ed.DeleteTranslation("GENERAL", "DE", "Yes"))
            ' A deleted entry reads back as an empty string.
            Assert.Equal("", ed.TranslationReader.GetTranslation("GENERAL", "DE", "Yes"))

            ' Lists GENERAL keys with language 1 as primary and language 2 beside it; Yes lost its
            ' DE text, so its second part is empty.
            Dim list = ed.GetTranslationList(1, 2, "GENERAL")
            Assert.Equal({"Yes|", "No|Nein"}, list.Select(Function(x) x.Key & "|" & x.TranslationSec).ToArray)
            Dim info = ed.GetTranslationKeyInfo(0, "GENERAL")
            ' "No" still has EN and DE, so its language count is 2.
            Assert.Equal(2, info.First(Function(x) x.Key = "No").LangCount)

            Dim export = ed.GenerateTranslationDataSet("GENERAL", New List(Of String) From {"EN", "DE"})
            Dim tbl = Assert.Single(export.Tables.Cast(Of DataTable))
            Assert.Equal("GENERAL", tbl.TableName)
            ' The export table is keyed on Keyword, which lets Rows.Find look up "No".
            Assert.Equal("Nein", tbl.Rows.Find("No")("DE"))
        End Using
    End Sub

    <Fact>
    Public Sub Save_WritesSchemaAndReadsBack()
        Using f As New StoreFixture
            Dim ed = f.OpenEditor()
            ' Unchanged data with the file present return False and write nothing.
            Assert.False(ed.TranslationStorage.SaveToXMLFile(True)) ' unchanged and present: nothing written
            ed.AddLanguage("it-IT", "Italian")
            ed.AddCategory("Extra")
            ed.AddTranslation("EXTRA", "IT-IT", "Hello", "Ciao")
            ed.DeleteKey("GENERAL", "", "No")
            Dim target = Path.Combine(f.Folder, "Saved.xml")
            ' Saving to a new path returns True and clears DataChanged; the reopened store then
            ' reports that path as XMLFile.
            Assert.True(ed.TranslationStorage.SaveToXMLFile(target, True))
            Assert.False(ed.TranslationStorage.DataChanged)
            Assert.Contains("xs:schema", File.ReadAllText(target))

            Dim back As New LangTranslationEditor(New LangTranslationXML(target))
            Assert.Equal(target, back.TranslationStorage.XMLFile)
            Assert.Equal("Ciao", back.TranslationReader.GetTranslation("EXTRA", "IT-IT", "Hello"))
            ' IT-IT was added after EN and DE, so it keeps index 3 after the round trip.
            Assert.Equal(3, back.TranslationReader.LanguageIndex("IT-IT"))
            Assert.Equal(0, back.TranslationReader.TranslationCountByKey("GENERAL", "No"))
            Assert.Equal(ed.TranslationStorage.TranslationCount, back.TranslationStorage.TranslationCount)
            Assert.Equal("EN", back.TranslationStorage.PrimaryLanguage)
        End Using
    End Sub

End Class
