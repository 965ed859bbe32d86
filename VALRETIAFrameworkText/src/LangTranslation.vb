''' <summary>
''' Holds the translation DataSet (tables P_Categories, P_Languages, P_Translations) and its
''' changed flag. LangTranslationXML fills it from a file; reader and editor work on it.
''' </summary>
Public Class LangTranslation

    Protected _DS As DataSet = Nothing
    Protected _DataChanged As Boolean = False

    ''' <summary>
    ''' The translation data (Nothing until loaded)
    ''' </summary>
    Public ReadOnly Property Dataset As DataSet
        Get
            Return _DS
        End Get
    End Property

    ''' <summary>
    ''' True after a change that is not saved yet
    ''' </summary>
    Public ReadOnly Property DataChanged As Boolean
        Get
            Return _DataChanged
        End Get
    End Property

    ''' <summary>
    ''' Marks the data as changed
    ''' </summary>
    Public Sub DataIsChanged()
        _DataChanged = True
    End Sub

    Public ReadOnly Property CategoryCount As Integer
        Get
            Return RowCount("P_Categories")
        End Get
    End Property

    Public ReadOnly Property LanguageCount As Integer
        Get
            Return RowCount("P_Languages")
        End Get
    End Property

    Public ReadOnly Property TranslationCount As Integer
        Get
            Return RowCount("P_Translations")
        End Get
    End Property

    ''' <summary>
    ''' LocalName of the language with the lowest LangID ("" when there is none)
    ''' </summary>
    Public ReadOnly Property PrimaryLanguage As String
        Get
            If _DS Is Nothing OrElse Not _DS.Tables.Contains("P_Languages") Then Return ""
            Dim Rows = _DS.Tables("P_Languages").Select("", "LangID")
            If Rows.Length = 0 Then Return ""
            Return Rows(0)("LocalName").ToString
        End Get
    End Property

    Private Function RowCount(tableName As String) As Integer
        If _DS Is Nothing OrElse Not _DS.Tables.Contains(tableName) Then Return 0
        Return _DS.Tables(tableName).Rows.Count
    End Function

End Class
