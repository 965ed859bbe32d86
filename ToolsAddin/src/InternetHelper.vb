' Finds a reachable base URL for the tools' online resources and downloads single files to a
' temporary location. GetToolsBaseURL first tries the semicolon-separated list from the
' preferences and then the built-in defaults. It keeps the first address that answers a HEAD
' request with status OK in a shared field, which ToolsBaseURL exposes. URLExists and DownloadFile
' both set TLS 1.2 on the process-wide ServicePointManager before connecting.
Imports System.Net
Imports VALRETIA.Framework

Class InternetHelper
    Const BaseToolsUrl1 = "https://www.vendor-one.example"
    Const BaseToolsUrl2 = "https://www.vendor-two.example"
    Friend Shared BaseURLs As String()
    ''' <summary>
    ''' The defaults are tried in this order, so the second constant is checked first.
    ''' </summary>
    Shared DefaultBaseURLs As Object = {BaseToolsUrl2, BaseToolsUrl1}
    Shared logger As log4net.ILog = Nothing
    Shared _ToolsBaseURL As String = ""

    Friend Shared ReadOnly Property ToolsBaseURL() As String
        Get
            Return _ToolsBaseURL
        End Get

    End Property

    Friend Shared Sub GetToolsBaseURL()
        Dim baseURLsSetting$ = ToolsPreferences.BaseURLS
        If baseURLsSetting IsNot Nothing AndAlso baseURLsSetting <> "" Then
            ''Testen ob eine der BaseURLs aktiv ist 
            BaseURLs = baseURLsSetting.Split(";"c)
            For Each BaseURLstring$ In BaseURLs
                If URLExists(BaseURLstring) Then
                    _ToolsBaseURL = BaseURLstring
                    Exit For
                End If
            Next
        End If
        ' The defaults are used when the preference setting is empty or none of its URLs answers.
        ' If no default answers either, ToolsBaseURL stays empty and BaseURLs holds the default
        ' list.
        If _ToolsBaseURL = "" Then
            'Defaults 
            BaseURLs = DefaultBaseURLs
            For Each BaseURLstring$ In BaseURLs
                If URLExists(BaseURLstring) Then
                    _ToolsBaseURL = BaseURLstring
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns False without sending a request when no network is available. Any exception from the
    ''' request, including the WebException that HttpWebRequest raises for error status codes, also
    ''' gives False.
    ''' </summary>
    Friend Shared Function URLExists(url$) As Boolean

        If Not My.Computer.Network.IsAvailable Then
            Return False
        Else
            logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

            Try
                ServicePointManager.Expect100Continue = True
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                'Creating the HttpWebRequest
                Dim request As HttpWebRequest = WebRequest.Create(url)
                request.Method = "HEAD"
                'Getting the Web Response.
                Dim response As HttpWebResponse = request.GetResponse()

                Dim statusCode As HttpStatusCode = response.StatusCode
                response.Close()
                logger.Debug($"Test URL: {url} => {statusCode}")
                Return (statusCode = HttpStatusCode.OK)

            Catch ex As Exception
                Return False
            End Try
        End If

    End Function
    Friend Shared Function DownloadFile(fileURL As String) As String
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

        ' Every download goes to this same fixed file in the temp folder, so each download
        ' replaces the previous one. A failure to delete the old file is ignored.
        Dim target = My.Computer.FileSystem.SpecialDirectories.Temp & "\SEToolsTemp.txt"
        Try
            If My.Computer.FileSystem.FileExists(target) Then
                IO.File.Delete(target)
            End If
        Catch ex As Exception

        End Try
        Dim WC As New WebClient()
        ServicePointManager.Expect100Continue = True
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Try
            logger.InfoFormat(String.Format("Download file: {0}", fileURL))
            WC.DownloadFile(fileURL, target)
        Catch exc As Exception
            logger.Warn(exc.Message)
            Return ""
        Finally
            WC.Dispose()
        End Try

        ' Returns the local path on success, or an empty string when the download throws or no
        ' file exists afterwards.
        If My.Computer.FileSystem.FileExists(target) Then
            Return target
        Else
            logger.Error("Download failed")
            Return ""
        End If

    End Function


End Class
