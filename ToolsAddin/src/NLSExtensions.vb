' Extends NLS with TranslateList, which reads numbered entries KeyName1, KeyName2 and onward in
' order until a lookup sets LastErrorCode above zero. A failure on KeyName1 gives an empty list,
' and a gap in numbering ends the list.
Imports System.Runtime.CompilerServices

Imports VALRETIA.Framework.Text

Module NLSExtensions

#Region "NLS Extensions"

    <Extension()> _
    Friend Function TranslateList(ByVal thisNLS As NLS, ByVal KeySection As String, ByVal KeyName As String) As List(Of String)
        Dim returnList As New List(Of String)

        Dim listCount As Integer = 1
        Dim listValue As String = ""
        Do
            listValue = thisNLS.NLTranslate(KeySection, String.Format("{0}{1}", KeyName, listCount))
            If Not thisNLS.LastErrorCode > 0 Then
                returnList.Add(listValue)
                listCount = listCount + 1
            Else
                Exit Do
            End If
        Loop

        Return returnList
    End Function

#End Region

End Module
