' Answers read-only queries about a language translation data set made up of three tables:
' P_Languages, P_Categories and P_Translations, whose rows point at a category and a language by
' CategoryID and LangID. Most lookups first turn a category or language name into its ID through
' CategoryIndex or LanguageIndex, then filter the translations table by those IDs.
' LangTranslationXML is a LangTranslation that loads its data set from an XML file and writes it
' back. Writing happens only when the data has changed or the target file is missing.
Imports System.Linq

''' <summary>
''' Deals with the interrogation of a the dataset in the LangTranslation object
''' </summary>
Public Class LangTranslationReader

    ''' <summary>
    ''' Null constructor disabled
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Creates a reader for a given lang translation object
    ''' </summary>
    Public Sub New(ByVal langTranslate As LangTranslation)
        ' The reader keeps this object and queries its Dataset on every call, so it always sees
        ' the current data and never holds a copy. The private parameterless constructor makes
        ' sure a reader cannot be built without one.
        _LangTrans = langTranslate
    End Sub

    ''' <summary>
    ''' Get the lang translation object
    ''' </summary>
    Public ReadOnly Property LangTrans() As LangTranslation
        Get
            Return _LangTrans
        End Get
    End Property
    Dim _LangTrans As LangTranslation = Nothing

    ''' <summary>
    ''' Get a list of all the categories in the langTranslation object
    ''' </summary>
    Public ReadOnly Property Categories() As List(Of String)
        Get
            ' The names come back in the table's row order.
            Dim CatList As List(Of String) = (From C As DataRow In Me._LangTrans.Dataset.Tables("P_Categories") Select C.Field(Of String)("CategoryName")).ToList
            Return CatList
        End Get
    End Property

    ''' <summary>
    ''' gets a list of all languages in the langTranslation 
    ''' This is a list of all local names - not long local names!
    ''' </summary>
    Public ReadOnly Property Languages() As List(Of String)
        Get
            Dim LanList As List(Of String) = (From L As DataRow In _LangTrans.Dataset.Tables("P_Languages") Select L.Field(Of String)("LocalName")).ToList
            Return LanList
        End Get
    End Property
    Public ReadOnly Property LanguagesSorted() As List(Of String)
        Get
            ' Sorting uses the default string comparison for the current culture, not the table's
            ' row order.
            Dim LanList As List(Of String) = (From L As DataRow In _LangTrans.Dataset.Tables("P_Languages") Order By L.Field(Of String)("LocalName") Select L.Field(Of String)("LocalName")).ToList
            Return LanList
        End Get
    End Property
    Public ReadOnly Property LanguageNames() As List(Of String)
        Get
            ' Both this list and Languages walk the same table in row order without sorting, so
            ' the same position in each list refers to the same language row.
            Dim LanNameList As List(Of String) = (From L As DataRow In Me._LangTrans.Dataset.Tables("P_Languages") Select L.Field(Of String)("LongLocalName")).ToList
            Return LanNameList
        End Get
    End Property


    Public ReadOnly Property Translations() As List(Of String)
        Get
            ' Each line looks like "(2, 1) Hello = Bonjour", with the category ID and language ID
            ' first. Lines are ordered by category, then by language.
            Dim TransList As List(Of String) = (From trans As DataRow In _LangTrans.Dataset.Tables("P_Translations") _
                                                Order By trans.Field(Of Integer)("CategoryID") _
                                                , trans.Field(Of Integer)("LangID") _
                                                Select "(" & trans.Field(Of Integer)("CategoryID").ToString & ", " & trans.Field(Of Integer)("LangID").ToString & ") " & trans.Field(Of String)("Keyword") & " = " & trans.Field(Of String)("LocalText")).ToList
            Return TransList
        End Get
    End Property

    Public Function HasLanguage(languageName As String) As Boolean
        Dim lIndex As Integer = LanguageIndex(languageName)
        Return (lIndex > 0)
    End Function

    Public Function GetLanguage(ByVal index As Integer) As String
        ' The filter compares LangID with a quoted number, for example "LangID = '3'". The
        ' DataView sorts by LangID and takes the first match.
        Dim Str As String = String.Format("{0} = '{1}'", "LangID", index.ToString())
        Dim vw As New DataView(Me._LangTrans.Dataset.Tables("P_Languages"), Str, "LangID", DataViewRowState.CurrentRows)
        ' If no language has this LangID, the view is empty and Item(0) raises an exception, so
        ' callers need an ID that exists.
        Dim lang = vw.Item(0)("LocalName").ToString
        Return lang
    End Function

    ''' <summary>
    ''' As the Default property, this lets callers write reader(3) to get the long local name for
    ''' LangID 3.
    ''' </summary>
    Default Public ReadOnly Property GetLanguageName(ByVal index As Integer) As String
        Get
            Dim Str As String = String.Format("{0} = '{1}'", "LangID", index.ToString())
            Dim vw As New DataView(Me._LangTrans.Dataset.Tables("P_Languages"), Str, "LangID", DataViewRowState.CurrentRows)
            Dim lang = vw.Item(0)("LongLocalName").ToString
            Return lang
        End Get
    End Property

    ''' <summary>
    ''' Gets the index of a language given the international ID
    ''' Returns -1 if the LangID does not exist
    ''' </summary>
    Public Function LanguageIndex(languageName As String) As Integer
        ' The argument is uppercased and then compared exactly, so a stored LocalName matches only
        ' if it is stored in uppercase. For example, "en" finds a row whose LocalName is "EN".
        Dim lang = From L As DataRow In Me._LangTrans.Dataset.Tables("P_Languages") Where L.Field(Of String)("LocalName") = languageName.ToUpper
        If lang.Count > 0 Then
            Return lang.First.Field(Of Integer)("LangID")
        Else
            Return -1 'Shouldn't be zero!
        End If
    End Function

    ''' <summary>
    ''' gets a language name given a local Language
    ''' </summary>
    Public Function FindLanguageName(LangLocal As String) As String
        Dim langIndx As Integer = LanguageIndex(LangLocal)
        ' An unknown name gives -1, which normally matches no row, so the method falls through to
        ' the empty string.
        Dim lang = From L As DataRow In Me._LangTrans.Dataset.Tables("P_Languages") Where L.Field(Of Integer)("LangID") = langIndx
        If lang.Count > 0 Then
            Return lang(0)("LongLocalName")
        Else
            Return ""
        End If
    End Function

    Public Function HasCategory(categoryName As String) As Boolean
        Dim cIndex As Integer = CategoryIndex(categoryName)
        Return (cIndex >= 0)
    End Function

    Public Function GetCategory(ByVal Index As Integer) As String
        ' This works like GetLanguage, but for categories keyed by CatID. If the ID is missing,
        ' indexing the empty view throws.
        Dim Str As String = String.Format("{0} = '{1}'", "CatID", Index.ToString())
        Dim vw As New DataView(Me._LangTrans.Dataset.Tables("P_Categories"), Str, "CatID", DataViewRowState.CurrentRows)
        Dim cat = vw(0)("CategoryName").ToString()
        Return cat
    End Function

    Public Function CategoryIndex(categoryName As String) As Integer
        ' Category names get the same uppercase-then-exact match as languages.
        Dim cat = From C As DataRow In Me._LangTrans.Dataset.Tables("P_Categories") Where C.Field(Of String)("CategoryName") = categoryName.ToUpper()
        If cat.Count > 0 Then
            Return cat.First.Field(Of Integer)("CatID")
        Else
            Return -1
        End If
    End Function

    Public Function HasTranslationKey(ByVal CatName As String, ByVal Lang As String, ByVal Key As String) As Boolean
        If Me._LangTrans.Dataset Is Nothing Then
            Throw New ArgumentNullException
        Else
            Dim TransCount As Integer = -1
            Dim catid As Integer = CategoryIndex(CatName)
            Dim LangID As Integer = LanguageIndex(Lang)

            If catid < 0 And LangID <= 0 Then Return False
            ' This counts rows that match category, language and keyword together. The keyword
            ' comparison is exact and case-sensitive, unlike the name lookups.
            TransCount = (From trans As DataRow In Me._LangTrans.Dataset.Tables("P_Translations") Where trans.Field(Of Integer)("CategoryID") = catid And trans.Field(Of Integer)("LangID") = LangID And trans.Field(Of String)("Keyword") = Key).Count
            Return (TransCount > 0)
        End If
    End Function

    Public Function GetKeys(ByVal CatName As String, ByVal LangLocal As String) As List(Of String)
        Dim keyColl As New List(Of String)
        Dim CatID As Integer = CategoryIndex(CatName)
        Dim LangID As Integer = LanguageIndex(LangLocal)
        ' An unknown category or language returns Nothing, not an empty list, so callers must
        ' check for Nothing before using the result.
        If (CatID < 0 Or LangID < 0) Then
            Return Nothing
        Else
            ' Keys come back in the table's row order. If a keyword appears in more than one row
            ' for the same pair, it is listed again.
            Dim TransList As List(Of String) = (From L As DataRow In Me._LangTrans.Dataset.Tables("P_Translations") _
                          Where L.Field(Of Integer)("CategoryID") = CatID And L.Field(Of Integer)("LangID") = LangID _
                          Select L.Field(Of String)("Keyword")).ToList
            Return TransList
        End If
    End Function

    Public Function GetKeys(ByVal CatName As String) As List(Of String)
        ' Without a language, the keys are those stored under the "EN" language, which
        ' LanguageIndex looks up in uppercase.
        Return GetKeys(CatName, "EN")
    End Function

    Public Function GetTranslation(ByVal CatName As String, ByVal LangLocal As String, ByVal Key As String) As String
        Dim CatID As Integer = CategoryIndex(CatName)
        Dim LangID As Integer = LanguageIndex(LangLocal)
        ' An unknown category or language returns the empty string, just like a missing key. The
        ' result alone cannot tell these cases apart.
        If (CatID < 0 Or LangID < 0) Then
            Return ""
        Else
            Dim rows As EnumerableRowCollection(Of DataRow) = (From L As DataRow In Me._LangTrans.Dataset.Tables("P_Translations") _
                          Where L.Field(Of Integer)("CategoryID") = CatID And L.Field(Of Integer)("LangID") = LangID And L.Field(Of String)("Keyword") = Key)
            ' If more than one row has the same category, language and keyword, the first row in
            ' table order wins.
            If (rows.Count > 0) Then
                Return rows.First.Field(Of String)("LocalText")
            Else
                Return ""
            End If
        End If
    End Function

    Public ReadOnly Property TranslationCountByCategory(ByVal CatName As String) As Integer
        Get
            Dim CatID As Integer = CategoryIndex(CatName)
            If (CatID < 0) Then
                Return 0
            Else
                ' This counts rows in every language for the category, so a category with 10 keys
                ' in 3 languages gives 30.
                Dim TransCount As Integer = (From trans As DataRow In Me._LangTrans.Dataset.Tables("P_Translations") _
                              Where trans.Field(Of Integer)("CategoryID") = CatID).Count
                Return TransCount
            End If
        End Get
    End Property

    Public ReadOnly Property TranslationCountByLanguage(ByVal LanName As String) As Integer
        Get
            Dim LangID As Integer = LanguageIndex(LanName)
            If (LangID < 0) Then
                Return 0
            Else
                ' This counts rows across every category for the language.
                Dim TransCount As Integer = (From trans As DataRow In Me._LangTrans.Dataset.Tables("P_Translations") _
                              Where trans.Field(Of Integer)("LangID") = LangID).Count
                Return TransCount
            End If
        End Get
    End Property

    Public Function TranslationCountByKey(ByVal CatName As String, ByVal Key As String) As Integer
        If Me._LangTrans.Dataset Is Nothing Then
            Throw New ArgumentNullException
        Else
            Dim TransCount As Integer = -1
            Dim catid As Integer = CategoryIndex(CatName)
            If catid < 0 Then Return 0
            ' Language is not filtered, so with one row per language the count equals the number
            ' of languages that have this key in the category. For example, "Hello" in EN and FR
            ' gives 2.
            TransCount = (From trans As DataRow In Me._LangTrans.Dataset.Tables("P_Translations") Where trans.Field(Of Integer)("CategoryID") = catid And trans.Field(Of String)("Keyword") = Key).Count
            Return TransCount
        End If
    End Function

End Class

''' <summary>
''' Deals with the XML storage of an instance of Lang Translation
''' </summary>
''' <remarks>This is not efficient but is used mostly for debugging, etc</remarks>
Public Class LangTranslationXML
    Inherits LangTranslation

    ''' <summary>
    ''' Creates a reader from an XML file.
    ''' </summary>
    Public Sub New(ByVal dataSetFile As String)
        ' If the path is empty or the file does not exist, no data set is created here and XMLFile
        ' stays "".
        If Not String.IsNullOrEmpty(dataSetFile) Then
            If IO.File.Exists(dataSetFile) Then
                _DS = New DataSet
                ' ReadXml fills the new data set from the file. It also uses any inline schema in
                ' the file to rebuild tables and column types.
                Dataset.ReadXml(dataSetFile)
                ' The path is recorded only after a successful read. It then becomes the default
                ' target for SaveToXMLFile(CreateSchema).
                _XMLFile = dataSetFile
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets the XML file location
    ''' </summary>
    Public ReadOnly Property XMLFile As String
        Get
            Return _XMLFile
        End Get
    End Property
    Private _XMLFile As String = ""

    Public Overloads Function SaveToXMLFile(CreateSchema As Boolean) As Boolean
        ' This saves back to the file last loaded or saved. An instance that never loaded a file
        ' has an empty path, so the write fails inside the try and False is returned.
        Return SaveToXMLFile(XMLFile, CreateSchema)
    End Function

    Public Overloads Function SaveToXMLFile(DataSetFile As String, CreateSchema As Boolean) As Boolean
        Try
            ' The write is skipped when nothing has changed and the file already exists. Saving to
            ' a new path therefore always writes, even if the data is unchanged.
            If (DataChanged Or Not System.IO.File.Exists(DataSetFile)) Then
                Dim SchemaMode As XmlWriteMode = XmlWriteMode.IgnoreSchema
                ' WriteSchema puts the XSD inline so column types survive a reload. IgnoreSchema
                ' writes only the data, and the types are then inferred when the file is read
                ' back.
                If CreateSchema Then SchemaMode = XmlWriteMode.WriteSchema
                Dataset.WriteXml(DataSetFile, SchemaMode)
                ' Clearing the flag and recording the path only after WriteXml returns means a
                ' failed write leaves both unchanged.
                Me._DataChanged = False
                Me._XMLFile = DataSetFile
                Return True
            Else
                Return False 'we assume that the data is unchanged and the file already exists
            End If
        Catch ex As System.Exception
            ' Any exception gives the same False as a skipped write, so callers cannot tell a
            ' failure from an unneeded save.
            Return False
        End Try
    End Function


End Class
