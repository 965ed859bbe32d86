' Picks a reachable base address for the tools server and downloads files over HTTP.
' GetToolsBaseURL first tries the semicolon-separated list stored in ToolsPreferences.BaseURLS,
' then falls back to the built-in list. It probes each candidate in order through URLExists and
' keeps the first that answers 200 OK in _ToolsBaseURL. BaseURLs ends up holding whichever list
' was probed last. DownloadFile saves a given URL to a fixed temp file and returns its path, or an
' empty string on failure.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Reflection
Imports System.Net

Friend Class InternetHelper
    Private Const BaseToolsUrl1 As String = "https://www.tools-primary.example"
    Private Const BaseToolsUrl2 As String = "https://www.tools-mirror.example"

    Friend Shared BaseURLs As String()

    ''' <summary>
    ''' Held as Object and cast back with DirectCast in GetToolsBaseURL; the mirror is listed first,
    ''' so it wins when both answer.
    ''' </summary>
    Private Shared DefaultBaseURLs As Object = New String() {BaseToolsUrl2, BaseToolsUrl1}

    ''' <summary>
    ''' Empty means no working address found yet, and it stays empty if no candidate answers.
    ''' </summary>
    Private Shared _ToolsBaseURL As String = ""

    Friend Shared ReadOnly Property ToolsBaseURL As String
        Get
            Return _ToolsBaseURL
        End Get
    End Property

    Shared logger As log4net.ILog = Nothing

    Friend Shared Sub GetToolsBaseURL()
        Dim saveBaseUrlsString As String = ToolsPreferences.BaseURLS

        If Not String.IsNullOrEmpty(saveBaseUrlsString) Then
            BaseURLs = saveBaseUrlsString.Split(";"c)
            For Each BaseUrlItem As String In BaseURLs
                If URLExists(BaseUrlItem) Then
                    _ToolsBaseURL = BaseUrlItem
                    Exit For
                End If
            Next
        End If
        If String.IsNullOrEmpty(_ToolsBaseURL) Then
            BaseURLs = DirectCast(DefaultBaseURLs, String())
            For Each BaseUrlItem As String In BaseURLs
                If URLExists(BaseUrlItem) Then
                    _ToolsBaseURL = BaseUrlItem
                    Exit For
                End If
            Next
        End If
    End Sub

    Friend Shared Function URLExists(url As String) As Boolean
        ' Returns False at once when no network connection is present, without attempting a
        ' request.
        If Not My.Computer.Network.IsAvailable Then Return False

        logger = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)

        Try
            System.Net.ServicePointManager.Expect100Continue = True
            ' ServicePointManager settings are process-wide, so this also forces TLS 1.2 for every
            ' later request.
            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
            ' HEAD asks only for the status line and headers, so probing does not download the
            ' page body.
            request.Method = "HEAD"
            ' GetResponse throws for 4xx/5xx statuses, bad URLs such as an empty entry, and
            ' network errors; the Catch turns all of these into False.
            Dim response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
            Dim statusCode As HttpStatusCode = response.StatusCode
            response.Close()
            logger.Debug($"Test URL: {url} => {statusCode}")
            ' Only 200 counts; another success code such as 204 returns False.
            Return (statusCode = HttpStatusCode.OK)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Shared Function DownloadFile(fileURL As String) As String
        logger = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
        ' Every download goes to the same file name, so each call replaces the previous result.
        Dim destinationFilePath As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\SEToolsTemp.txt"
        Try
            ' Deleting first makes the existence check after the download reflect this call only;
            ' a failed delete is ignored.
            If My.Computer.FileSystem.FileExists(destinationFilePath) Then
                System.IO.File.Delete(destinationFilePath)
            End If
        Catch ex As Exception
        End Try
        Dim clsWebClient As System.Net.WebClient = New System.Net.WebClient()
        System.Net.ServicePointManager.Expect100Continue = True
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

        Try
            logger.InfoFormat($"Download file: {fileURL}")
            clsWebClient.DownloadFile(fileURL, destinationFilePath)
        Catch ex As Exception
            logger.Warn(ex.Message)
            Return ""
        Finally
            clsWebClient.Dispose()
        End Try

        If My.Computer.FileSystem.FileExists(destinationFilePath) Then
            Return destinationFilePath
        Else
            logger.Error("Download failed")
            Return ""
        End If
    End Function
End Class
