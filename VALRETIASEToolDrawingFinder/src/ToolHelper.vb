''' <summary>
''' Chooses the localized connection text for the status display by managed mode. BuildIn gets the
''' BiDM message. LoggedIn and Concept get the Teamcenter message with the workspace in brackets, so
''' "WS1" becomes "(WS1)" and an empty workspace adds nothing. Offline gets the not-logged-in
''' message, and any other mode gets the no-management message.
''' </summary>
Friend Module ToolHelper
    Public Function GetConnectMessage(managedMode As BaseModelInfo.EManagedMode, tcConnection As VALRETIA.SolidEdge.Teamcenter.SE_Teamcenter.ETCMode, tcWorkSpace As String, myNLS As VALRETIA.Framework.Text.NLS) As String
        Dim ConnectMessage = ""
        Dim LocStringIndex As Integer

        Select Case managedMode
            Case BaseModelInfo.EManagedMode.BuildIn
                ConnectMessage = myNLS.GetNLString("Cmd1.MessageBiDM", LocStringIndex)
            Case BaseModelInfo.EManagedMode.TeamcenterLoggedIn, BaseModelInfo.EManagedMode.TeamcenterConcept
                ConnectMessage = myNLS.GetNLString("Cmd1.MessageTC", LocStringIndex, IIf(tcWorkSpace = "", "", "(" & tcWorkSpace & ")").ToString)
            Case BaseModelInfo.EManagedMode.TeamcenterOffline
                ConnectMessage = myNLS.GetNLString("Cmd1.MessageUserNotLoggedIn", LocStringIndex)
            Case Else
                ConnectMessage = myNLS.GetNLString("Cmd1.MessageNoManagement", LocStringIndex)
        End Select

        Return ConnectMessage
    End Function

End Module
