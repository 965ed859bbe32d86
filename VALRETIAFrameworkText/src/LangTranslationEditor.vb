' Edits an in-memory translation store held as a DataSet with the tables P_Languages, P_Categories
' and P_Translations, reached through the reader built from the given LangTranslationXML. Language
' and category IDs are looked up through the reader's LanguageIndex and CategoryIndex. Rows are
' found, added, changed and deleted directly with LINQ over the DataSet, and each change to the
' stored tables is followed by a call to DataIsChanged on the storage. Translation rows are keyed
' by category ID, language ID and keyword, while the translated names of categories themselves are
' kept under category ID 0 with the uppercased category name as keyword. The Validate methods
' report through EEditError, and GenerateTranslationDataSet builds a separate DataSet with one
' keyword-by-language table per category.
Imports System.Globalization
Public Class LangTranslationEditor

    ''' <summary>
    ''' The single reader that every lookup and edit goes through; its LangTrans object is the
    ''' storage whose DataSet is edited in place.
    ''' </summary>
    Private LangReader As LangTranslationReader = Nothing

    ''' <summary>
    ''' Private so that an editor can only be built around an existing translation storage.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Sub New(langTranslate As LangTranslationXML)
        LangReader = New LangTranslationReader(langTranslate)
    End Sub

    Public ReadOnly Property TranslationReader As LangTranslationReader
        Get
            Return LangReader
        End Get
    End Property

    Public ReadOnly Property TranslationStorage As LangTranslationXML
        Get
            ' The cast requires the reader's LangTrans to be a LangTranslationXML, otherwise
            ' DirectCast throws InvalidCastException on every access.
            Return DirectCast(LangReader.LangTrans, LangTranslationXML)
        End Get
    End Property

