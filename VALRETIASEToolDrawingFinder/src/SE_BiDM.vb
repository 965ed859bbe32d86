''' <summary>
''' Runs Solid Edge's where-used search for *.DFT drafts that reference the model, passing Nothing
''' as the only search folder. It returns each result as a string, or an empty list when the result
''' is not an array.
''' </summary>
Friend Module SE_BiDM
    Public Function FindWhereUsedDFT(SEApp As SolidEdgeFramework_VALRETIA.Application, ByVal ModelFile As String) As List(Of String)
        Dim Dirs() As Object = New Object() {Nothing}
        Dim Ext() As Object = New Object() {"*.DFT"}
        Dim DFTs As New List(Of String)
        Dim DraftFiles As Object

        DraftFiles = SEApp.FindWhereUsedDocuments(ModelFile, Dirs, True, Ext)

        If TypeOf (DraftFiles) Is Array Then
            For Each item In DraftFiles
                DFTs.Add(item.ToString)
            Next
        End If

        Return DFTs

    End Function
End Module
