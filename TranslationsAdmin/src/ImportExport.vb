' Moves translation data between Excel files and the translation editor by writing a DataSet to a
' file, reading one back, and merging an imported DataSet into a LangTranslationEditor. In the
' merge, each table name is looked up as a category, column 0 holds the key, and each later column
' header names a language. A language that is not found is added only after the user confirms, and
' a non-empty table whose name matches no category is reported and skipped.
Imports VALRETIA.Office.Excel
Imports VALRETIA.Framework.Text

Module ImportExport
Public Function SaveDatasetToExcelFile(ByVal DS As System.Data.DataSet, ByVal Filename As String) As Boolean
    Return CreateExcelFile.CreateExcelDocument(DS, Filename)
End Function

''' <summary>
''' Row numbers are positive and data must start below the header, so HeaderRow 1 with DataRow 2
''' passes, while DataRow 1 or DataRow equal to HeaderRow throws ArgumentException before
''' ImportExcelDocument is called.
''' </summary>
Public Function ImportExcelFileToDataset(ByVal Filename As String, ByVal HeaderRow As Integer, ByVal DataRow As Integer) As System.Data.DataSet
    If DataRow <= 0 Then
        Throw New ArgumentException("DataRow must be greater than 0")
    End If
    If HeaderRow <= 0 Then
        Throw New ArgumentException("HeaderRow must be greater than 0")
    End If
    If DataRow <= HeaderRow Then
        Throw New ArgumentException("DataRow must be greater than HeaderRow ")
    End If

    Return ImportExcelFile.ImportExcelDocument(Filename, HeaderRow, DataRow)
End Function


''' <summary>
''' Returns True if a language was added or AddTranslation returned True for at least one cell,
''' which tells the caller whether anything changed.
''' </summary>
Public Function MergeImportToTranslations(ByVal T As LangTranslationEditor, ByVal importDS As System.Data.DataSet, ByVal overwriteTranslations As Boolean, ByVal myNls As NLS) As Boolean
    Dim retVal As Boolean = False

    For Each dt As System.Data.DataTable In importDS.Tables
        Dim categoryIndex As Integer = T.TranslationReader.CategoryIndex(dt.TableName)

        If categoryIndex >= 0 Then
            'Langauges verarbeiten
            For i As Integer = 0 To dt.Columns.Count - 1
                If i > 0 Then
                    ' Column 0 is passed over because it holds the key, and a later header whose
                    ' language index is not positive triggers the add prompt.
                    If T.TranslationReader.LanguageIndex(dt.Columns(i).ColumnName) <= 0 Then
                        'Kein language index gefunden, neue Sprache vorhanden
                        If MsgBox(myNls.NLTranslate("Messages", "AskNewLanguage", dt.Columns(i).ColumnName), MsgBoxStyle.YesNo, My.Application.Info.Title) = MsgBoxResult.Yes Then
                            'Neue Sprache eintragen.
                            T.AddLanguage(dt.Columns(i).ColumnName, dt.Columns(i).ColumnName)
                            retVal = True
                        End If
                    End If

                End If
            Next

            For Each dr As System.Data.DataRow In dt.Rows
                For i As Integer = 1 To dt.Columns.Count - 1
                    ' Empty cells are skipped, so AddTranslation is never called for them, and
                    ' dr(0) serves as the key for every language cell in the row.
                    If Not String.IsNullOrEmpty(dr(i)) Then
                        If T.AddTranslation(dt.TableName, dt.Columns(i).ColumnName, dr(0), dr(i), overwriteTranslations) Then
                            retVal = True
                        End If
                    End If
                Next
            Next
        Else
            ' A table with an unknown name and no rows is skipped without a message.
            If dt.Rows.Count > 0 Then
                MsgBox(myNls.NLTranslate("Messages", "CategoryUnknown", dt.TableName), MsgBoxStyle.Exclamation, My.Application.Info.Title)
            End If
        End If

    Next


    Return retVal

End Function
End Module