#Region "Manage languages"
#Region "Add language"
    ''' <summary>
    ''' Returns False when the language already exists. Otherwise it adds a row and returns True.
    ''' The local name is uppercased both for the duplicate check and for storage, so "de" and "DE"
    ''' count as the same language.
    ''' </summary>
    Public Function AddLanguage(ByVal LangLocal As String, ByVal LangLong As String) As Boolean
        If TranslationStorage.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        If TranslationStorage.Dataset.Tables("P_Languages").AsEnumerable.
            Where(Function(L) L.Field(Of String)("LocalName") = LangLocal.ToUpper).Count > 0 Then
            Return False
        Else
            ' The new LangID is the current maximum plus one. For example, with IDs 1, 2 and 5 the
            ' next ID is 6. Max throws on an empty sequence, so the table needs at least one row
            ' before this runs.
            Dim LInd As Integer = TranslationStorage.Dataset.Tables("P_Languages").AsEnumerable.
                    Select(Function(L) L.Field(Of Int32)("LangID")).Max
            ' The values are passed in column order: LangID, uppercased local name, display name.
            TranslationStorage.Dataset.Tables("P_Languages").Rows.Add(LInd + 1, LangLocal.ToUpper, LangLong)
            TranslationStorage.DataIsChanged()
            Return True
        End If
    End Function

    'Invalid - invalid lang code
    'Exists - already exists
    'Success
    Public Function ValidateLanguage(ByRef Language As String, ByRef LangDisplayName As String) As EEditError
        ' Stays Undefined when the normalized culture name is empty, because neither branch below
        ' runs in that case.
        Dim LVal As EEditError = EEditError.Undefined

        LangDisplayName = ""
        Try
            ' CultureInfo throws for names it cannot resolve, which the Catch turns into Invalid.
            ' Language is ByRef, so a valid input is replaced by the canonical culture name, such
            ' as "en-us" becoming "en-US", and the caller receives that form.
            Dim LTest As New System.Globalization.CultureInfo(Language)
            Language = LTest.Name
            LangDisplayName = LTest.DisplayName
            If Not String.IsNullOrEmpty(Language) Then
                ' LanguageIndex returns a value greater than zero for a known language, so any
                ' such value counts as Exists.
                If LangReader.LanguageIndex(Language) > 0 Then
                    LVal = EEditError.Exists
                Else
                    LVal = EEditError.Success
                End If
            End If
        Catch ex As Exception
            LVal = EEditError.Invalid
        End Try

        Return LVal
    End Function
#End Region

#Region "Delete language"
    Public Function DeleteLanguage(ByVal LangLocal As String) As Boolean
        If TranslationStorage.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        ' Indexes of zero or less are treated as not found, so nothing is deleted in that case.
        Dim LInd As Integer = LangReader.LanguageIndex(LangLocal)
        If LInd <= 0 Then Return False

        Dim CRows = TranslationStorage.Dataset.Tables("P_Languages").AsEnumerable.
                                Where(Function(L) L.Field(Of Int32)("LangID") = LInd)
        If CRows.Count > 0 Then
            ' Only the language row is removed. Its translation rows stay in P_Translations;
            ' DeleteAllTranslationsForLanguage is the method that removes those.
            CRows(0).Delete()
            TranslationStorage.DataIsChanged()

            Return True
        Else
            Return False
        End If
    End Function
#End Region

    ''' <summary>
    ''' One category row for list display. In GetCategories, Translation holds the raw name; in
    ''' GetCategoriesTranslated it holds the localized name.
    ''' </summary>
    Public Class CategoryTranslated
        Public Property [CatID] As Integer
        Public Property [CatName] As String
        Public Property [Translation] As String
    End Class
    Public Function GetCategories() As List(Of CategoryTranslated)
        ' Rows with a negative CatID are left out. Translation is filled with the untranslated
        ' CategoryName so that callers always get a display value.
        Return TranslationStorage.Dataset.Tables("P_Categories").AsEnumerable.Where(Function(cat) cat.Field(Of Int32)("CatID") >= 0).
                                    Select(Function(cat) New CategoryTranslated() With {.CatID = cat.Field(Of Int32)("CatID"),
                                                                                        .CatName = cat.Field(Of String)("CategoryName"),
                                                                                        .Translation = cat.Field(Of String)("CategoryName")}).ToList
    End Function
    Public Function GetCategoriesTranslated(ByVal LangId As Integer) As List(Of CategoryTranslated)
        ' The join matches the translation row of category 0 whose Keyword equals the category
        ' name in the given language.
        Dim LocCat = From cat In TranslationStorage.Dataset.Tables("P_Categories")
                     Join trans In TranslationStorage.Dataset.Tables("P_Translations")
                     On cat.Field(Of String)("CategoryName") Equals trans.Field(Of String)("Keyword")
                     Where trans.Field(Of Int32)("LangID") = LangId And trans.Field(Of Int32)("CategoryID") = 0 And
                        cat.Field(Of Int32)("CatID") >= 0
                     Select cat, trans

        ' This is an inner join, so a category with no category-0 translation row for LangId is
        ' missing from the result rather than listed with an empty translation.
        Return LocCat.Select(Function(o) New CategoryTranslated() With {.CatID = o.cat.Field(Of Int32)("CatID"),
                                                                        .CatName = o.cat.Field(Of String)("CategoryName"),
                                                                        .Translation = o.trans.Field(Of String)("LocalText")}).ToList
    End Function
#Region "Add category"
    Public Function AddCategory(ByVal CatName As String) As Boolean
        If TranslationStorage.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        ' As with languages, category names are compared and stored uppercased. This keeps them
        ' equal to the keywords written by AddCategoryTranslation.
        If TranslationStorage.Dataset.Tables("P_Categories").AsEnumerable.
            Where(Function(L) L.Field(Of String)("CategoryName") = CatName.ToUpper).Count > 0 Then
            Return False
        Else
            ' The new CatID is the maximum existing CatID plus one. The table must not be empty,
            ' or Max throws.
            Dim LInd As Integer = TranslationStorage.Dataset.Tables("P_Categories").AsEnumerable.
                    Select(Function(L) L.Field(Of Int32)("CatID")).Max
            TranslationStorage.Dataset.Tables("P_Categories").Rows.Add(LInd + 1, CatName.ToUpper)
            TranslationStorage.DataIsChanged()
            Return True
        End If
    End Function

    'Invalid - invalid category name
    'Exists - already exists
    'Success
    Public Function ValidateCategory(ByVal CategoryName As String) As EEditError
        ' Starts as Invalid, so a null or empty name returns Invalid without any lookup.
        Dim LVal As EEditError = EEditError.Invalid

        If Not String.IsNullOrEmpty(CategoryName) Then
            Try
                ' For categories, an index of zero already counts as found, unlike languages,
                ' where only values above zero do.
                If LangReader.CategoryIndex(CategoryName) >= 0 Then
                    LVal = EEditError.Exists
                Else
                    LVal = EEditError.Success
                End If
            Catch ex As Exception
                LVal = EEditError.Invalid
            End Try
        End If

        Return LVal
    End Function
#End Region

#Region "Delete category"
    Public Function DeleteCategory(ByVal CatName As String) As Boolean
        If TranslationStorage.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim Cind As Integer = LangReader.CategoryIndex(CatName)
        ' A result of zero or less returns False, so the category with CatID 0, which holds
        ' category-name translations, cannot be deleted here.
        If Cind <= 0 Then Return False

        Dim CRows = TranslationStorage.Dataset.Tables("P_Categories").AsEnumerable.
                                    Where(Function(L) L.Field(Of Int32)("CatID") = Cind)
        If CRows.Count > 0 Then
            ' Only the category row is removed. Its key translations and name translations remain
            ' until DeleteAllTranslationsForCategory runs.
            CRows(0).Delete()
            TranslationStorage.DataIsChanged()

            Return True
        Else
            Return False
        End If
    End Function
#End Region
#End Region

#Region "Manage translations"
    'Invalid - invalid key
    'Exists - already exists
    'Success
    Public Function ValidateTranslationKey(ByVal TransKey As String, ByVal CurCat As String) As EEditError
        ' Returns Undefined when either argument is null or empty, and Invalid when the reader
        ' throws. This is the same logic as ValidateKey.
        Dim LVal As EEditError = EEditError.Undefined

        If Not (String.IsNullOrEmpty(TransKey) Or String.IsNullOrEmpty(CurCat)) Then
            Try
                ' Existence is judged across all languages: any translation of the key in the
                ' category means Exists.
                If TranslationReader.TranslationCountByKey(CurCat, TransKey) > 0 Then
                    LVal = EEditError.Exists
                Else
                    LVal = EEditError.Success
                End If
            Catch ex As Exception
                LVal = EEditError.Invalid
            End Try
        End If

        Return LVal
    End Function
    Public Function AddCategoryTranslation(ByVal CatName As String, ByVal LangLocal As String, ByVal Value As String) As Boolean
        Return AddCategoryTranslation(CatName, LangLocal, Value, False)
    End Function
    ''' <summary>
    ''' Stores the localized name of a category, not a key inside it. Returns False for an unknown
    ''' category or language, or when a row exists and Overwrite is False. Returns True after an
    ''' insert or an overwrite.
    ''' </summary>
    Public Function AddCategoryTranslation(ByVal CatName As String, ByVal LangLocal As String, ByVal Value As String, ByVal Overwrite As Boolean) As Boolean
        If TranslationStorage.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim Cind As Integer = LangReader.CategoryIndex(CatName)
        Dim LInd As Integer = LangReader.LanguageIndex(LangLocal)

        ' Cind < 0 is the only rejection for the category, so index 0 is accepted here, while the
        ' delete methods reject it.
        If Cind < 0 Or LInd <= 0 Then
            Return False
        End If

        ' The lookup targets category 0 with the uppercased category name as keyword, matching how
        ' the row is inserted below.
        Dim TrRows = TranslationStorage.Dataset.Tables("P_Translations").AsEnumerable.
                Where(Function(L) L.Field(Of Int32)("CategoryID") = 0 And
                    L.Field(Of Int32)("LangID") = LInd And
                    L.Field(Of String)("Keyword") = CatName.ToUpper)
        If TrRows.Count > 0 Then
            If Overwrite Then
                TrRows(0).Item("LocalText") = Value
                TranslationStorage.DataIsChanged()
            Else
                Return False
            End If
        Else
            ' Columns in order: CategoryID 0, LangID, uppercased name as Keyword, LocalText.
            TranslationStorage.Dataset.Tables("P_Translations").Rows.Add(0, LInd, CatName.ToUpper, Value)
            TranslationStorage.DataIsChanged()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Summary of one key. LangCount is filled only in the all-languages mode of
    ''' GetTranslationKeyInfo and is 0 otherwise.
    ''' </summary>
    Public Class TranslationInfo
        Public Property [Key] As String
        Public Property [Translation] As String
        Public Property [LangCount] As Integer
    End Class
    ''' <summary>
    ''' Returns Nothing, not an empty list, when the category is unknown. Callers that loop over the
    ''' result must handle that case.
    ''' </summary>
    Public Function GetTranslationKeyInfo(ByVal LangID As Integer, ByVal CatName As String) As List(Of TranslationInfo)
        If TranslationStorage.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim Cind As Integer = LangReader.CategoryIndex(CatName)
        If Cind < 0 Then Return Nothing

        ' LangID 0 selects the all-languages mode. Rows are grouped by keyword, LangCount is the
        ' number of rows in each group, and Translation comes from the first row of the group.
        ' GroupBy keeps the LangID ordering, so that first row has the lowest LangID. For example,
        ' a key with rows for LangIDs 3 and 1 gives LangCount 2 and the LangID 1 text.
        If LangID = 0 Then
            Return (From trans As DataRow In TranslationStorage.Dataset.Tables("P_Translations").AsEnumerable.
                         Where(Function(trans) trans.Field(Of Int32)("CategoryID") = Cind).OrderBy(Function(trans) trans.Field(Of Int32)("LangID"))
                   Group By trKey = trans.Field(Of String)("Keyword") Into transgr = Group, TranslCount = Count(), ft = First()
                   Select New TranslationInfo() With {.Key = trKey, .LangCount = TranslCount, .Translation = ft.Field(Of String)("LocalText")}).ToList
        Else
            ' With a specific language, each matching row becomes one entry, and keys not
            ' translated into that language are absent.
            Return TranslationStorage.Dataset.Tables("P_Translations").AsEnumerable.
                        Where(Function(trans) trans.Field(Of Int32)("CategoryID") = Cind And trans.Field(Of Int32)("LangID") = LangID).
                        Select(Function(trans) New TranslationInfo() With {.Key = trans.Field(Of String)("Keyword"), .LangCount = 0, .Translation = trans.Field(Of String)("LocalText")}).ToList
        End If
    End Function

    Public Class TranslationPrimSec
        Public Property [Key] As String
        Public Property [TranslationPrim] As String
        Public Property [TranslationSec] As String
    End Class
    ''' <summary>
    ''' Pairs each key's text in LangID1 with its text in LangID2 for side-by-side editing. Returns
    ''' Nothing for an unknown category.
    ''' </summary>
    Public Function GetTranslationList(ByVal LangID1 As Integer, ByVal LangID2 As Integer, ByVal CatName As String) As List(Of TranslationPrimSec)
        If TranslationStorage.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim Cind As Integer = LangReader.CategoryIndex(CatName)
        If Cind < 0 Then Return Nothing

        Dim TransPrim = TranslationStorage.Dataset.Tables("P_Translations").AsEnumerable.
                        Where(Function(trans) trans.Field(Of Int32)("CategoryID") = Cind And trans.Field(Of Int32)("LangID") = LangID1)
        Dim TransSec = TranslationStorage.Dataset.Tables("P_Translations").AsEnumerable.
                        Where(Function(trans) trans.Field(Of Int32)("CategoryID") = Cind And trans.Field(Of Int32)("LangID") = LangID2)


        ' This is a left outer join driven by the primary language. Keys found only in LangID2 are
        ' dropped, and keys missing in LangID2 get String.Empty as TranslationSec.
        Dim KeyMeta = From trans1 As DataRow In TransPrim Group Join trans2 As DataRow In TransSec
                        On trans1.Field(Of String)("Keyword") Equals trans2.Field(Of String)("Keyword") Into gj = Group
                      From trans In gj.DefaultIfEmpty()
                      Select New TranslationPrimSec() With {.Key = trans1.Field(Of String)("Keyword"),
                                                            .TranslationPrim = trans1.Field(Of String)("LocalText"),
                                                            .TranslationSec = If(trans Is Nothing, String.Empty, trans.Field(Of String)("LocalText"))}
        Return KeyMeta.ToList
    End Function
    
    ''' <summary>
    ''' A null or empty CategoryName exports every category returned by GetCategories; otherwise
    ''' only the named one is exported. Each category becomes its own table in the returned DataSet,
    ''' named after the category.
    ''' </summary>
    Public Function GenerateTranslationDataSet(ByVal CategoryName As String, ByVal Languages As List(Of String)) As DataSet
        If TranslationStorage.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim ds As New DataSet
        Dim CatTable As DataTable

        Dim CatList As New List(Of String)
        If String.IsNullOrEmpty(CategoryName) Then
            For Each cat As CategoryTranslated In GetCategories()
                CatList.Add(cat.CatName)
            Next
        Else
            CatList.Add(CategoryName)
        End If

        For Each Cat In CatList
            CatTable = GetCatTranslationsTable(Cat, Languages)
            ds.Tables.Add(CatTable)

            Dim Cind As Integer = LangReader.CategoryIndex(Cat)
            Dim LangIdxs As New List(Of Integer)
            For Each LangName In Languages
                LangIdxs.Add(LangReader.LanguageIndex(LangName))
            Next

            ' Mode 0 yields every key that has a translation in any language, so a key appears
            ' even when none of the requested languages translate it.
            Dim LocTransList As List(Of TranslationInfo) = GetTranslationKeyInfo(0, Cat)
            Dim rw As DataRow
            For Each ti In LocTransList
                ' The primary key on Keyword is unique, and the grouped keys are distinct, so each
                ' key gives exactly one row.
                rw = CatTable.Rows.Add(ti.Key)

                For L As Integer = 0 To LangIdxs.Count - 1
                    ' Column 0 holds Keyword, so language L is written to column L + 1, in the
                    ' same order as the columns created by GetCatTranslationsTable.
                    rw.Item(L + 1) = LangReader.GetTranslation(Cat, Languages(L), ti.Key)
                Next
            Next
        Next

        Return ds
    End Function

    ''' <summary>
    ''' The result codes shared by the Validate methods, AddKey and ChangeKey. Undefined means the
    ''' check did not run or did not finish.
    ''' </summary>
    Public Enum EEditError
        Success = 0
        Undefined = 1
        Exists = 2
        Invalid = 3
    End Enum
    Public Function AddKey(ByVal Category As String, ByVal Lang As String, ByVal Key As String, ByVal PrimText As String) As EEditError
        Dim Ret As EEditError = EEditError.Undefined
        ' The key counts as new only if it has no translation in any language of the category.
        ' Only then is the first text added in Lang.
        If LangReader.TranslationCountByKey(Category, Key) = 0 Then
            ' A False result from AddTranslation, such as for an unknown category or language, is
            ' reported as Invalid.
            Ret = If(AddTranslation(Category, Lang, Key, PrimText), EEditError.Success, EEditError.Invalid)
        Else
            Ret = EEditError.Exists
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' Renames OldKey to NewKey in every language of the category. Only the row for Lang also gets
    ''' its text replaced with NewPrimText.
    ''' </summary>
    Public Function ChangeKey(ByVal Category As String, ByVal Lang As String, ByVal OldKey As String, ByVal OldPrimText As String, ByVal NewKey As String, ByVal NewPrimText As String) As EEditError
        Dim CatInd As Integer = LangReader.CategoryIndex(Category)
        Dim LangId As Integer = LangReader.LanguageIndex(Lang)
        ' Category index 0 is accepted, as in AddTranslation. Languages need an index above zero.
        If CatInd < 0 Or LangId <= 0 Then Return EEditError.Invalid

        Dim TrRows = TranslationStorage.Dataset.Tables("P_Translations").AsEnumerable.
            Where(Function(trans) trans.Field(Of Int32)("CategoryID") = CatInd And
                                    trans.Field(Of String)("Keyword") = OldKey)
        If TrRows.Count > 0 Then
            For Each Row In TrRows
                ' Row("LangID") returns an Object, so this comparison is made late-bound against
                ' the Integer LangId.
                If Row("LangID") = LangId Then
                    Row.Item("LocalText") = NewPrimText
                End If
                Row.Item("Keyword") = NewKey
            Next
            TranslationStorage.DataIsChanged()

            Return EEditError.Success
        Else
            ' Also returned when OldKey has no rows in the category, and in that case nothing is
            ' changed.
            Return EEditError.Invalid
        End If
    End Function
    ''' <summary>
    ''' Same checks and results as ValidateTranslationKey: empty input gives Undefined, a throwing
    ''' lookup gives Invalid.
    ''' </summary>
    Public Function ValidateKey(ByVal TransKey As String, ByVal CurCat As String) As EEditError
        Dim LVal As EEditError = EEditError.Undefined

        If Not (String.IsNullOrEmpty(TransKey) Or String.IsNullOrEmpty(CurCat)) Then
            Try
                If TranslationReader.TranslationCountByKey(CurCat, TransKey) > 0 Then
                    LVal = EEditError.Exists
                Else
                    LVal = EEditError.Success
                End If
            Catch ex As Exception
                LVal = EEditError.Invalid
            End Try
        End If

        Return LVal
    End Function
    Public Sub DeleteKey(ByVal Category As String, ByVal Lang As String, ByVal Key As String)
        Dim CategoryInd As Integer = LangReader.CategoryIndex(Category)
        If CategoryInd <= 0 Then Return 'category is not found

        If String.IsNullOrEmpty(Lang) Then 'if language empty delete all translations for this key
            'if translation count for key is zero - there are no translations for this key - nothing to do
            If LangReader.TranslationCountByKey(Category, Key) = 0 Then Return

            ' Both deletes below reject category index 0, which matches the early return above.
            DeleteAllTranslations(Category, Key)
        Else
            Dim LangInd As Integer = LangReader.LanguageIndex(Lang)
            If LangInd <= 0 Then Return 'language is not found
            'if there are no translation for this lang - nothing to do
            If LangReader.HasTranslationKey(Category, Lang, Key) = False Then Return

            DeleteTranslation(Category, Lang, Key)
        End If
    End Sub

#Region "Translation table"
    ''' <summary>
    ''' Builds an empty table with a Keyword column and one string column per language name. Keyword
    ''' is the primary key. Repeated language names would fail, because column names in a DataTable
    ''' must be unique.
    ''' </summary>
    Private Function GetCatTranslationsTable(ByVal Cat As String, ByVal LangList As List(Of String)) As DataTable
        Dim table As New DataTable()
        table.TableName = Cat
        table.Columns.Add(New DataColumn("Keyword", GetType(String)))
        For Each LangName In LangList
            table.Columns.Add(New DataColumn(LangName, GetType(String)))
        Next
        table.PrimaryKey = New DataColumn() {table.Columns(0)}
        ' Commits the schema so that the rows added later by GenerateTranslationDataSet are the
        ' only pending changes.
        table.AcceptChanges()

        Return table
    End Function
