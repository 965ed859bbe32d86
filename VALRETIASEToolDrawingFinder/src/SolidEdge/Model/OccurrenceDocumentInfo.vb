' Holds what is known about one document reached while walking a Solid Edge assembly: its path and
' name, a key that tells documents apart, family and weldment flags, stock-report flags, and
' occurrence and quantity totals. Constructors cover the top-level assembly, part or sheet-metal
' document, and each Occurrence or SubOccurrence met during the walk. The occurrence constructors
' get the path through GetFullFileName and take a key the caller computed, for example with
' GetFileKey. A parent instance calls UpdateStatistics once per processed child to count unique
' and total children, and ResetStatistics clears those counters.
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports System.IO
Imports SolidEdgeFramework_VALRETIA

Namespace SolidEdge.Model
    Friend Class OccurrenceDocumentInfo
        'used by both Top level and sub-level occurrence parsing
        Protected Friend _UniqueAsmOccCount As Integer = 0
        Protected Friend _UniqueLeafOccCount As Integer = 0
        Protected Friend _TotalAsmOccCount As Integer = 0
        Protected Friend _TotalLeafOccCount As Integer = 0
        Private _ChildrenCount As Integer
        ''' <summary>
        ''' Holds the keys already counted by UpdateStatistics. Because it is a List, each Contains
        ''' check is a linear scan.
        ''' </summary>
        Private _SubDocNames As New List(Of String)    'used to track unique document names
        'Flags to control drawing document collection
        Public Shared Property CollectSEOccDocuments As Boolean = False
        ''' <summary>
        ''' Only the Occurrence constructor reads this flag, where it must be on together with
        ''' CollectSEOccDocuments before a part's HardwareFile flag is read.
        ''' </summary>
        Public Shared Property FollowOccurrences As Boolean = False

        'Common members - applicable to both Top and Sub level occurrences
        Public Property IsValid As Boolean
        Public Property OccError As String = ""
        Public Property FullFileName As String
        Public Property FileName As String
        Public Property FamilyMember As String
        Public Property FileKey As String        'key used to check uniqueness
        Public Property TotalOccCount As Integer
        Public Property TotalQuantityCount As Integer
        Public Property TotalQuantityValue As Double
        Public Property QuantityDescription As String = ""
        Public Property IsAssembly As Boolean
        Public Property IsAssemblyFamily As Boolean
        Public Property IsWeldment As Boolean
        Public Property IsNonGraphic As Boolean
        Public Property IsInternal As Boolean
        Public Property HasNonGraphicQuantity As Boolean
        ''' <summary>
        ''' Set only by the occurrence constructors from the Level argument; the top-level
        ''' constructors leave it at 0.
        ''' </summary>
        Public Property AsmLevelFirstFound As Integer

        'New properties added for Stock Report
        Public Property IsHardwarePart As Boolean = False
        Public Property IsStructureElement As Boolean = False
        Public Property IsStructuralFrameElement As Boolean = False
        Public Property IsTubeElement As Boolean = False
        Public Property IsPipeFittingElement As Boolean = False
        Public Property IsPipeSegmentElement As Boolean = False

        'Solid Edge Document access to be used to get other computed properties
        Public Property SEDocument As SolidEdgeDocument

        'Constructors
        Public Sub New()
            IsValid = False
            IsAssembly = False
            IsNonGraphic = False
            HasNonGraphicQuantity = False
            IsWeldment = False
            _ChildrenCount = 0
            IsAssemblyFamily = False
            FamilyMember = ""
        End Sub

        ''' <summary>
        ''' The top assembly counts as one occurrence of quantity one. For a family member, the
        ''' suffix is stripped from the path and re-appended to the key: a full name
        ''' "Frame.asm!Short" gives FullFileName "Frame.asm", FamilyMember "Short" and FileKey
        ''' "Frame.asm!Short".
        ''' </summary>
        Public Sub New(TopAsm As AssemblyDocument)
            Me.New()
            IsAssembly = True
            IsWeldment = TopAsm.WeldmentAssembly
            TotalOccCount = 1
            TotalQuantityCount = 1
            TotalQuantityValue = 1
            FullFileName = FileNameWithoutMemberName(TopAsm.FullName)
            FileName = Path.GetFileName(FullFileName)
            FileKey = FullFileName
            If TopAsm.IsFileFamilyByDocument Then
                FamilyMember = MemberName(TopAsm.DisplayName)
                IsAssemblyFamily = True
                FileKey = String.Format("{0}!{1}", FullFileName, FamilyMember)
            End If
            ' The child count comes from the document's own Occurrences collection.
            _ChildrenCount = TopAsm.Occurrences.Count
            IsValid = True
            If CollectSEOccDocuments Then
                SEDocument = TopAsm
            End If
        End Sub
        ''' <summary>
        ''' Parts use their full name unchanged as both path and key, with no family-member
        ''' handling.
        ''' </summary>
        Public Sub New(TopPart As PartDocument)
            Me.New()
            TotalOccCount = 1
            TotalQuantityCount = 1
            TotalQuantityValue = 1
            IsValid = True
            FullFileName = TopPart.FullName
            FileName = Path.GetFileName(FullFileName)
            FileKey = FullFileName
            If CollectSEOccDocuments Then
                SEDocument = TopPart
            End If

        End Sub
        Public Sub New(TopPart As SheetMetalDocument)
            Me.New()
            TotalOccCount = 1
            TotalQuantityCount = 1
            TotalQuantityValue = 1
            IsValid = True
            FullFileName = TopPart.FullName
            FileName = Path.GetFileName(FullFileName)
            FileKey = FullFileName
            If CollectSEOccDocuments Then
                SEDocument = TopPart
            End If
        End Sub

        ''' <summary>
        ''' Unlike the top-level constructors, totals start at zero here. Any exception outside the
        ''' inner Try blocks marks the instance invalid with its message in OccError instead of
        ''' propagating, and UpdateStatistics later ignores such an instance.
        ''' </summary>
        Public Sub New(ThisOcc As Occurrence, Level As Integer, occFileKey As String, seVersion As Integer)
            Me.New()
            Try
                AsmLevelFirstFound = Level
                IsAssembly = ThisOcc.Subassembly
                ' FileName is filled through the ByRef argument. For an internal component,
                ' FullFileName stays empty and FileName holds the component name.
                FullFileName = GetFullFileName(ThisOcc, seVersion, FileName)
                FileKey = occFileKey
                ' If reading SubOccurrences throws, the fallback counts the occurrence document's
                ' own Occurrences instead.
                Try
                    If IsAssembly AndAlso ThisOcc.SubOccurrences IsNot Nothing Then
                        _ChildrenCount = ThisOcc.SubOccurrences.Count
                    End If
                Catch ex As Exception
                    If IsAssembly Then
                        Dim OccDoc As AssemblyDocument = TryCast(ThisOcc.OccurrenceDocument, AssemblyDocument)
                        _ChildrenCount = OccDoc.Occurrences.Count
                    End If
                End Try
                ' IsInternalComponent is read only for version 221 and above; below that
                ' IsInternal stays False, so the document-related block further down always runs.
                If seVersion >= 221 Then
                    IsInternal = ThisOcc.IsInternalComponent
                End If
                TotalQuantityValue = 0

                IsNonGraphic = ThisOcc.IsNongraphic
                HasNonGraphicQuantity = ThisOcc.HasNongraphicQuantity
                TotalOccCount = 0
                TotalQuantityCount = 0

                ' Comparison binds tighter than And, so this is HasBodyOverride combined with an
                ' empty path. The path is empty when the body-override file name could not be
                ' read, or when the occurrence is an internal component.
                IsStructureElement = ThisOcc.HasBodyOverride And FullFileName = ""

                IsStructuralFrameElement = ThisOcc.IsStructuralFrameItem

                IsTubeElement = ThisOcc.IsTube()
                IsPipeFittingElement = ThisOcc.IsPipeFitting
                IsPipeSegmentElement = ThisOcc.IsPipeSegment

                IsHardwarePart = False
                ' Failures here are swallowed so that an occurrence that cannot be inspected still
                ' yields a valid entry, with the remaining flags at their defaults.
                Try
                    If Not IsInternal Then
                        If CollectSEOccDocuments Then
                            SEDocument = ThisOcc.OccurrenceDocument
                        End If
                        If IsAssembly Then
                            ' TryCast yields Nothing when the occurrence document is not an
                            ' assembly, and in that case the family and weldment flags are
                            ' skipped.
                            Dim OccAsm As AssemblyDocument = TryCast(ThisOcc.OccurrenceDocument, AssemblyDocument)
                            If OccAsm IsNot Nothing Then
                                If OccAsm.IsFileFamilyByDocument Then
                                    FamilyMember = MemberName(OccAsm.DisplayName)
                                    IsAssemblyFamily = True
                                    ' This uses the same key format as the top-level constructor,
                                    ' so each family member is counted as its own document.
                                    FileKey = String.Format("{0}!{1}", FullFileName, FamilyMember)
                                End If
                                IsWeldment = OccAsm.WeldmentAssembly
                            End If
                        Else  'this is a part
                            ' The hardware flag is read from the stored SEDocument, so it needs a
                            ' known path, document collection and FollowOccurrences all switched
                            ' on. Both part and sheet-metal documents are checked.
                            If FullFileName <> "" And CollectSEOccDocuments And FollowOccurrences Then
                                Dim part As PartDocument = TryCast(SEDocument, PartDocument)
                                If part IsNot Nothing Then
                                    IsHardwarePart = part.HardwareFile
                                Else
                                    Dim sm As SheetMetalDocument = TryCast(SEDocument, SheetMetalDocument)
                                    If sm IsNot Nothing Then
                                        IsHardwarePart = sm.HardwareFile
                                    End If
                                End If
                            End If
                        End If
                    End If

                Catch

                End Try

                IsValid = True
            Catch ex As Exception
                IsValid = False
                OccError = ex.Message
            End Try

        End Sub

        ''' <summary>
        ''' Mirrors the Occurrence constructor, but the graphics and stock flags come from
        ''' ThisAsOccurrence. The hardware flag here depends only on CollectSEOccDocuments.
        ''' </summary>
        Public Sub New(thisOcc As SubOccurrence, Level As Integer, occFileKey As String, seVersion As Integer)
            Me.New()
            Try

                AsmLevelFirstFound = Level
                IsAssembly = thisOcc.Subassembly
                FullFileName = GetFullFileName(thisOcc, seVersion, FileName)
                FileKey = occFileKey
                Try
                    If IsAssembly AndAlso thisOcc.SubOccurrences IsNot Nothing Then
                        _ChildrenCount = thisOcc.SubOccurrences.Count
                    End If

                Catch
                    If IsAssembly Then
                        Dim OccDoc As AssemblyDocument = TryCast(thisOcc.SubOccurrenceDocument, AssemblyDocument)
                        _ChildrenCount = OccDoc.Occurrences.Count
                    End If
                End Try
                If seVersion >= 221 Then
                    IsInternal = thisOcc.IsInternalComponent
                End If
                TotalQuantityValue = 0

                IsNonGraphic = thisOcc.ThisAsOccurrence.IsNongraphic
                HasNonGraphicQuantity = thisOcc.ThisAsOccurrence.HasNongraphicQuantity
                TotalOccCount = 0
                TotalQuantityCount = 0

                IsStructureElement = thisOcc.HasBodyOverride And FullFileName = ""

                IsStructuralFrameElement = thisOcc.ThisAsOccurrence.IsStructuralFrameItem

                IsTubeElement = thisOcc.ThisAsOccurrence.IsTube()
                IsPipeFittingElement = thisOcc.ThisAsOccurrence.IsPipeFitting
                IsPipeSegmentElement = thisOcc.ThisAsOccurrence.IsPipeSegment

                IsHardwarePart = False
                Try
                    If Not IsInternal Then
                        If CollectSEOccDocuments Then
                            SEDocument = thisOcc.SubOccurrenceDocument
                        End If
                        If IsAssembly Then
                            ' DirectCast throws if the document is not an assembly. The
                            ' surrounding Catch absorbs that exception, leaving the family and
                            ' weldment flags at their defaults.
                            Dim OccAsm As AssemblyDocument = DirectCast(thisOcc.SubOccurrenceDocument, AssemblyDocument)
                            If OccAsm.IsFileFamilyByDocument Then
                                FamilyMember = MemberName(OccAsm.DisplayName)
                                IsAssemblyFamily = True
                                FileKey = String.Format("{0}!{1}", FullFileName, FamilyMember)
                            End If
                            IsWeldment = OccAsm.WeldmentAssembly
                        Else
                            If CollectSEOccDocuments Then
                                Dim part As PartDocument = TryCast(SEDocument, PartDocument)
                                If part IsNot Nothing Then
                                    IsHardwarePart = part.HardwareFile
                                Else
                                    Dim sm As SheetMetalDocument = TryCast(SEDocument, SheetMetalDocument)
                                    IsHardwarePart = sm.HardwareFile
                                End If
                            End If
                        End If
                    End If
                Catch
                    'Likely error during access to ThisPartDoc.HardwareFile - which is caused bay library part?
                End Try

                IsValid = True
            Catch ex As Exception
                IsValid = False
                OccError = ex.Message
            End Try

        End Sub

        Public ReadOnly Property UniqueAsmOccCount As Integer
            Get
                Return _UniqueAsmOccCount
            End Get
        End Property

        Public ReadOnly Property UniqueLeafOccCount As Integer
            Get
                Return _UniqueLeafOccCount
            End Get
        End Property

        Public ReadOnly Property TotalAsmOccCount() As Integer
            Get
                Return _TotalAsmOccCount
            End Get
        End Property

        Public ReadOnly Property TotalLeafOccCount() As Integer
            Get
                Return _TotalLeafOccCount
            End Get
        End Property

        Public ReadOnly Property ChildrenCount As Integer
            Get
                Return _ChildrenCount
            End Get
        End Property

        Public ReadOnly Property SubDocNames() As List(Of String)
            Get
                Return _SubDocNames
            End Get
        End Property

        ''' <summary>
        ''' With IsNonGraphic and HasNonGraphicQuantity set, a TotalQuantityValue of 2.5, a
        ''' QuantityDescription of "m" and a TotalOccCount of 3 give "OccDoc: Bolt.par, Total
        ''' Quantity=2.5m (3)". Without a quantity, only the description is shown.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim QtyStr As String
            If IsNonGraphic Then
                If HasNonGraphicQuantity Then
                    QtyStr = String.Format("Total Quantity={0}{1} ({2})", TotalQuantityValue, QuantityDescription, TotalOccCount)
                Else
                    QtyStr = String.Format("Non Graphic Quantity={0}", QuantityDescription)
                End If
            Else
                If IsInternal Then
                    QtyStr = String.Format("Internal, Total Count={0}", TotalOccCount)
                Else
                    QtyStr = String.Format("Total Count={0}", TotalOccCount)
                End If
            End If
            ToString = String.Format("OccDoc: {0}, {1}", FileName, QtyStr)
        End Function

        ''' <summary>
        ''' Only the four counters are cleared. SubDocNames keeps its keys, so children seen before
        ''' a reset still count as repeats afterwards.
        ''' </summary>
        Public Sub ResetStatistics()

            'reset running total counters
            _UniqueAsmOccCount = 0
            _UniqueLeafOccCount = 0
            _TotalAsmOccCount = 0
            _TotalLeafOccCount = 0

        End Sub

        ''' <summary>
        ''' Invalid children are ignored. A key already in SubDocNames raises only the total for its
        ''' kind, while a new key is recorded and raises both the unique and total counts. For
        ''' children with keys A, A and B, where A is an assembly and B is a part, the result is
        ''' UniqueAsm 1, TotalAsm 2, UniqueLeaf 1 and TotalLeaf 1.
        ''' </summary>
        Public Sub UpdateStatistics(ChildInfo As OccurrenceDocumentInfo)
            If Not ChildInfo.IsValid Then
                Exit Sub
            End If
            'called after each child is processed by parent
            If SubDocNames.Contains(ChildInfo.FileKey) Then
                If ChildInfo.IsAssembly Then
                    _TotalAsmOccCount += 1
                Else
                    _TotalLeafOccCount += 1
                End If
            Else
                SubDocNames.Add(ChildInfo.FileKey)
                If ChildInfo.IsAssembly Then
                    _UniqueAsmOccCount += 1
                    _TotalAsmOccCount += 1
                Else
                    _UniqueLeafOccCount += 1
                    _TotalLeafOccCount += 1
                End If
            End If
        End Sub

        ''' <summary>
        ''' For version 221 and above, an internal component uses its occurrence file name, and a
        ''' body-override occurrence does the same. If that read throws, the fallback is built from
        ''' the parent's path. Anything still empty takes the plain occurrence file name unchanged,
        ''' with no member suffix stripped.
        ''' </summary>
        Public Shared Function GetFileKey(Occ As Occurrence, parent As OccurrenceNodeInfo, seVersion As Integer) As String
            Dim fileKey As String = ""
            If seVersion >= 221 Then
                If Occ.IsInternalComponent Then
                    'Occ.InternalComponent.Name returns WeldmentSkNN,
                    'but Occ.occurrenceFilename contains the full path to the internal skectches location (System Sketches or Project Sketches)
                    'which is project dependent
                    Try
                        fileKey = Occ.OccurrenceFileName
                    Catch ex As Exception
                        ' Because the fallback is built from the parent's OccurrencePath, the same
                        ' internal component under two parents gets two keys.
                        fileKey = parent.OccurrencePath & "/" & Occ.InternalComponent.Name
                    End Try
                End If
                If fileKey = "" AndAlso Occ.HasBodyOverride Then
                    'This is a structure occurrence -format is ModelName:1
                    Try
                        fileKey = Occ.OccurrenceFileName
                    Catch ex As Exception
                        ' The ":index" suffix is removed, so "Beam:1" and "Beam:2" under one
                        ' parent share the key ending "/Beam".
                        fileKey = parent.OccurrencePath & "/" & RemoveOccNameIndex(Occ.Name)
                    End Try
                End If
            End If
            If fileKey = "" Then
                If Occ.Subassembly Then
                    fileKey = Occ.OccurrenceFileName
                    If Occ.IsFamilyOfAssembly Then  'Member's occurrence file name returns both file-Member
                    End If
                Else
                    fileKey = Occ.OccurrenceFileName
                End If

            End If
            Return fileKey
        End Function
        ''' <summary>
        ''' As in the Occurrence overload, a family member's key keeps its member suffix
        ''' ("file!member"), so two members of one family are two documents.
        ''' </summary>
        Public Shared Function GetFileKey(SubOcc As SubOccurrence, parent As OccurrenceNodeInfo, seVersion As Integer) As String
            Dim fileKey As String = ""
            If seVersion >= 221 Then
                If SubOcc.IsInternalComponent Then
                    Try
                        'SubOcc.InternalComponent.Name returns WeldmentSkNN,
                        'but SubOcc.SubOccurrenceFilename contains the full path to the internal skectches location (System Sketches or Project Sketches)
                        'which is project dependent
                        fileKey = SubOcc.SubOccurrenceFileName
                    Catch ex As Exception
                        fileKey = parent.OccurrencePath & "/" & SubOcc.InternalComponent.Name
                    End Try
                End If
                If fileKey = "" AndAlso SubOcc.HasBodyOverride Then
                    'This is a structure occurrence -format is ModelName:1
                    Try
                        fileKey = SubOcc.SubOccurrenceFileName
                    Catch ex As Exception
                        fileKey = parent.OccurrencePath & "/" & RemoveOccNameIndex(SubOcc.Name)
                    End Try
                End If
            End If
            ' This branch covers every sub-occurrence that is neither internal nor body-override,
            ' and all sub-occurrences below version 221.
            If fileKey = "" Then
                fileKey = SubOcc.SubOccurrenceFileName
            End If
            Return fileKey
        End Function

        ''' <summary>
        ''' For a subassembly, the member suffix is removed and Name is set to the text after the
        ''' last backslash, so "C:\Lib\Frame.asm!Short" gives "C:\Lib\Frame.asm" and Name
        ''' "Frame.asm". Internal components return an empty path with Name set to the component
        ''' name. Body-override occurrences return their file name, or an empty string if it cannot
        ''' be read, with Name taken from the occurrence name minus ":index".
        ''' </summary>
        Public Shared Function GetFullFileName(Occ As Occurrence, seVersion As Integer, ByRef Name As String) As String
            Dim fileKey As String = ""
            Name = ""
            If seVersion >= 221 Then
                If Occ.IsInternalComponent Then
                    'Occ.InternalComponent.Name returns WeldmentSkNN,
                    'but Occ.occurrenceFilename contains the full path to the internal skectches location (System Sketches or Project Sketches)
                    'which is project dependent
                    Name = Occ.InternalComponent.Name
                End If
                If Name = "" AndAlso Occ.HasBodyOverride Then
                    'This is a structure occurrence -format is ModelName:1
                    Try
                        fileKey = Occ.OccurrenceFileName
                        Name = RemoveOccNameIndex(Occ.Name)
                    Catch ex As Exception
                        fileKey = ""
                        Name = RemoveOccNameIndex(Occ.Name)
                    End Try
                End If
            End If
            If Name = "" Then
                If Occ.Subassembly Then
                    fileKey = FileNameWithoutMemberName(Occ.OccurrenceFileName)
                Else
                    fileKey = Occ.OccurrenceFileName
                End If
                ' LastIndexOf returns -1 when there is no backslash, so the whole string becomes
                ' Name.
                Name = fileKey.Substring(fileKey.LastIndexOf("\") + 1)
            End If

            Return fileKey
        End Function
        ''' <summary>
        ''' Unlike the Occurrence overload, an internal component's Name comes from the
        ''' sub-occurrence name minus its ":index" suffix, not from InternalComponent.Name.
        ''' </summary>
        Public Shared Function GetFullFileName(SubOcc As SubOccurrence, seVersion As Integer, ByRef Name As String) As String
            Dim fileKey As String = ""
            Name = ""
            If seVersion >= 221 Then
                If SubOcc.IsInternalComponent Then
                    'SubOcc.SubOccurrencefileName contains the full path to the internal skectches location (System Sketches or Project Sketches)
                    'which is project dependent
                    Name = RemoveOccNameIndex(SubOcc.Name)
                End If
                If Name = "" AndAlso SubOcc.HasBodyOverride Then
                    'This is a structure occurrence -format is ModelName:1
                    Try
                        fileKey = SubOcc.SubOccurrenceFileName
                        Name = RemoveOccNameIndex(SubOcc.Name)
                    Catch ex As Exception
                        Name = RemoveOccNameIndex(SubOcc.Name)
                    End Try
                End If
            End If
            If Name = "" Then
                If SubOcc.Subassembly Then
                    fileKey = FileNameWithoutMemberName(SubOcc.SubOccurrenceFileName)
                Else
                    fileKey = SubOcc.SubOccurrenceFileName
                End If
                Name = fileKey.Substring(fileKey.LastIndexOf("\") + 1)
            End If

            Return fileKey
        End Function

        ''' <summary>
        ''' Cuts at the first colon, so "Beam:2" becomes "Beam"; a name without a colon is returned
        ''' unchanged.
        ''' </summary>
        Private Shared Function RemoveOccNameIndex(occName As String) As String
            If occName.Contains(":") Then
                Return occName.Substring(0, occName.IndexOf(":"))
            End If
            Return occName
        End Function
        ''' <summary>
        ''' Splits at the last "!", so any earlier "!" stays in the path: "a!b!c" gives "a!b".
        ''' </summary>
        Private Shared Function FileNameWithoutMemberName(rawName As String) As String
            If rawName.Contains("!") Then
                Dim pos As Integer = rawName.LastIndexOf("!"C)
                Return rawName.Substring(0, pos)
            End If
            Return rawName
        End Function
        ''' <summary>
        ''' Returns the text after the last "!", so "Frame.asm!Short" gives "Short". A name without
        ''' "!" comes back whole.
        ''' </summary>
        Private Shared Function MemberName(rawName As String) As String
            If rawName.Contains("!") Then
                Dim pos As Integer = rawName.LastIndexOf("!"C)
                Return rawName.Substring(pos + 1)
            End If
            Return rawName
        End Function

    End Class

End Namespace
