Imports System.Net

Class InternetHelper
    Private Const BaseToolsUrl1 = "https://www.download-one.example"
    Private Const BaseToolsUrl2 = "https://www.download-two.example"
    Friend Shared BaseURLs() As String
    ''' <summary>
    ''' With the default list, the second constant is tried first.
    ''' </summary>
    Private Shared DefaultBaseURLs = {BaseToolsUrl2, BaseToolsUrl1}
    Private Shared logger As log4net.ILog = Nothing
    ''' <summary>
    ''' Stays empty until a probe succeeds. GetToolsBaseURL never clears it, so a later call keeps
    ''' the earlier result unless the configured list yields a new one.
    ''' </summary>
    Private Shared _ToolsBaseURL As String = ""

    Friend Shared ReadOnly Property ToolsBaseURL As String
        Get
            Return _ToolsBaseURL
        End Get
    End Property

    ''' <summary>
    ''' The first configured URL whose HEAD request returns OK wins. The defaults are probed only
    ''' when no configured URL answers. BaseURLs ends up as the list that was searched last.
    ''' </summary>
    Friend Shared Sub GetToolsBaseURL()
        Dim InputURLs = ToolsPreferences.BaseURLS()
        If Not String.IsNullOrEmpty(InputURLs) Then
            ' Empty entries, as in "a;;b", are kept. URLExists returns False for them through its
            ' catch.
            BaseURLs = InputURLs.Split(";")
            For Each s As String In BaseURLs
                If URLExists(s) Then
                    _ToolsBaseURL = s
                    Exit For
                End If
            Next
        End If
        If String.IsNullOrEmpty(_ToolsBaseURL) Then
            BaseURLs = DefaultBaseURLs
            For Each s As String In BaseURLs
                If URLExists(s) Then
                    _ToolsBaseURL = s
                    Exit For
                End If
            Next
        End If
    End Sub

    Friend Shared Function URLExists(url As String) As Boolean
        If Not My.Computer.Network.IsAvailable Then Return False
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
        Try
            ' These settings are process-wide, so they also apply to every later request made by
            ' the process.
            ServicePointManager.Expect100Continue = True
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(url)
            request.Method = "HEAD"
            ' GetResponse throws for error statuses, which the catch turns into False. Only a
            ' final status of OK counts as existing.
            Dim response As System.Net.HttpWebResponse = request.GetResponse
            Dim statusCode As HttpStatusCode = response.StatusCode
            response.Close()
            logger.Debug(String.Format("Test URL: {0} => {1}", url, statusCode))
            Return (statusCode = HttpStatusCode.OK)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Shared Function DownloadFile(fileURL As String) As String
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType)
        ' A fixed name is used, so each download replaces the previous one. Deleting it first
        ' stops the existence check below from returning a stale file.
        Dim outFileName As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\SEToolsTemp.txt"
        ' Delete the file if it exists.
        Try
            If My.Computer.FileSystem.FileExists(outFileName) Then
                System.IO.File.Delete(outFileName)
            End If
        Catch ex As Exception
        End Try
        Dim wc = New WebClient
        ServicePointManager.Expect100Continue = True
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Try
            logger.InfoFormat(String.Format("Download file: {0}", fileURL))
            wc.DownloadFile(fileURL, outFileName)
        Catch ex As Exception
            logger.Warn(ex.Message)
            ' Failure is reported by returning an empty string, the same result as when the file
            ' is missing after the download.
            Return ""
        Finally
            wc.Dispose()
        End Try
        If My.Computer.FileSystem.FileExists(outFileName) Then
            Return outFileName
        Else
            logger.Error("Download failed")
            Return ""
        End If
    End Function
End Class
