Imports System.Globalization
Imports TransferField = VALRETIA.Framework.Interfaces.ITransferOptions.TransferField
Imports TransferFieldData = VALRETIA.Framework.Interfaces.ITransferOptions.TransferFieldData

''' <summary>
''' Turns a read value into the text written for a field (used by
''' SETransferElement, CustomPropertyReader and SEModelParser). The field's TargetFormat is either a
''' composite format ("{0}" ...) or a format string for the value ("0.00", "yyyy-MM-dd"); the
''' field's SourceType (BOOL, DATE, INT, DOUBLE, STRING) tells how a text value is read first.
''' A value listed in the field's Translator is replaced by its translation.
''' </summary>
Friend Class ValueFormater

    Public Property FormatProvider As CultureInfo = CultureInfo.InvariantCulture

    Public Sub FormatValue(ByVal value As String, ByVal FieldData As TransferFieldData, ByVal Field As TransferField)
        FieldData.OutValue = FormatValue(value, Field)
    End Sub

    Public Sub FormatValue(ByVal value As Boolean, ByVal FieldData As TransferFieldData, ByVal Field As TransferField)
        FieldData.OutValue = FormatTyped(value, Field)
    End Sub

    Public Sub FormatValue(ByVal value As Double, ByVal FieldData As TransferFieldData, ByVal Field As TransferField)
        FieldData.OutValue = FormatTyped(value, Field)
    End Sub

    ''' <summary>
    ''' The text is read as the field's source type (a text that does not fit stays text) and
    ''' formatted with the TargetFormat.
    ''' </summary>
    Public Function FormatValue(ByVal value As String, ByVal Field As TransferField) As String
        If value Is Nothing Then value = ""
        Dim typed As Object = value
        Select Case If(Field.SourceType, "").ToUpper
            Case "BOOL"
                Dim b As Boolean
                If Boolean.TryParse(value.Trim, b) Then typed = b
            Case "DATE"
                Dim d As Date
                If Date.TryParse(value, FormatProvider, DateTimeStyles.None, d) OrElse Date.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then typed = d
            Case "INT"
                Dim i As Integer
                If Integer.TryParse(value.Trim, NumberStyles.Integer, CultureInfo.InvariantCulture, i) Then typed = i
            Case "DOUBLE"
                Dim v As Double
                If Double.TryParse(value.Trim, NumberStyles.Float, CultureInfo.InvariantCulture, v) OrElse Double.TryParse(value.Trim, NumberStyles.Float, FormatProvider, v) Then typed = v
        End Select
        Return FormatTyped(typed, Field)
    End Function

    Private Function FormatTyped(ByVal value As Object, ByVal Field As TransferField) As String
        Dim text As String
        Dim fmt As String = If(Field.TargetFormat, "")
        Try
            If fmt = "" Then
                text = Convert.ToString(value, FormatProvider)
            ElseIf fmt.Contains("{0") Then
                text = String.Format(FormatProvider, fmt, value)
            Else
                text = String.Format(FormatProvider, "{0:" & fmt & "}", value)
            End If
        Catch ex As FormatException
            text = Convert.ToString(value, FormatProvider)
        End Try
        If Field.Translator IsNot Nothing AndAlso Field.Translator.ContainsKey(text) Then text = Field.Translator(text)
        Return text
    End Function

End Class
