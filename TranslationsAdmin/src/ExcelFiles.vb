Imports System.Data
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Namespace Global.VALRETIA.Office.Excel

    ''' <summary>
    ''' Writes a DataSet to an .xlsx file: one sheet per table, named after TableName, with a header
    ''' row of column names and one row per DataRow (on DocumentFormat.OpenXml).
    ''' </summary>
    Public Class CreateExcelFile

        ''' <summary>
        ''' Returns True only after the workbook is saved and the package is closed. Any exception
        ''' inside the Try is caught and reported as False, for example a path that cannot be
        ''' created or a DataSet of Nothing.
        ''' </summary>
        Public Shared Function CreateExcelDocument(ByVal ds As DataSet, ByVal excelFilename As String) As Boolean
            Try
                Using doc As SpreadsheetDocument = SpreadsheetDocument.Create(excelFilename, SpreadsheetDocumentType.Workbook)
                    Dim wbPart As WorkbookPart = doc.AddWorkbookPart()
                    wbPart.Workbook = New Workbook()
                    Dim sheets As Sheets = wbPart.Workbook.AppendChild(New Sheets())
                    ' The sheet id starts at 1 and rises by one per table, so the third table gets
                    ' SheetId 3. If that table's name is empty after filtering, the same counter
                    ' names it "Sheet3".
                    Dim sheetId As UInteger = 1
                    For Each dt As DataTable In ds.Tables
                        Dim wsPart As WorksheetPart = wbPart.AddNewPart(Of WorksheetPart)()
                        Dim data As New SheetData()
                        ' Row 1 holds the column names in column order, so MakeRow places them in
                        ' A1, B1 and so on.
                        data.AppendChild(MakeRow(1, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
                        Dim rowIndex As UInteger = 2
                        For Each dr As DataRow In dt.Rows
                            ' Nothing and DBNull become "". Every other value is written as its
                            ' ToString text, so numbers and dates land in the sheet as text cells.
                            data.AppendChild(MakeRow(rowIndex, dr.ItemArray.Select(Function(v) If(v Is Nothing OrElse TypeOf v Is DBNull, "", v.ToString()))))
                            rowIndex += 1UI
                        Next
                        wsPart.Worksheet = New Worksheet(data)
                        ' sheet names: at most 31 characters, no []:*?/\
                        Dim name As String = New String(dt.TableName.Where(Function(ch) "[]:*?/\".IndexOf(ch) < 0).ToArray())
                        ' The name is cut after filtering, so a 40-character name keeps its first
                        ' 31 remaining characters.
                        If name.Length > 31 Then name = name.Substring(0, 31)
                        ' A table name made only of removed characters, such as "[]", also falls
                        ' back to "Sheet" plus the id.
                        If name = "" Then name = "Sheet" & sheetId.ToString()
                        ' The Sheet entry ties the name and id to the worksheet part through the
                        ' relationship id that GetIdOfPart returns.
                        sheets.AppendChild(New Sheet() With {.Id = wbPart.GetIdOfPart(wsPart), .SheetId = sheetId, .Name = name})
                        sheetId += 1UI
                    Next
                    wbPart.Workbook.Save()
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Builds one row of inline-string cells. Each reference joins ColumnName's letters with
        ''' the row number, so the third value of row 2 goes to C2.
        ''' </summary>
        Private Shared Function MakeRow(ByVal index As UInteger, ByVal values As IEnumerable(Of String)) As Row
            Dim r As New Row() With {.RowIndex = index}
            Dim col As Integer = 0
            For Each v As String In values
                Dim c As New Cell() With {.CellReference = ImportExcelFile.ColumnName(col) & index.ToString(), .DataType = CellValues.InlineString}
                ' Preserve keeps leading and trailing blanks in the stored text.
                c.AppendChild(New InlineString(New Text(v) With {.Space = SpaceProcessingModeValues.Preserve}))
                r.AppendChild(c)
                col += 1
            Next
            Return r
        End Function

    End Class

    ''' <summary>
    ''' Reads an .xlsx file into a DataSet: one table per sheet (named after the sheet), the column
    ''' names from the header row, one DataRow per sheet row from dataRow on (1-based rows); empty
    ''' cells come back as "".
    ''' </summary>
    Public Class ImportExcelFile

        ''' <summary>
        ''' headerRow and dataRow are matched against the 1-based row numbers collected below. If
        ''' the header row is missing or empty, the sheet still yields a table, but with no columns
        ''' and no rows.
        ''' </summary>
        Public Shared Function ImportExcelDocument(ByVal excelFilename As String, ByVal headerRow As Integer, ByVal dataRow As Integer) As DataSet
            Dim ds As New DataSet()
            Using doc As SpreadsheetDocument = SpreadsheetDocument.Open(excelFilename, False)
                Dim wbPart As WorkbookPart = doc.WorkbookPart
                ' the shared strings, read once: a shared-string cell holds an index into them
                Dim sst As List(Of String) = Nothing
                ' Without a shared string part, sst stays Nothing, and CellText then returns the
                ' raw index text of shared-string cells.
                If wbPart.SharedStringTablePart IsNot Nothing Then sst = wbPart.SharedStringTablePart.SharedStringTable.Select(Function(s) s.InnerText).ToList()
                For Each sh As Sheet In wbPart.Workbook.Sheets.Elements(Of Sheet)()
                    Dim wsPart As WorksheetPart = CType(wbPart.GetPartById(sh.Id.Value), WorksheetPart)
                    Dim rows As New Dictionary(Of Integer, Dictionary(Of Integer, String))
                    Dim rowNo As Integer = 0
                    For Each r As Row In wsPart.Worksheet.Descendants(Of Row)()
                        ' A row without RowIndex takes the previous number plus one. A later row
                        ' with the same number replaces the earlier entry.
                        rowNo = If(r.RowIndex IsNot Nothing, CInt(r.RowIndex.Value), rowNo + 1)
                        Dim cells As New Dictionary(Of Integer, String)
                        Dim colNo As Integer = -1
                        For Each c As Cell In r.Elements(Of Cell)()
                            ' A cell without a reference takes the column after the previous one.
                            ' With a reference, ColumnIndex turns "C7" into 2.
                            colNo = If(c.CellReference IsNot Nothing, ColumnIndex(c.CellReference.Value), colNo + 1)
                            cells(colNo) = CellText(c, sst)
                        Next
                        rows(rowNo) = cells
                    Next
                    Dim dt As DataTable = ds.Tables.Add(sh.Name.Value)
                    Dim header As Dictionary(Of Integer, String) = Nothing
                    If Not rows.TryGetValue(headerRow, header) OrElse header.Count = 0 Then Continue For
                    ' The column count comes from the highest header column. For example, header
                    ' cells in A and D give 4 columns.
                    Dim colCount As Integer = header.Keys.Max() + 1
                    For i As Integer = 0 To colCount - 1
                        Dim name As String = Nothing
                        ' A missing, empty or repeated header name becomes "Column" plus the
                        ' 1-based position. A second "Name" in column C becomes Column3, and the
                        ' gaps B and C in the A/D example become Column2 and Column3.
                        If Not header.TryGetValue(i, name) OrElse name = "" OrElse dt.Columns.Contains(name) Then name = "Column" & (i + 1).ToString()
                        dt.Columns.Add(name, GetType(String))
                    Next
                    ' Data rows are taken in ascending row order, whatever their order in the
                    ' file. Cells beyond colCount are ignored.
                    For Each rn As Integer In rows.Keys.Where(Function(k) k >= dataRow).OrderBy(Function(k) k)
                        Dim values(colCount - 1) As Object
                        Dim hasValue As Boolean = False
                        For i As Integer = 0 To colCount - 1
                            Dim v As String = Nothing
                            If Not rows(rn).TryGetValue(i, v) Then v = ""
                            values(i) = v
                            If v <> "" Then hasValue = True
                        Next
                        ' A row whose cells are all empty within the header's columns is not
                        ' added.
                        If hasValue Then dt.Rows.Add(values)
                    Next
                Next
            End Using
            Return ds
        End Function

        Private Shared Function CellText(ByVal c As Cell, ByVal sst As List(Of String)) As String
            If c.DataType IsNot Nothing AndAlso c.DataType.Value = CellValues.InlineString Then
                Return If(c.InlineString Is Nothing, "", c.InlineString.InnerText)
            End If
            Dim raw As String = If(c.CellValue Is Nothing, "", c.CellValue.Text)
            If c.DataType IsNot Nothing AndAlso c.DataType.Value = CellValues.SharedString AndAlso sst IsNot Nothing Then
                ' A shared-string cell holds a 0-based index into sst.
                Return sst(Integer.Parse(raw))
            End If
            Return raw
        End Function

        ''' <summary>0 -> A, 25 -> Z, 26 -> AA</summary>
        Friend Shared Function ColumnName(ByVal index As Integer) As String
            Dim name As String = ""
            ' The index is shifted to 1-based so each pass takes one base-26 digit in the range 1
            ' to 26. For 27: 28 gives m=1, "B", and index 1. Then m=0 gives "A", so the result is
            ' "AB".
            index += 1
            While index > 0
                Dim m As Integer = (index - 1) Mod 26
                name = Chr(65 + m) & name
                index = (index - m) \ 26
            End While
            Return name
        End Function

        ''' <summary>"C7" -> 2</summary>
        Friend Shared Function ColumnIndex(ByVal reference As String) As Integer
            Dim n As Integer = 0
            For Each ch As Char In reference.ToUpperInvariant()
                ' Only the leading letters count, and the first non-letter ends the loop. "AB12"
                ' gives 1*26+2=28, minus 1 is 27. A reference with no letters returns -1.
                If ch < "A"c OrElse ch > "Z"c Then Exit For
                n = n * 26 + (AscW(ch) - 64)
            Next
            Return n - 1
        End Function

    End Class

End Namespace
