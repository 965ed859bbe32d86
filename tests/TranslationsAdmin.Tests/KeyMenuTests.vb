Imports TranslationsAdmin

' the key menu and the Change key dialog are forms: Mono's GDI+ must not build two at once
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The key list's context menu as FormTransAdmin.DecideRightClickMenu picks it for the selected category (a right
''' click below the rows). The store is the shipped Preferences/Translations.xml with categories added in memory.
''' </summary>
Public Class KeyMenuTests

    <Fact>
    Public Sub KeyMenu_EleventhCategoryOffersAddKey_FirstCategoryNone()
        Dim editor As New LangTranslationEditor(New LangTranslationXML(Path.Combine(Path.GetDirectoryName(GetType(KeyMenuTests).Assembly.Location), "Preferences", "Translations.xml")))
        For i As Integer = editor.TranslationStorage.CategoryCount To 11
            editor.AddCategory("CAT" & i)
        Next
        Using form As New FormTransAdmin
            form.TranslationEdit = editor
            form.CboCategory.DataSource = editor.GetCategories
            Dim decide = GetType(FormTransAdmin).GetMethod("DecideRightClickMenu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

            form.CboCategory.SelectedIndex = 10
            Dim menu = CType(decide.Invoke(form, {Nothing, Nothing}), ContextMenuStrip)
            Assert.Same(form.ContextMenuKey, menu)
            Assert.True(menu.Items(0).Enabled)

            ' the first category holds the category captions: its key entries are off
            form.CboCategory.SelectedIndex = 0
            menu = CType(decide.Invoke(form, {Nothing, Nothing}), ContextMenuStrip)
            Assert.False(menu.Items(0).Enabled)
        End Using
    End Sub

End Class
