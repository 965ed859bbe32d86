' Checks a web server for tools and SE update versions newer than the installed ones.
' NewVersionAvailable picks an SE major number, then tries each URL pattern under the base URL
' until InternetHelper downloads a file. It scans the file's lines: lines starting with "version"
' go to GetNewToolsVersion and lines starting with "solidedge" go to GetNewSolidEdgeVersion, and
' both rely on GetNewerVersion for the comparison. Results come back through ByRef strings and are
' also kept in fields for the read-only properties.
Imports Microsoft.Win32
Imports System.Resources
Imports System.Threading.Thread
Imports System.Runtime.InteropServices


Friend Class ToolVersionInfo

    Private _BaseURL As String = ""
    ''' <summary>
    ''' Patterns are tried in order, and {0} becomes the SE major, so major 224 gives
    ''' /vartools/SETOOLS224.txt appended to the base URL.
    ''' </summary>
    Private ReadOnly _UrlSeToolsVersionFilePattern As String() =
    {
        "/vartools/SETOOLS{0}.txt",
        "/pbutools/PBUSETOOLS{0}.txt"
    }

    Private _IsVersionInfoAvailable As String
    Private _NewSEVersion As String
    Private _NewToolsVersion As String

    ''' <summary>
    ''' Private, so an instance can only be made with a base URL.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Sub New(baseURL As String)

        _BaseURL = baseURL
        _IsVersionInfoAvailable = False
        _NewSEVersion = ""
        _NewToolsVersion = ""
    End Sub

    Public ReadOnly Property IsVersionInfoAvailable As String
        Get
            Return _IsVersionInfoAvailable
        End Get
    End Property

    Public ReadOnly Property NewSEVersion As String
        Get
            Return _NewSEVersion
        End Get
    End Property

    Public ReadOnly Property NewToolsVersion As String
        Get
            Return _NewToolsVersion
        End Get
    End Property

    ''' <summary>
    ''' Returns True when the downloaded file lists a newer tools version or a newer SE update, and
    ''' False when there is no major, no file or nothing newer. The ByRef strings stay "?" when the
    ''' file has no matching line and become "" when a matching line holds nothing newer.
    ''' </summary>
    Friend Function NewVersionAvailable(ThisToolsVersion As Version,
                                        ThisSolidEdgeVersion As Version,
                                        ByRef NewToolsVersionString As String,
                                        ByRef NewSolidEdgeMPString As String) As Boolean

        Dim VerMajor As Integer = 0
        Dim fileUrl As String
        Dim newToolsVersionAvailable As Boolean
        Dim newSolidEdgeVersionAvailable As Boolean

        ' These are reset before any early return, so the properties never show an earlier check's
        ' result.
        NewToolsVersionString = "?"
        NewSolidEdgeMPString = "?"
        _NewSEVersion = NewSolidEdgeMPString
        _NewToolsVersion = NewToolsVersionString

        ' determine SE major version number
        ' - SE tools version has precedence
        ' - if not issued take installed SE version
        _IsVersionInfoAvailable = False
        ' The tools major wins when it is above 0: tools 225.1 with SE 224 uses 225, while tools
        ' 0.0 with SE 224 uses 224.
        If ThisToolsVersion.Major > 0 Then
            VerMajor = ThisToolsVersion.Major
        End If

        If VerMajor = 0 And ThisSolidEdgeVersion.Major > 0 Then
            VerMajor = ThisSolidEdgeVersion.Major
        End If

        ' Without a usable major, or with InternetHelper.ToolsBaseURL empty, no download is tried
        ' and False is returned.
        If VerMajor <= 0 Or InternetHelper.ToolsBaseURL = "" Then
            Return _IsVersionInfoAvailable
        End If

        ' try to download version file
        Dim localFilePath As String = ""
        ' localFilePath is not reset between patterns, so the first pattern whose download yields
        ' a path ends the loop; a pattern whose URL does not exist is skipped.
        For Each filePattern As String In _UrlSeToolsVersionFilePattern
            fileUrl = String.Format($"{_BaseURL}{filePattern}", VerMajor)

            If InternetHelper.URLExists(fileUrl) Then
                localFilePath = InternetHelper.DownloadFile(fileUrl)
            End If

            If Not String.IsNullOrEmpty(localFilePath) Then
                Exit For
            End If
        Next

        If String.IsNullOrEmpty(localFilePath) Then
            Return _IsVersionInfoAvailable
        End If

        ' version info file exists on the net
        ' check file (if new version information available
        For Each versionFileLine As String In System.IO.File.ReadAllLines(localFilePath)
            ' Only a ';' in the first column marks a comment, while the key checks below ignore
            ' case.
            If versionFileLine.StartsWith(";") Then
                ' ignore comments
                Continue For
            End If

            ' Each matching line overwrites the earlier flag and string, so the last "version"
            ' line in the file decides the tools result.
            If versionFileLine.ToLower.StartsWith("version") Then
                newToolsVersionAvailable =
                    GetNewToolsVersion(versionFileLine, ThisToolsVersion, NewToolsVersionString)
                ' This is set even when the line holds nothing newer, so it means the file had
                ' version data, not that an update exists.
                _IsVersionInfoAvailable = True
            End If

            If versionFileLine.ToLower.StartsWith("solidedge") Then
                newSolidEdgeVersionAvailable =
                    GetNewSolidEdgeVersion(versionFileLine, ThisSolidEdgeVersion, NewSolidEdgeMPString)
                _IsVersionInfoAvailable = True
            End If

        Next

        ' delete downloaded file
        System.IO.File.Delete(localFilePath)
        _NewSEVersion = NewSolidEdgeMPString
        _NewToolsVersion = NewToolsVersionString
        ' True when either the tools or the Solid Edge check found a version newer than the
        ' current one.
        Return newToolsVersionAvailable Or newSolidEdgeVersionAvailable
    End Function

    ''' <summary>
    ''' Uses the text after the first colon: "Version:224.0.5" against current 224.0.3 sets
    ''' "224.0.5" and returns True. A line without a colon leaves the string unchanged and returns
    ''' False.
    ''' </summary>
    Private Function GetNewToolsVersion(versionFileLine As String,
                                                currentVersion As Version,
                                        ByRef newVersionString As String) As Boolean

        Dim fields As String() = versionFileLine.Split(":"c)
        If fields.Count <= 1 Then
            Return False
        End If

        ' Cleared before the comparison, so a line whose version is not newer leaves "" instead of
        ' "?".
        newVersionString = ""

        ' Only a version newer than the current one returns True.
        Dim NewVersion As Version = GetNewerVersion(currentVersion, fields(1))
        If NewVersion.Major > 0 Then
            newVersionString = NewVersion.ToString
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Reports only the build part, as "Update N": current 224.0.3 with "SolidEdge:224.0.5" gives
    ''' "Update 5". A newer version whose Build is 0 or undefined (-1), such as 225.0, returns
    ''' False.
    ''' </summary>
    Private Function GetNewSolidEdgeVersion(versionFileLine As String,
                                                    currentVersion As Version,
                                            ByRef newVersionString As String) As Boolean

        Dim fields As String() = versionFileLine.Split(":"c)
        If fields.Count <= 1 Then
            Return False
        End If

        newVersionString = ""

        Dim NewVersion As Version = GetNewerVersion(currentVersion, fields(1))
        If NewVersion.Major > 0 AndAlso NewVersion.Build > 0 Then
            newVersionString = "Update " + NewVersion.Build.ToString
            Return True
        End If

        Return False
    End Function

    Private Function EvaluateVersionFileLine(versionFileLine As String,
                                             key As String,
                                             currentVersion As Version,
                                     ByRef NewVersion As Version) As Boolean

        Dim fields As String() = Nothing
        Dim newerVersion As Version

        fields = versionFileLine.Split(":"c)
        If fields Is Nothing OrElse fields.Count <= 1 Then
            Return False
        End If

        If currentVersion.Major <= 0 Then
            ' unknown solid edge version
            Return False
        End If

        Dim fieldKey As String
        fieldKey = fields(0)

        If fieldKey.ToLower.StartsWith(key) Then
            newerVersion = GetNewerVersion(currentVersion, fields(1))
            If newerVersion.Major > 0 Then
                NewVersion = newerVersion
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the parsed file version when it is newer than CurrentVersion.
    ''' Otherwise it returns 0.0, whose Major of 0 tells callers there is nothing newer.
    ''' </summary>
    Private Shared Function GetNewerVersion(CurrentVersion As Version,
                                                     NewVersion As String) As Version

        Dim result As New Version

        If CurrentVersion.Major <= 0 Then
            ' unknown solid edge version
            Return result
        End If

        Dim newVersion1 As Version = Nothing
        ' A value that does not parse also falls through to 0.0.
        If Version.TryParse(NewVersion, newVersion1) Then

            ' Return only a newer version number, an equal one is no update
            If CurrentVersion.CompareTo(newVersion1) < 0 Then
                ' For example, current 224.0.3 with file 224.0.5 returns the file version,
                ' while file 224.0.3 or 224.0.2 returns 0.0.
                Return newVersion1
            End If

        End If
        Return result
    End Function

End Class
