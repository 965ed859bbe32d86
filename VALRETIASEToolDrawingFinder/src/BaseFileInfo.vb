''' <summary>
''' Basic file information object used for eg. model files, dependent files (part, assembly, draft file)
''' </summary>
Friend Class BaseFileInfo
    Implements IFileInfo

    ''' <summary>
    ''' File name without the extension.  Eg. "AA-BB-CC_00.asm" results in "AA-BB-CC_00"
    ''' </summary>
    Public ReadOnly Property Name As String Implements IFileInfo.Name
    ''' <summary>
    ''' Full file name with path.  Eg. "C:\temp\AA-BB-CC_00.asm"
    ''' </summary>
    Public ReadOnly Property FullFileName As String Implements IFileInfo.FullFileName
    ''' <summary>
    '''  File name with extension.  Eg. "AA-BB-CC_00.asm"
    ''' </summary>
    Public ReadOnly Property FileName As String Implements IFileInfo.FileName
    ''' <summary>
    ''' File name with extension.  Used for calculation of document number based on file name.
    ''' </summary>
    Public Property OrigFileName As String Implements IFileInfo.OrigFileName

    ''' <summary>
    ''' File extension.  Eg. "AA-BB-CC_00.asm" results in ".asm"
    ''' </summary>
    Public ReadOnly Property Extension As String Implements IFileInfo.Extension
    ''' <summary>
    ''' True if file does exists.
    ''' </summary>
    Public ReadOnly Property FileExists As Boolean Implements IFileInfo.FileExists
    ''' <summary>
    ''' The key is the .NET hash of the case-sensitive full path. Different paths can collide,
    ''' and the value should not be stored beyond the running process.
    ''' </summary>
    Public ReadOnly Property Key As String Implements IFileInfo.Key
        Get
            Return FullFileName.GetHashCode.ToString
        End Get
    End Property

    Public Property DatasetName As String = "" Implements IFileInfo.DatasetName
    Public Property Status As String = "" Implements IFileInfo.Status

    ''' <summary>
    ''' True if the file is actually opened by a document object in SEInstance.
    ''' </summary>
    Public Property IsOpened As Boolean = False Implements IFileInfo.IsOpened
    Public Property IsCheckedOut As Boolean = False Implements IFileInfo.IsCheckedOut
    Public Property IsCheckedOutOther As Boolean = False Implements IFileInfo.IsCheckedOutOther
    Public Property CheckedOutByUser As String = "" Implements IFileInfo.CheckedOutByUser
    Private _LastSaveDate As Date
    ''' <summary>
    ''' Time at which the Teamcenter server should have the latest version of the file.  Only used if the database access is done outside SE.
    ''' </summary>
    Private _TCTimeSeconds As Integer

    ''' <summary>
    ''' Name and OrigFileName stay Nothing. Because FileExists is False, IsOutOfDate always
    ''' returns False for this object.
    ''' </summary>
    Sub New()
        'Basic constructor for dummy file.
        _FullFileName = ""
        _FileName = ""
        _Extension = ""
        _FileExists = False
    End Sub

    Sub New(FullFileName As String)
        _FullFileName = FullFileName
        ' For a missing file, _LastSaveDate stays Date.MinValue.
        _FileExists = IO.File.Exists(FullFileName)
        FillFileStrings()
        If _FileExists Then
            _LastSaveDate = IO.File.GetLastWriteTime(FullFileName)
        End If
    End Sub

    ''' <summary>
    ''' First fast sort version of determining an update is neccessary.
    ''' </summary>
    ''' <param name="fullFileName">File path and file name</param>
    ''' <param name="tcTime">Time in seconds according to the database time</param>
    Sub New(fullFileName As String, tcTime As Integer)
        ' A tcTime of 0 or less means there is no database time, so comparisons fall back to
        ' file write times.
        Me.New(fullFileName)
        Me._TCTimeSeconds = tcTime
    End Sub


    ''' <summary>
    ''' First fast sort version of determining an update is neccessary
    ''' </summary>
    ''' <param name="FilePath"></param>
    ''' <param name="Filename"></param>
    ''' <param name="TCTime">Time in seconds according to the database time</param>
    Sub New(FilePath As String, Filename As String, TCTime As Integer)
        Me.New(IO.Path.Combine(FilePath, Filename), TCTime)
    End Sub

    ''' <summary>
    ''' Only existence and the times are refreshed, and the name strings are kept. If the file
    ''' is now missing, the previous _LastSaveDate is kept.
    ''' </summary>
    Public Sub Refresh(TCTime As Integer)
        _FileExists = IO.File.Exists(FullFileName)
        If _FileExists Then
            _LastSaveDate = IO.File.GetLastWriteTime(FullFileName)
        End If
        Me._TCTimeSeconds = TCTime
    End Sub

    ''' <summary>
    ''' True when this file is newer than compareFile by more than thresholdSeconds. A missing
    ''' file or a Nothing compareFile gives False.
    ''' </summary>
    Public Function IsOutOfDate(compareFile As BaseFileInfo, mode As BaseModelInfo.EManagedMode, thresholdSeconds As Integer) As Boolean
        'Check if file time is newer than database allocated file time +/- thresholdSeconds
        If compareFile Is Nothing Then
            Return False
        ElseIf Me.FileExists = False Or compareFile.FileExists = False Then
            Return False
        ElseIf compareFile._TCTimeSeconds > 0 And
               Me._TCTimeSeconds > 0 Then
            'Fast sort with TC or other time.
            Dim CompareValue As Integer = compareFile._TCTimeSeconds + thresholdSeconds
            ' Example: draft at 1000, threshold 10. A model at 1011 is out of date, while a
            ' model at 1010 is not.
            Return Me._TCTimeSeconds.CompareTo(CompareValue) > 0
        Else
            ' Example: draft written 12:00:00, threshold 10. A model written 12:00:11 is out
            ' of date, while one written 12:00:10 is not.
            Dim CompareValue As Date = compareFile._LastSaveDate.AddSeconds(thresholdSeconds)
            Return Me._LastSaveDate.CompareTo(CompareValue) > 0
        End If
    End Function


    Public Overrides Function ToString() As String
        Return String.Format("FInfo: {0}", FileName)
    End Function

    Private Sub FillFileStrings()
        _FileName = IO.Path.GetFileName(FullFileName)
        _OrigFileName = FileName
        _Extension = IO.Path.GetExtension(FullFileName)
        ' Only the last extension is removed, so "a.b.asm" gives "a.b". A file without an
        ' extension keeps its whole name.
        _Name = FileName.Substring(0, FileName.Length - Extension.Length)
    End Sub

End Class
