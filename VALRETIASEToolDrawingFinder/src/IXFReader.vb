' Reads an XML sidecar file describing one document and exposes its contents as typed values: file
' spec, check-out state, item and revision ids, and release statuses. Construction with a file
' name runs ReadInfo once, which fills every field, and the properties afterwards only return
' those cached values. FileSpecInfo and CheckInfo are built from child elements of the root's
' FileInfo node. Team data under ImanInfo is optional; without it the ids stay Nothing and both
' status lists stay empty.
Imports System.IO

Class IXFReader
    ''' <summary>
    ''' Value snapshot of the FileSpec element; an attribute that is missing converts to Nothing
    ''' rather than failing.
    ''' </summary>
    Structure FileSpecInfo
        Private _FullFileName As Object
        Private _FilePath As String
        Private _FileName As String
        Private _OrgFileName As String
        Private _ImanFileUID As String
        Private _GeoChanged As String
        Private _TimeInSeconds As Integer
        Private _TCTimeInSeconds As Integer

        Sub New(fileSpec As XElement)
            ' The element text is the full path; directory and file name are split from it with
            ' Path, so "C:\a\b.par" gives FilePath "C:\a" and FileName "b.par".
            FullFileName = fileSpec.Value
            Me._FilePath = IO.Path.GetDirectoryName(CStr(_FullFileName))
            Me._FileName = IO.Path.GetFileName(CStr(_FullFileName))
            Me._OrgFileName = fileSpec.Attribute("OrgName")
            ' A missing or empty OrgName falls back to the plain file name.
            If String.IsNullOrEmpty(OrgFileName) Then Me._OrgFileName = FileName
            Me._ImanFileUID = fileSpec.Attribute("IManFileUID")
            Me._GeoChanged = fileSpec.Attribute("GeometricVersionChagned")
            Dim t As String = fileSpec.Attribute("Time")
            Dim timeseconds As Integer = TimeInSeconds
            ' TryParse sets its output to 0 on failure, so a missing or non-numeric Time ends as
            ' 0, not as the earlier value: "120" gives 120, "abc" gives 0.
            Int32.TryParse(t, timeseconds)
            Me._TimeInSeconds = timeseconds
            t = fileSpec.Attribute("TCTime")
            timeseconds = TCTimeInSeconds
            Int32.TryParse(t, timeseconds)
            Me._TCTimeInSeconds = timeseconds
        End Sub

        Public Property FullFileName As Object
            Get
                Return _FullFileName
            End Get
            Set
                _FullFileName = Value
            End Set
        End Property
        Public ReadOnly Property FilePath As String
            Get
                Return _FilePath
            End Get
        End Property
        Public ReadOnly Property FileName As String
            Get
                Return _FileName
            End Get
        End Property
        Public ReadOnly Property OrgFileName As String
            Get
                Return _OrgFileName
            End Get
        End Property
        Public ReadOnly Property ImanFileUID As String
            Get
                Return _ImanFileUID
            End Get
        End Property
        Public ReadOnly Property GeoChanged As String
            Get
                Return _GeoChanged
            End Get
        End Property
        Public ReadOnly Property TimeInSeconds As Integer
            Get
                Return _TimeInSeconds
            End Get
        End Property
        Public ReadOnly Property TCTimeInSeconds As Integer
            Get
                Return _TCTimeInSeconds
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Check-out state; passing Nothing leaves every field at its default (False or Nothing).
    ''' </summary>
    Structure CheckInfo
        Public ReadOnly User As String
        Public ReadOnly [Implicit] As Boolean
        Public ReadOnly PersonName As String
        Public ReadOnly IsCheckedOut As Boolean
        Public ReadOnly IsCheckedOutByOther As Boolean

        Public Sub New(CheckInfo As XElement)
            If CheckInfo Is Nothing Then Return

            ' The comparison is exact and case-sensitive, so only the text "yes" counts as checked
            ' out.
            Me.IsCheckedOut = (CheckInfo.Value = "yes")
            Me.User = CheckInfo.Attribute("User")?.Value
            Me.PersonName = CheckInfo.Attribute("PersonName")?.Value
            Me.Implicit = (CheckInfo.Attribute("Implicit")?.Value = "yes")
            ' A document not checked out here but carrying a user name is treated as checked out
            ' by someone else.
            If Not IsCheckedOut And Not String.IsNullOrEmpty(User) Then
                Me.IsCheckedOutByOther = True
            End If

        End Sub
    End Structure

    ''' <summary>
    ''' Hidden so that instances can only be made from a file name, which always runs ReadInfo.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Sub New(fileName As String)
        ReadInfo(fileName)
    End Sub

    Private _IXFVersion As String

    Public ReadOnly Property IXFVersion As String
        Get
            Return _IXFVersion
        End Get
    End Property

    Private _IXFFileName As String
    Private _XDoc As XDocument

    Private _ImanInfo As XElement
    Private _RevisionReleaseStatusNames As New List(Of String)
    Private _RevisionReleaseStatusRealNames As New List(Of String)


    Private _FileInfo As FileSpecInfo
    Private _CheckOutIn As CheckInfo
    Private _ItemId As String
    Private _RevisionId As String

    Public ReadOnly Property FileInfo As FileSpecInfo
        Get
            Return _FileInfo
        End Get
    End Property
    Public ReadOnly Property CheckOutIn As CheckInfo
        Get
            Return _CheckOutIn
        End Get
    End Property
    Public ReadOnly Property ItemId As String
        Get
            Return _ItemId
        End Get
    End Property
    Public ReadOnly Property RevisionId As String
        Get
            Return _RevisionId
        End Get
    End Property

    ''' <summary>
    ''' Returns the internal list itself, so changes made by a caller also change what
    ''' RevisionStatus reports.
    ''' </summary>
    Public ReadOnly Property RevisionStatusList As List(Of String)
        Get
            Return _RevisionReleaseStatusNames
        End Get
    End Property
    ''' <summary>
    ''' Joins the statuses with ";" in file order: ["A","B"] gives "A;B", one entry gives just that
    ''' entry, and none gives "".
    ''' </summary>
    Public ReadOnly Property RevisionStatus As String
        Get
            Dim ret As String = ""
            If _RevisionReleaseStatusNames.Count > 0 Then
                ret = _RevisionReleaseStatusNames(0)
                If _RevisionReleaseStatusNames.Count > 1 Then
                    For i As Integer = 1 To _RevisionReleaseStatusNames.Count - 1
                        ret &= ";" & _RevisionReleaseStatusNames(i)
                    Next
                End If
            End If
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Kept index-aligned with RevisionStatusList, since ReadInfo adds to both lists from the same
    ''' element.
    ''' </summary>
    Public ReadOnly Property RevisionStatusListRealNames As List(Of String)
        Get
            Return _RevisionReleaseStatusRealNames
        End Get
    End Property
    Public ReadOnly Property RevisionStatusRealName As String
        Get
            Dim ret As String = ""
            If _RevisionReleaseStatusRealNames.Count > 0 Then
                ret = _RevisionReleaseStatusRealNames(0)
                If _RevisionReleaseStatusRealNames.Count > 1 Then
                    For i As Integer = 1 To _RevisionReleaseStatusRealNames.Count - 1
                        ret &= ";" & _RevisionReleaseStatusRealNames(i)
                    Next
                End If
            End If
            Return ret
        End Get
    End Property

    Private Const _IXFFileInfoNode As String = "FileInfo"
    Private Const _IXFFileNode As String = "FileSpec"
    Private Const _IXFCheckOutNode As String = "CheckedOutInConnection"
    Private Const _IXFImanNode As String = "ImanInfo"
    Private Const _IXFComponents As String = "Components"
    Private Const _IXFRelations As String = "Relations"
    Private Const _IXFRevRule As String = "RevisionRule"

    ''' <summary>
    ''' After a missing file, the stored name is "", so the text shows an empty file name and
    ''' version.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"IXF of {IO.Path.GetFileName(_IXFFileName)}, Version = {_IXFVersion}"
    End Function
    ''' <summary>
    ''' Adds tcSeconds to the Unix epoch in UTC, shifts by hourOffset hours and converts to machine
    ''' local time; for example, 3600 seconds with offset 1 gives two hours past the epoch in UTC
    ''' before conversion. The Kind stays Utc through AddHours, which is what lets ToLocalTime
    ''' convert.
    ''' </summary>
    Public Function SecondsToDate(tcSeconds As Integer, hourOffset As Double) As Date
        Dim baseDate As New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        Dim span As TimeSpan = TimeSpan.FromSeconds(tcSeconds)
        Dim utc As Date = baseDate + span
        utc = utc.AddHours(hourOffset)
        Return utc.ToLocalTime
    End Function
    ''' <summary>
    ''' Returns "" when the child element or the whole team-data section is absent.
    ''' </summary>
    Public Function GetImanInfo(name As String) As String
        ' Only the first child with that name is used, and Value joins the text of all its
        ' descendants.
        Dim e = _ImanInfo?.Element(name)
        If e Is Nothing Then Return ""
        Return e.Value
    End Function

    Private Sub ReadInfo(sourceFile As String)
        _IXFFileName = sourceFile
        ' The extension check is case-sensitive, so any name not ending exactly in ".xml" gets
        ' ".xml" appended, e.g. "part.par" is read from "part.par.xml".
        If IO.Path.GetExtension(sourceFile) <> ".xml" Then
            _IXFFileName = sourceFile & ".xml"
        End If
        If Not File.Exists(_IXFFileName) Then
            ' With no file, the reader keeps default values: an empty FileInfo, no version, no ids
            ' and empty lists.
            _IXFFileName = ""
            Return
        End If
        _XDoc = XDocument.Load(_IXFFileName)
        _IXFVersion = _XDoc.Root.Attribute("Version")
        Dim FileInfo As XElement = _XDoc.Root.Element(_IXFFileInfoNode)
        Dim FileSpec = FileInfo.Element(_IXFFileNode)
        _FileInfo = New FileSpecInfo(FileSpec)
        _CheckOutIn = New CheckInfo(FileInfo.Element(_IXFCheckOutNode))
        _ImanInfo = FileInfo.Element(_IXFImanNode)
        ' Without team data, ItemId and RevisionId stay Nothing rather than "", and no statuses
        ' are read.
        If _ImanInfo Is Nothing Then Return

        _ItemId = GetImanInfo("ItemID")
        _RevisionId = GetImanInfo("RevID")
        ' Each ItemRevReleaseStatusList element contributes one display name and one real name,
        ' keeping the two lists the same length.
        For Each s As XElement In _ImanInfo.Elements("ItemRevReleaseStatusList")
            _RevisionReleaseStatusNames.Add(s.Element("ReleaseStatus").Value)
            _RevisionReleaseStatusRealNames.Add(s.Element("ReleaseStatus_realname").Value)
        Next

    End Sub
End Class
