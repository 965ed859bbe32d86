''' <summary>
''' Runs Solid Edge's where-used search for *.DFT drafts that reference the model, searching only
''' the folder that holds the model file. It returns each result as a string, or an empty list when
''' the result is not an array.
''' </summary>
Friend Module SE_NotManged
    Public Function FindWhereUsedDFT(SEApp As SolidEdgeFramework_VALRETIA.Application, ByVal ModelFile As String) As List(Of String)
        Dim Dirs() As Object = New Object() {System.IO.Path.GetDirectoryName(ModelFile)}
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
