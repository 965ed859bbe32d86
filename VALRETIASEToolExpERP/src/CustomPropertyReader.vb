Imports SolidEdgeFramework_VALRETIA
Imports VALRETIA.SolidEdge.Extensions
Imports TransferField = VALRETIA.Framework.Interfaces.ITransferOptions.TransferField
Imports TransferFieldData = VALRETIA.Framework.Interfaces.ITransferOptions.TransferFieldData

''' <summary>
''' Reads the custom properties (property set "Custom") of a Solid Edge document (used by
''' SETransferElement and OccurrenceInfoFilterEx).
''' </summary>
Friend Class CustomPropertyReader

    Public Property Formater As ValueFormater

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
            ' the property set "Custom" as SolidEdgeDraftVALRETIA enumerates it (empty when there is none)
            Dim p As [Property] = TryCast(seDoc.Properties, PropertySets).EnumerateCustomProperties.FirstOrDefault(Function(x) x.Name = name)
            If p Is Nothing Then Return False
            value = If(p.Value Is Nothing, "", Convert.ToString(p.Value, Globalization.CultureInfo.InvariantCulture))
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

End Class