#End Region

#Region "Add translation"
    Public Function AddTranslation(ByVal CatName As String, ByVal LangLocal As String, ByVal Key As String, ByVal Value As String) As Boolean
        Return AddTranslation(CatName, LangLocal, Key, Value, False)
    End Function
    ''' <summary>
    ''' Same add-or-overwrite rules and return values as AddCategoryTranslation, but the row is
    ''' stored under the category's own index, and the key is compared and stored exactly as given,
    ''' without uppercasing.
    ''' </summary>
    Public Function AddTranslation(ByVal CatName As String, ByVal LangLocal As String, ByVal Key As String, ByVal Value As String, ByVal Overwrite As Boolean) As Boolean
        If TranslationStorage.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim Cind As Integer = LangReader.CategoryIndex(CatName)
        Dim LInd As Integer = LangReader.LanguageIndex(LangLocal)

        If Cind < 0 Or LInd <= 0 Then
            Return False
        End If

        Dim TrRows = TranslationStorage.Dataset.Tables("P_Translations").AsEnumerable.
                Where(Function(L) L.Field(Of Int32)("CategoryID") = Cind And
                    L.Field(Of Int32)("LangID") = LInd And
                    L.Field(Of String)("Keyword") = Key)
        If TrRows.Count > 0 Then
            If Overwrite Then
                TrRows(0).Item("LocalText") = Value
                TranslationStorage.DataIsChanged()
            Else
                Return False
            End If
        Else
            TranslationStorage.Dataset.Tables("P_Translations").Rows.Add(Cind, LInd, Key, Value)
            TranslationStorage.DataIsChanged()
        End If

        Return True
    End Function
#End Region

#Region "Delete translation"
    ''' <summary>
    ''' Deletes one key's translation in one language. Returns False when the category index is zero
    ''' or less, when the language is unknown, or when no row matches.
    ''' </summary>
    Public Function DeleteTranslation(ByVal CatName As String, ByVal LangLocal As String, ByVal Key As String) As Boolean
        If TranslationStorage.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim Cind As Integer = LangReader.CategoryIndex(CatName)
        Dim LInd As Integer = LangReader.LanguageIndex(LangLocal)

        If Cind <= 0 Or LInd <= 0 Then
            Return False
        End If


        Dim TrRows = TranslationStorage.Dataset.Tables("P_Translations").AsEnumerable.
                Where(Function(L) L.Field(Of Int32)("CategoryID") = Cind And
                    L.Field(Of Int32)("LangID") = LInd And
                    L.Field(Of String)("Keyword") = Key)
        If TrRows.Count > 0 Then
            ' Delete marks the row as deleted, or removes it at once if it was added since the
            ' last AcceptChanges.
            TrRows(0).Delete()
            TranslationStorage.DataIsChanged()
        Else
            Return False
        End If


        Return True
    End Function

    Public Function DeleteAllTranslations(ByVal CatName As String, ByVal Key As String) As Boolean
        If TranslationStorage.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim Cind As Integer = LangReader.CategoryIndex(CatName)

        If Cind <= 0 Then
            Return False
        End If


        ' TrRows is a deferred query, so Count and each TrRows(i) evaluate it again against the
        ' table's current rows.
        Dim TrRows = TranslationStorage.Dataset.Tables("P_Translations").AsEnumerable.
                Where(Function(L) L.Field(Of Int32)("CategoryID") = Cind And
                    L.Field(Of String)("Keyword") = Key)
        If TrRows.Count > 0 Then
            For i As Integer = TrRows.Count - 1 To 0 Step -1
                TrRows(i).Delete()
            Next
            TranslationStorage.DataIsChanged()
        Else
            Return False
        End If


        Return True
    End Function

    ''' <summary>
    ''' Returns True for any known language, even when it had no translations to delete.
    ''' </summary>
    Public Function DeleteAllTranslationsForLanguage(ByVal LangLocal As String) As Boolean
        If TranslationStorage.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim LInd As Integer = LangReader.LanguageIndex(LangLocal)

        If LInd <= 0 Then
            Return False
        End If


        Dim TrRows = TranslationStorage.Dataset.Tables("P_Translations").AsEnumerable.
                Where(Function(L) L.Field(Of Int32)("LangID") = LInd)
        ' DataIsChanged is called once for each deleted row, not once at the end, and it is not
        ' called when there is nothing to delete.
        For i As Integer = TrRows.Count - 1 To 0 Step -1
            TrRows(i).Delete()
            TranslationStorage.DataIsChanged()
        Next

        Return True
    End Function

    ''' <summary>
    ''' Removes every key translation stored under the category and then its name translations.
    ''' Returns True for any category with an index above zero, even if nothing was deleted. The
    ''' category row itself is left for DeleteCategory.
    ''' </summary>
    Public Function DeleteAllTranslationsForCategory(ByVal CategoryName As String) As Boolean
        If TranslationStorage.Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim Cind As Integer = LangReader.CategoryIndex(CategoryName)

        If Cind <= 0 Then
            Return False
        End If


        Dim TrRows = TranslationStorage.Dataset.Tables("P_Translations").AsEnumerable.
                Where(Function(L) L.Field(Of Int32)("CategoryID") = Cind)
        For i As Integer = TrRows.Count - 1 To 0 Step -1
            TrRows(i).Delete()
            TranslationStorage.DataIsChanged()
        Next

        ' The second pass removes the translations of the category's own name, which are stored
        ' under CategoryID 0 with the uppercased name as Keyword.
        TrRows = TranslationStorage.Dataset.Tables("P_Translations").AsEnumerable.
                Where(Function(L) L.Field(Of Int32)("CategoryID") = 0 And L.Field(Of String)("Keyword") = CategoryName.ToUpper)
        For i As Integer = TrRows.Count - 1 To 0 Step -1
            TrRows(i).Delete()
            TranslationStorage.DataIsChanged()
        Next

        Return True
    End Function
#End Region

#End Region

End Class
