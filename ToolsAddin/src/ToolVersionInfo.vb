' Checks a web server for newer releases of the tools and of the CAD application by downloading a
' small colon-separated text file named after the current major version. NewVersionAvailable
' builds candidate URLs from the constructor's base URL and the file-name patterns, downloads the
' first that exists, then passes each version or solidedge line to a parser that compares it with
' the running version through GetNewerVersion. Results come back through the ByRef strings and the
' Boolean return.
Imports System.IO
Imports VALRETIA_Framework

Friend Class ToolVersionInfo
    'Added possible new path: /pbutools
    Private _BaseURL As String = ""
    ''' <summary>
    ''' Tried in order, with {0} taking the major number; with major 9 the first candidate is the
    ''' base URL followed by /vartools/SETOOLS9.txt.
    ''' </summary>
    Private _UrlSeToolsVersionFilePattern() As String = {"/vartools/SETOOLS{0}.txt", "/pbutools/PBUSETOOLS{0}.txt"}
   
    Private Sub New()
        'ne pas utiliser
    End Sub

    Public Sub New(baseURL As String)
        _BaseURL = baseURL
        _IsVersionInfoAvailable = False
        _NewSEVersion = ""
        _NewToolsVersion = ""
    End Sub


    Private _IsVersionInfoAvailable As String

    ''' <summary>
    ''' Retourne vrai si des informations ont été récupéré
    ''' à la dernière exécution de la fonction NewVersionAvailable
    ''' </summary>
    Public ReadOnly Property IsVersionInfoAvailable() As String
        Get
            Return _IsVersionInfoAvailable
        End Get
    End Property

    Private _NewSEVersion As String

    Public ReadOnly Property NewSEVersion() As String
        Get
            Return _NewSEVersion
        End Get
    End Property

    Private _NewToolsVersion As String

    Public ReadOnly Property NewToolsVersion() As String
        Get
            Return _NewToolsVersion
        End Get
    End Property


    ''' <summary>
    ''' Both version arguments must be non-Nothing because their Major is read directly. Outputs
    ''' start as "?", and a parser that reaches a line containing a colon resets its output to an
    ''' empty string before comparing.
    ''' </summary>
    Friend Function NewVersionAvailable(ByVal ThisToolsVersion As System.Version, ByVal ThisSolidEdgeVersion As System.Version,
                                        ByRef NewToolsVersionString As String, ByRef NewSolidEdgeMPString As String) As Boolean
        Dim intVERSIONOFFICIALTOOLS As Integer = 0
        Dim strFilename As String = ""

        Dim bolToolsHasChanged As Boolean = False
        Dim bolSolidEdgeHasChanged As Boolean = False

        NewToolsVersionString = "?"
        NewSolidEdgeMPString = "?"
        _NewSEVersion = NewSolidEdgeMPString
        _NewToolsVersion = NewToolsVersionString
        _IsVersionInfoAvailable = False


        If ThisToolsVersion.Major > 0 Then
            intVERSIONOFFICIALTOOLS = ThisToolsVersion.Major
        End If

        If intVERSIONOFFICIALTOOLS = 0 And ThisSolidEdgeVersion.Major > 0 Then
            intVERSIONOFFICIALTOOLS = ThisSolidEdgeVersion.Major
        End If

        If intVERSIONOFFICIALTOOLS <= 0 Or InternetHelper.ToolsBaseURL = "" Then
            Return _IsVersionInfoAvailable
        End If

        strFilename = ""

        For Each patternRemoteVersionFile As String In _UrlSeToolsVersionFilePattern
            Dim strFullUrl As String = String.Format(String.Format("{0}{1}", _BaseURL, patternRemoteVersionFile), intVERSIONOFFICIALTOOLS)

            ' A URL that exists but whose download returns no file name lets the loop try the next
            ' pattern.
            If InternetHelper.URLExists(strFullUrl) Then
                strFilename = InternetHelper.DownloadFile(strFullUrl)
            End If

            If Not String.IsNullOrEmpty(strFilename) Then
                Exit For
            End If
        Next


        If String.IsNullOrEmpty(strFilename) Then
            Return _IsVersionInfoAvailable
        End If

        ' Each matching line reassigns its flag and output, so when several version lines appear
        ' the last one decides.
        For Each buff As String In File.ReadAllLines(strFilename)

            If buff.StartsWith(";") Then Continue For    'comment line

            'Lines examples:
            'version:9.15.0.120
            'solidedge:203.0.2.9

            'solidedge:203.0.2.10
            'version:9.15.0.130

            If buff.ToLower.StartsWith("version") Then
                bolToolsHasChanged = GetNewToolsVersion(buff, ThisToolsVersion, NewToolsVersionString)
                _IsVersionInfoAvailable = True
            End If
            If buff.ToLower.StartsWith("solidedge") Then
                bolSolidEdgeHasChanged = GetNewSolidEdgeVersion(buff, ThisSolidEdgeVersion, NewSolidEdgeMPString)
                _IsVersionInfoAvailable = True
            End If
        Next

        File.Delete(strFilename)

        Return bolToolsHasChanged Or bolSolidEdgeHasChanged
    End Function

    Private Function GetNewToolsVersion(versionFileLine As String, currentVersion As System.Version, ByRef newVersionString As String) As Boolean
        Dim arr As String() = versionFileLine.Split(":")
        If arr.Count <= 1 Then
            Return False
        End If
        newVersionString = ""
        Dim newVersion As System.Version = GetNewerVersion(currentVersion, arr(1))

        If newVersion.Major > 0 Then
            newVersionString = newVersion.ToString
            Return True
        Else
            Return False
        End If
    End Function


    Private Function GetNewSolidEdgeVersion(versionFileLine As String, currentVersion As System.Version, ByRef newVersionString As String) As Boolean
        Dim arr As String() = versionFileLine.Split(":")
        If arr.Count <= 1 Then
            Return False
        End If
        newVersionString = ""

        Dim newVersion As System.Version = GetNewerVersion(currentVersion, arr(1))

        'read new build version
        If newVersion.Major > 0 AndAlso newVersion.Build > 0 Then
            newVersionString = "Update " + newVersion.Build.ToString
            Return True
        Else
            Return False
        End If

    End Function

    Private Function EvaluateVersionFileLine(versionFileLine As String, key As String, currentVersion As System.Version, ByRef NewVersion As System.Version) As Boolean
        Dim ReadVersion As System.Version
        Dim arr As String() = Nothing

        arr = versionFileLine.Split(":")

        If arr Is Nothing Then Return False
        If arr.Count <= 1 Then Return False


        If currentVersion.Major <= 0 Then Return False

        ' key is compared with the lowercased field, so it must be lower case; NewVersion is
        ' assigned only when True is returned.
        If arr(0).ToLower.StartsWith(key) Then
            ReadVersion = GetNewerVersion(currentVersion, arr(1))
            If ReadVersion.Major > 0 Then
                NewVersion = ReadVersion
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' An empty Version (0.0) means "not newer": the current major is 0, the string does not parse,
    ''' or the remote version is the same or older.
    ''' </summary>
    Private Shared Function GetNewerVersion(CurrentVersion As System.Version, NewVersion As String) As System.Version
        Dim newMPVersion As System.Version = Nothing
        ' A result of 0.0 means not newer; CompareTo ranks missing components below zero, so 9.15
        ' is older than 9.15.0.
        If CurrentVersion.Major > 0 Then
            System.Version.TryParse(NewVersion, newMPVersion)
            If Not newMPVersion Is Nothing Then
                If CurrentVersion.CompareTo(newMPVersion) < 0 Then
                    Return newMPVersion
                End If
            End If
        End If
        Return New System.Version
    End Function

End Class
