Imports TranslationsAdmin

''' <summary>
''' "Change key" as FormTransAdmin.MenuEditKey_Click drives it: NewValuesForm filled with the selected key, the
''' key check of its first box, then ChangeKey. The store is the shipped Preferences/Translations.xml, read only.
''' </summary>
Public Class ChangeKeyTests

    <Fact>
    Public Sub ChangeKey_UnchangedKeyPassesCheckAndTakesNewText()
        Dim editor As New LangTranslationEditor(New LangTranslationXML(Path.Combine(Path.GetDirectoryName(GetType(ChangeKeyTests).Assembly.Location), "Preferences", "Translations.xml")))
        Dim lang As String = editor.TranslationStorage.PrimaryLanguage
        Dim oldTranslation As String = editor.TranslationReader.GetTranslation("LAYERS", lang, "Hatch")
        Using form As New NewValuesForm
            form.MyNls = New NLS
            form.TransEdit = editor
            form.CurrentCategory = "LAYERS"
            form.TBoxValue1.Text = "Hatch"
            form.TBoxValue2.Text = oldTranslation
            form.OldKey = "Hatch"
            form.ValidateType = NewValuesForm.EValidateType.Key

            form.TBoxValue2.Text = "Hatching"
            Assert.True(form.ValidateChildren(ValidationConstraints.None))
            editor.ChangeKey("LAYERS", lang, "Hatch", oldTranslation, form.TBoxValue1.Text.Trim(), form.TBoxValue2.Text.Trim())
            Assert.Equal("Hatching", editor.TranslationReader.GetTranslation("LAYERS", lang, "Hatch"))

            form.TBoxValue1.Text = "Text"
            Assert.False(form.ValidateChildren(ValidationConstraints.None))
        End Using
    End Sub

End Class
