Imports SolidEdgeFramework_VALRETIA
Imports TransferField = VALRETIA.Framework.Interfaces.ITransferOptions.TransferField
Imports TransferFieldData = VALRETIA.Framework.Interfaces.ITransferOptions.TransferFieldData

''' <summary>
''' Reads the custom properties (property set "Custom") of a Solid Edge document (written for this
''' build from the callers in SETransferElement and OccurrenceInfoFilterEx).
''' </summary>
Friend Class CustomPropertyReader

    Private Const CUSTOM As String = "Custom"

    Public Property Formater As ValueFormater

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reads the custom property named by the field and formats it into FieldData. False when the
    ''' document has no such property.
    ''' </summary>
    Public Function GetDocCustomProperty(ByVal doc As Object, ByVal Field As TransferField, ByVal FieldData As TransferFieldData) As Boolean
        Dim value As String = ""
        If Not GetDocCustomStringProperty(doc, Field.SourceNameString, value) Then Return False
        FieldData.InValue = value
        If Formater IsNot Nothing Then
            Formater.FormatValue(value, FieldData, Field)
        Else
            FieldData.OutValue = value
        End If
        Return True
    End Function

    ''' <summary>
    ''' The value of a custom property as text; False when the document or the property is missing.
    ''' </summary>
    Public Function GetDocCustomStringProperty(ByVal doc As Object, ByVal name As String, ByRef value As String) As Boolean
        value = ""
        Dim seDoc As SolidEdgeDocument = TryCast(doc, SolidEdgeDocument)
        If seDoc Is Nothing Then Return False
        Try
            Dim sets As PropertySets = TryCast(seDoc.Properties, PropertySets)
            If sets Is Nothing Then Return False
            Dim props As Properties = sets.Item(CUSTOM)
            If props Is Nothing Then Return False
            For Each p As [Property] In props
                If p.Name = name Then
                    value = If(p.Value Is Nothing, "", Convert.ToString(p.Value, Globalization.CultureInfo.InvariantCulture))
                    Return True
                End If
            Next
        Catch ex As Exception
        End Try
        Return False
    End Function

End Class
