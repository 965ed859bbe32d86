Imports System.IO
Imports System.Text

''' <summary>
''' This class holds all functionality to format the output files.
''' generates new names for all output files
''' It creates the file headers
''' It sets the correct text file format
''' </summary>
Public Class OutputFormatter
    Implements VALRETIA.Framework.Interfaces.ITransferOutputFormatter

    ''' <summary>
    ''' One logger per class, named after the declaring type.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' The list of output files
    ''' </summary>
    Private _outFiles As FileOutput

    ''' <summary>
    ''' The transfer output options with all data required for generating write out the output files.
    ''' </summary>
    Private _OutOptions As VALRETIA.Framework.Interfaces.ITransferOutputOptions

    ''' <summary>
    ''' Holds any error message
    ''' </summary>
    Public Property ErrText As String Implements VALRETIA.Framework.Interfaces.ITransferOutputFormatter.ErrText

    ''' <summary>
    ''' Used in order to create the CSV output string
    ''' </summary>
    Dim _sb As StringBuilder


    ''' <summary>
    ''' Used while creating the single field lines of one elemnt data
    ''' </summary>
    Dim _LineCount As Integer

    ''' <summary>
    ''' Set by ToolComand_ExportERP: without node output only the BOM is written
    ''' (AllowMultipleRevisions is taken as ToolComand_ExportERP passes it; the output does not depend on it).
    ''' </summary>
    Private _DoNodeOutput As Boolean = True

    Public Sub New()
    End Sub

    Public Sub New(ByVal AllowMultipleRevisions As Boolean, ByVal DoNodeOutput As Boolean)
        _DoNodeOutput = DoNodeOutput
    End Sub

    ''' <summary>
    ''' Initializes the output process
    ''' Deletes old existing output files
    ''' Sets the Text file format
    ''' Writes the file header
    ''' </summary>
    ''' <remarks>
    ''' Overwrite option is not supported - Just creates new files instead of overwriting
    ''' </remarks>
    Public Function InitOutput(ByVal OOptions As Framework.Interfaces.ITransferOutputOptions, ByVal InParser As Framework.Interfaces.ITransferInputParser) As Boolean Implements Framework.Interfaces.ITransferOutputFormatter.InitOutput
        Dim success As Boolean
        Dim FilesExists As Boolean = False
        logger.Info("Init Output")
        Me.ErrText = ""

        ' This is kept for WriteNodes and WriteBom. GenerateOutputFileNames may still change
        ' its node and BOM modes.
        Me._OutOptions = If(TryCast(TryCast(OOptions, ICloneable)?.Clone(), Framework.Interfaces.ITransferOutputOptions), OOptions)

        Me._outFiles = GenerateOutputFileNames(Me._OutOptions, InParser)
        If Me._outFiles Is Nothing Then
            success = False
        Else
            ' Stale .temp files are removed before any target is checked, and a failure here
            ' stops the init.
            success = Me._outFiles.DeleteAllTempFiles
            If success Then

                For Each tf As TargetFile In Me._outFiles.OutFiles
                    ' An existing target either blocks the run or, with DeleteExistingFiles,
                    ' is deleted. A failed delete is only detected through LastFileError, and
                    ' it also stops the loop.
                    If File.Exists(tf.Filename) Then
                        If OOptions.DeleteExistingFiles Then
                            'Delete existing files
                            tf.DeleteTarget()
                            If Not String.IsNullOrEmpty(tf.LastFileError) Then
                                logger.Error(tf.LastFileError)
                                FilesExists = True
                                Exit For
                            End If
                        Else
                            FilesExists = True
                        End If
                    Else
                        'No need to delete any more files
                    End If

                    'set the file format
                    Select Case OOptions.OutputEncoding.ToUpper
                        ' Matching ignores case, and an empty setting means UTF-8.
                        Case "", "UTF-8"
                            tf.TargetWriter.OutEncoding = FileWriter.EOutEncodings.UTF8
                        Case "CP1252"
                            tf.TargetWriter.OutEncoding = FileWriter.EOutEncodings.CP1252
                        Case "UTF-8-NO-BOM"
                            tf.TargetWriter.OutEncoding = FileWriter.EOutEncodings.UTF8_NoBOM
                        ' An unknown encoding does not stop the run. The file falls back to
                        ' UTF-8 and the message stays in ErrText, while InitOutput can still
                        ' return True.
                        Case Else
                            Me.ErrText = "Unknown Encoding: " & OOptions.OutputEncoding.ToUpper
                            tf.TargetWriter.OutEncoding = FileWriter.EOutEncodings.UTF8
                    End Select

                    ' The exit comes after the encoding is set, so the files after the first
                    ' blocking one get no encoding; the init fails in that case anyway.
                    If FilesExists Then
                        Exit For
                    End If
                Next

                If FilesExists Then
                    Me.ErrText = "output file(s) exist"
                Else
                    logger.InfoFormat("write to {0} files", Me._outFiles.OutFiles.Count)
                End If
            Else
                ' Setting FilesExists makes the final result False for this case too.
                FilesExists = True
                Me.ErrText = "Problem deleting temp files."
            End If
            success = Not FilesExists
        End If

        Return success
    End Function

    ''' <summary>
    ''' Writes Output from parsers data into aoutput files using option info from Ooptions
    ''' The data will be provided from the InParser (Interface ITransferInputParser
    ''' </summary>
    ''' <param name="TOptions">The current transfer options with field and structure definitions</param>
    ''' <param name="InParser">The InputParser with populated ElementList and UniqueAsmElementList </param>
    Public Function WriteNodes(ByVal TOptions As Framework.Interfaces.ITransferOptions, ByVal InParser As Framework.Interfaces.ITransferInputParser) As Boolean Implements Framework.Interfaces.ITransferOutputFormatter.WriteNodes
        logger.Info("Write element information")
        Dim retval As Boolean = False
        If Not _DoNodeOutput Then Return (InParser.ErrText = "")

        Dim DataList As List(Of Framework.Interfaces.ITransferOptions.TransferFieldData) = Nothing


        ' Must run after InitOutput, which fills _outFiles and _OutOptions.
        If (Me._OutOptions.OutputNodesMode = Framework.Interfaces.ITransferOutputOptions.EOutputNodeMode.AllInOneFile) Then

            Dim ofile As TargetFile
            ofile = Me._outFiles.GetFile(InParser.TopElement.ID)
            With InParser

                If Me._OutOptions.OutputGeneralMode = Framework.Interfaces.ITransferOutputOptions.EOutputMode.NodesAndBOMInOneFile Then
                    ' In one-file transfer the node section name is written first. WriteBom
                    ' later appends its section to the same file, so WriteNodes has to run
                    ' before WriteBom.
                    retval = ofile.WriteLine(Me._OutOptions.NodeSectionName, False)
                End If
                ' The header comes from TOptions.ElementFields while the rows use
                ' InParser.TConfig.ElementFields. Both must list the same fields in the same
                ' order for the columns to line up.
                retval = ofile.WriteLine(Me.GetDataHeader(Me._OutOptions.EnableNodeHeader,
                                                          TOptions.ElementFields,
                                                          Me._OutOptions.NodeFieldSeparator),
                                         True)

                For Each anElement In .ElementList

                    ' loop over Elements                            
                    DataList = InParser.ReadInputNodeValuesForItem(anElement)
                    If Me._OutOptions.OneFieldPerLine Then

                        ' Restarts GetNextDataLine at the first field of this element. The
                        ' loop runs once per configured field, and if DataList is shorter, the
                        ' remaining calls yield Nothing.
                        Me._LineCount = 0
                        For Each dC In InParser.TConfig.ElementFields
                            retval = ofile.WriteLine(Me.GetNextDataLine(InParser.TConfig.ElementFields,
                                                                        DataList,
                                                                        Me._OutOptions.EnableFieldTitles,
                                                                        Me._OutOptions.NodeTitleSeparator), True)
                            If retval = False Then Exit For
                        Next


                    Else ' Ein Block pro Node

                        retval = ofile.WriteLine(Me.GetDataInOneLine(InParser.TConfig.ElementFields,
                                                                     DataList, Me._OutOptions.NodeFieldSeparator),
                                                 True)
                    End If
                    If retval = False Then Exit For
                Next
                DataList = Nothing
            End With
            ofile = Nothing
            ' This overwrites ErrText, including any encoding message left by InitOutput.
            Me.ErrText = _outFiles.LastFileError

        ElseIf Me._OutOptions.OutputNodesMode = VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputNodeMode.SeparateEachElement Then

            With InParser

                For Each anElement In .ElementList
                    ' loop over Elements  
                    retval = Me._outFiles.GetFile(anElement.ID).WriteLine(
                                Me.GetDataHeader(Me._OutOptions.EnableNodeHeader,
                                                 TOptions.ElementFields,
                                                 Me._OutOptions.NodeFieldSeparator), True)
                    DataList = InParser.ReadInputNodeValuesForItem(anElement)
                    If Me._OutOptions.OneFieldPerLine Then


                        Me._LineCount = 0
                        For Each dC In InParser.TConfig.ElementFields

                            retval = Me._outFiles.GetFile(anElement.ID).WriteLine(Me.GetNextDataLine(InParser.TConfig.ElementFields,
                                                                                                                DataList,
                                                                                                                Me._OutOptions.EnableFieldTitles,
                                                                                                                Me._OutOptions.NodeTitleSeparator), True)
                            If retval = False Then Exit For
                        Next


                    Else
                        retval = Me._outFiles.GetFile(anElement.ID).WriteLine(Me.GetDataInOneLine(InParser.TConfig.ElementFields, DataList, Me._OutOptions.NodeFieldSeparator), True)

                    End If
                    If retval = False Then Exit For
                Next
                DataList = Nothing
                Me.ErrText = _outFiles.LastFileError
            End With


        Else
            Throw New NotImplementedException("write Nodes")
        End If
        ' Parser errors while reading values fail this step even when every write succeeded.
        ' With an empty ElementList in individualfiles mode, retval stays False.
        Return ((retval) And (InParser.ErrText = ""))
    End Function

    ''' <summary>
    ''' Writes BOMs into aoutput files using option info from Ooptions
    ''' </summary>
    ''' <param name="TOptions">The current transfer options with field and structure definitions</param>
    ''' <param name="InParser">The InputParser with populated ElementList and UniqueAsmElementList </param>
    Public Function WriteBom(ByVal TOptions As Framework.Interfaces.ITransferOptions, ByVal InParser As VALRETIA.Framework.Interfaces.ITransferInputParser) As Boolean Implements Framework.Interfaces.ITransferOutputFormatter.WriteBom
        logger.Info("Write structure information")
        Dim retval As Boolean = False
        Dim ofile As TargetFile

        ' No BOM file was registered for this mode, so nothing is written.
        If Me._OutOptions.OutputGeneralMode = Framework.Interfaces.ITransferOutputOptions.EOutputMode.OnlyNodes Then
            Return True
        Else

            If (Me._OutOptions.OutputBomMode = Framework.Interfaces.ITransferOutputOptions.EOutputBomMode.AllInOneFile) Then
                Dim DataLists As List(Of List(Of Framework.Interfaces.ITransferOptions.TransferFieldData)) = Nothing
                If Me._OutOptions.OutputGeneralMode = Framework.Interfaces.ITransferOutputOptions.EOutputMode.NodesAndBOMInOneFile Then
                    ' In one-file transfer the BOM goes into the same file as the nodes, after
                    ' their lines.
                    ofile = Me._outFiles.GetFile(InParser.TopElement.ID)
                Else
                    ofile = Me._outFiles.GetFile("BOM_" & InParser.TopElement.ID)
                End If

                With InParser
                    If Me._OutOptions.OutputGeneralMode = Framework.Interfaces.ITransferOutputOptions.EOutputMode.NodesAndBOMInOneFile Then
                        retval = ofile.WriteLine(Me._OutOptions.BomSectionName, True)
                    End If
                    retval = ofile.WriteLine(Me.GetDataHeader(Me._OutOptions.EnableBomHeader, TOptions.StructureFields, Me._OutOptions.BomFieldSeparator), True)

                    ' An empty UniqueAsmElementList still leaves the header, and in one-file
                    ' transfer the section name, written, and it counts as success.
                    If .UniqueAsmElementList.Count > 0 Then

                        For Each anElement In .UniqueAsmElementList
                            ' loop over Elements 
                            DataLists = InParser.ReadInputBomValuesForItem(anElement)

                            If Me._OutOptions.OneBomFieldPerLine Then
                                For Each DataList In DataLists
                                    ' Here the inner loop runs once per data value, so
                                    ' GetNextDataLine never runs past the end of DataList.
                                    Me._LineCount = 0

                                    For Each tEF In DataList

                                        retval = ofile.WriteLine(Me.GetNextDataLine(InParser.TConfig.StructureFields,
                                                                                    DataList,
                                                                                    Me._OutOptions.EnableBomTitles,
                                                                                    Me._OutOptions.BomTitleSeparator), True)
                                        If retval = False Then Exit For
                                    Next tEF
                                    If retval = False Then Exit For
                                Next DataList
                            Else

                                For i = 0 To DataLists.Count - 1
                                    retval = ofile.WriteLine(Me.GetDataInOneLine(InParser.TConfig.StructureFields,
                                                                                 DataLists(i), Me._OutOptions.BomFieldSeparator), True)
                                    If retval = False Then Exit For
                                Next
                            End If
                            If retval = False Then Exit For
                        Next
                    Else
                        logger.Info("No BOM found")
                        Return True
                    End If
                End With
            ElseIf Me._OutOptions.OutputBomMode = VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputBomMode.SeparateEachBomLevel Then
                Dim DataLists As List(Of List(Of Framework.Interfaces.ITransferOptions.TransferFieldData)) = Nothing
                ' Starts True, so an empty UniqueAsmElementList counts as success in this
                ' mode.
                retval = True
                With InParser

                    For Each anElement In .UniqueAsmElementList
                        ' loop over Elements 
                        retval = Me._outFiles.GetFile("BOM_" & anElement.ID).WriteLine(
                                    Me.GetDataHeader(Me._OutOptions.EnableBomHeader,
                                    TOptions.StructureFields, Me._OutOptions.BomFieldSeparator), False)

                        If retval = False Then Exit For
                        DataLists = InParser.ReadInputBomValuesForItem(anElement)

                        If Me._OutOptions.OneBomFieldPerLine Then
                            For Each DataList In DataLists
                                Me._LineCount = 0

                                For Each tEF In DataList
                                    retval = Me._outFiles.GetFile("BOM_" & anElement.ID).WriteLine(
                                        Me.GetNextDataLine(InParser.TConfig.StructureFields,
                                                           DataList,
                                                           Me._OutOptions.EnableBomTitles,
                                                           Me._OutOptions.BomTitleSeparator), True)
                                    If retval = False Then Exit For
                                Next tEF
                                If retval = False Then Exit For
                            Next DataList
                        Else
                            For i = 0 To DataLists.Count - 1
                                retval = Me._outFiles.GetFile("BOM_" & anElement.ID).WriteLine(
                                    Me.GetDataInOneLine(InParser.TConfig.StructureFields,
                                                        DataLists(i), Me._OutOptions.BomFieldSeparator), True)
                                If retval = False Then Exit For
                            Next
                        End If
                        If retval = False Then Exit For
                    Next

                End With

            Else
                Throw New NotImplementedException("write BOM")
            End If
        End If
        Return ((retval) And (InParser.ErrText = ""))
    End Function

    ''' <summary>
    ''' Renames every temp file to its target name. Writing goes to the temp names, so this must
    ''' be called after WriteNodes and WriteBom.
    ''' </summary>
    Public Function FinalizeOuput() As Boolean Implements Framework.Interfaces.ITransferOutputFormatter.FinalizeOuput
        logger.Info("Finalize all output file")
        Return Me._outFiles.RenameAllFiles
    End Function


#Region "Private functionality"
    ''' <summary>
    ''' Generates the target filenames 
    ''' </summary>
    ''' <param name="OOptions">Option data structure with info from options dialog</param>
    ''' <param name="InParser">The InputParser with populated ElementList</param>
    ''' <returns>A FileOutput object including the target filenames with full path</returns>
    Private Function GenerateOutputFileNames(ByVal OOptions As VALRETIA.Framework.Interfaces.ITransferOutputOptions,
                                             ByVal InParser As Framework.Interfaces.ITransferInputParser) As FileOutput
        Dim outFiles As New FileOutput


        ' The time is taken once, so every file of this run carries the same timestamp.
        Dim TimeStamp As Date = Now
        logger.InfoFormat("write to {0}", OOptions.TargetPath)
        If Directory.Exists(OOptions.TargetPath) Then

            If OOptions.OutputGeneralMode = Framework.Interfaces.ITransferOutputOptions.EOutputMode.NodesAndBOMInOneFile Then
                ' This changes the options object held in _OutOptions (InitOutput's copy).
                ' As a result, WriteNodes and WriteBom both take their one-file branches in
                ' this mode.
                OOptions.OutputNodesMode = VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputNodeMode.AllInOneFile
                OOptions.OutputBomMode = VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputBomMode.AllInOneFile
                ' Only in this mode does a missing element list give an empty file list
                ' instead of an exception.
                If InParser.ElementList IsNot Nothing Then
                    Me.AddAllInOneFile(outFiles, OOptions.TargetPath, OOptions.NodeFilePattern, TimeStamp, InParser)
                End If
            ElseIf OOptions.OutputGeneralMode = Framework.Interfaces.ITransferOutputOptions.EOutputMode.OnlyNodes Or OOptions.OutputGeneralMode = VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputMode.SeparateNodesAndBOM Then
                ' nodes
                If InParser.ElementList IsNot Nothing Then

                    If OOptions.OutputNodesMode = VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputNodeMode.AllInOneFile Then
                        Me.AddOneNodesFile(outFiles, OOptions.TargetPath, OOptions.NodeFilePattern, TimeStamp, InParser)
                    ElseIf OOptions.OutputNodesMode = VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputNodeMode.SeparateEachElement Then
                        Me.AddIndividualNodeFiles(outFiles, OOptions.TargetPath, OOptions.NodeFilePattern, TimeStamp, InParser)
                    Else
                        Throw New NotImplementedException("unknown nodes output mode")
                    End If

                    ' BOMs

                    If OOptions.OutputGeneralMode <> VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputMode.OnlyNodes Then

                        ' No BOM file is registered in SeparateNodesBom mode, and WriteBom
                        ' returns early for the same mode.
                        If OOptions.OutputBomMode = VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputBomMode.AllInOneFile Then
                            Me.AddOneStructureFile(outFiles, OOptions.TargetPath, OOptions.BomFilePattern, TimeStamp, InParser)
                        ElseIf OOptions.OutputBomMode = VALRETIA.Framework.Interfaces.ITransferOutputOptions.EOutputBomMode.SeparateEachBomLevel Then
                            Me.AddIndividualStructureFiles(outFiles, OOptions.TargetPath, OOptions.BomFilePattern, TimeStamp, InParser)
                        Else
                            Throw New NotImplementedException("Unknown structure output mode")
                        End If
                    End If
                Else
                    Throw New NotImplementedException("No elements??")
                End If
            Else
                Throw New NotImplementedException("Unknown general nodes output mode")
            End If

        Else
            ' Returning Nothing makes InitOutput fail with this text.
            Me.ErrText = "Target directory not found"
            Return Nothing
        End If

        Return outFiles

    End Function


    ''' <summary>
    ''' Adds all Transfer data in one single output file
    ''' </summary>
    ''' <param name="ofiles">List of output files incl. temp files</param>
    ''' <param name="TargetPath">The path which holds the output files</param>
    ''' <param name="FilePattern">The generic filename to be used</param>
    ''' <param name="TimeStamp">The timestamp to be used in the filename</param>
    ''' <remarks>
    ''' Gererates a list of output files
    ''' </remarks>
    Private Sub AddAllInOneFile(ByVal ofiles As FileOutput, ByVal TargetPath As String, ByVal FilePattern As String,
                                ByVal TimeStamp As Date, ByVal InParser As Framework.Interfaces.ITransferInputParser)
        Dim filename As String
        Dim tempfilename As String = ""
        Dim TargetExt As String = ""
        If FilePattern = "" Then
            filename = "{0}_{1}_{2:yyyyMMddHHmmss}.erp"
        Else
            filename = FilePattern
        End If
        Try
            If Me.ValidateNamePattern(filename, TargetExt, tempfilename) Then
                ' Placeholder strings are formatted in only for the log. A date format applied
                ' to a string argument is ignored, so "{Date}" is shown.
                logger.InfoFormat("File pattern: {0}", String.Format(filename, "{Top ID}", "{Top Rev}", "{Date}"))
                With InParser
                    ' One-file patterns get three arguments: {0} top ID, {1} top revision, {2}
                    ' timestamp. A pattern using {3} makes String.Format throw. The top ID is
                    ' also the key WriteNodes and WriteBom use in this mode, so nodes and BOM
                    ' share one file.
                    ofiles.Add(.TopElement.ID,
                               Path.Combine(TargetPath, String.Format(filename, .TopElement.ID, .TopElement.Rev, TimeStamp)),
                               Path.Combine(TargetPath, String.Format(tempfilename, .TopElement.ID, .TopElement.Rev, TimeStamp)))
                End With

            Else
                logger.ErrorFormat("File pattern is invalid: {0}", filename)
                Throw New ArgumentException("File pattern is invalid: " & filename)
            End If

        Catch ex As Exception
            ' The Catch also catches the ArgumentException thrown just above, so callers
            ' always receive this "Format of file pattern is invalid" message.
            logger.ErrorFormat("Format of file pattern is invalid: {0}", filename)
            Throw New ArgumentException("Format of file pattern is invalid: " & filename)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the Nodes data in one single output file to the file list
    ''' </summary>
    Private Sub AddOneNodesFile(ByVal ofiles As FileOutput, ByVal TargetPath As String, ByVal FilePattern As String,
                                ByVal TimeStamp As Date, ByVal InParser As Framework.Interfaces.ITransferInputParser)
        Dim filename As String
        Dim tempfilename As String = ""
        Dim TargetExt As String = ""
        If FilePattern = "" Then
            filename = "Nodes_{0}_{1}_{2:yyyyMMddHHmmss}.erp"
        Else
            filename = FilePattern
        End If
        Try
            If Me.ValidateNamePattern(filename, TargetExt, tempfilename) Then

                logger.InfoFormat("Nodes file pattern: {0}", String.Format(filename, "{Top ID}", "{Top Rev}", "{Date}"))
                With InParser

                    ofiles.Add(.TopElement.ID,
                               Path.Combine(TargetPath, String.Format(filename, .TopElement.ID, .TopElement.Rev, TimeStamp)),
                               Path.Combine(TargetPath, String.Format(tempfilename, .TopElement.ID, .TopElement.Rev, TimeStamp)))
                End With
            Else
                logger.ErrorFormat("Node file pattern is invalid: {0}", filename)
                Throw New ArgumentException("Node file pattern is invalid: " & filename)
            End If
        Catch ex As Exception
            ' Here the message carries the inner exception text, including "Node file pattern
            ' is invalid" when the extension check failed.
            logger.ErrorFormat("Error generate file name: {0}", ex.Message)
            Throw New ArgumentException(String.Format("Error generate file name: {0}", ex.Message))

        End Try
    End Sub

    ''' <summary>
    ''' Adds all individul node files based on data in InParser
    ''' </summary>
    Private Sub AddIndividualNodeFiles(ByVal ofiles As FileOutput, ByVal TargetPath As String, ByVal FilePattern As String,
                                       ByVal TimeStamp As Date, ByVal InParser As Framework.Interfaces.ITransferInputParser)
        Dim filename As String
        Dim tempfilename As String = ""
        Dim TargetExt As String = ""
        If FilePattern = "" Then
            filename = "Node_{0}_{1}_{2}_{3:yyyyMMddHHmmss}.art"
        Else
            filename = FilePattern
        End If

        Try
            If Me.ValidateNamePattern(filename, TargetExt, tempfilename) Then
                logger.InfoFormat("Node file pattern: {0}", String.Format(filename, "{Top ID}", "{Top Rev}", "{Node ID}", "{Date}"))
                With InParser

                    For i = 0 To .ElementList.Count - 1
                        ' Individual patterns get four arguments: {0} top ID, {1} top
                        ' revision, {2} element ID, {3} timestamp. Each element is keyed by
                        ' its own ID, matching GetFile(anElement.ID) in WriteNodes.
                        ofiles.Add(.ElementList(i).ID,
                                       Path.Combine(TargetPath, String.Format(filename, .TopElement.ID, .TopElement.Rev, .ElementList(i).ID, TimeStamp)),
                                       Path.Combine(TargetPath, String.Format(tempfilename, .TopElement.ID, .TopElement.Rev, .ElementList(i).ID, TimeStamp)))

                    Next
                End With
            Else
                logger.ErrorFormat("Node file pattern is invalid: {0}", filename)
                Throw New ArgumentException("Node file pattern is invalid: " & filename)
            End If

        Catch ex As Exception
            logger.ErrorFormat("Format of Node file pattern is invalid: {0}", filename)
            Throw New ArgumentException("Format of Node file pattern is invalid: " & filename)
        End Try
    End Sub

    ''' <summary>
    ''' Add target file for all structure elements
    ''' </summary>
    ''' <param name="ofiles">List of all target files to be added</param>
    ''' <param name="TargetPath">The path of all targets to be used</param>
    ''' <param name="FilePattern">the file name pattern with {} that needs to be replaced</param>
    ''' <param name="TimeStamp">the timestamp used in the file name pattern</param>
    Private Sub AddOneStructureFile(ByVal ofiles As FileOutput, ByVal TargetPath As String, ByVal FilePattern As String,
                                    ByVal TimeStamp As Date, ByVal InParser As Framework.Interfaces.ITransferInputParser)
        Dim filename As String
        Dim tempfilename As String = ""
        Dim TargetExt As String = ""
        If FilePattern = "" Then
            filename = "Bom_{0}_{1}_{2:yyyyMMddHHmmss}.erp"
        Else
            filename = FilePattern
        End If

        Try
            If Me.ValidateNamePattern(filename, TargetExt, tempfilename) Then

                logger.InfoFormat("Structure file pattern: {0}", String.Format(filename, "{Top ID}", "{Top Rev}", "{Date}"))
                With InParser

                    ' The "BOM_" prefix keeps this key apart from the node key for the same
                    ' top ID. WriteBom looks up "BOM_" & top ID when not transferring into one
                    ' file.
                    ofiles.Add("BOM_" & .TopElement.ID,
                               Path.Combine(TargetPath, String.Format(filename, .TopElement.ID, .TopElement.Rev, TimeStamp)),
                               Path.Combine(TargetPath, String.Format(tempfilename, .TopElement.ID, .TopElement.Rev, TimeStamp)))
                End With
            Else
                logger.ErrorFormat("Structure file pattern is invalid: {0}", filename)
                Throw New ArgumentException("Structure file pattern is invalid: " & filename)
            End If

        Catch ex As Exception
            logger.ErrorFormat("Format of Structure file pattern is invalid: {0}", filename)
            Throw New ArgumentException("Format of Structure file pattern is invalid: " & filename)
        End Try

    End Sub

    ''' <summary>
    ''' Add individual target files for every single structure
    ''' Only elements with BOM will have an output file
    ''' </summary>
    ''' <param name="ofiles">List of all target files to be added</param>
    ''' <param name="TargetPath">The path of all targets to be used</param>
    ''' <param name="FilePattern">the file name pattern with {} that needs to be replaced</param>
    ''' <param name="TimeStamp">the timestamp used in the file name pattern</param>
    Private Sub AddIndividualStructureFiles(ByVal ofiles As FileOutput, ByVal TargetPath As String, ByVal FilePattern As String,
                                            ByVal TimeStamp As Date, ByVal InParser As Framework.Interfaces.ITransferInputParser)
        Dim filename As String
        Dim tempfilename As String = ""
        Dim TargetExt As String = ""
        If FilePattern = "" Then
            filename = "Bom_{0}_{1}_{2}_{3:yyyyMMddHHmmss}.list"
        Else
            filename = FilePattern
        End If

        Try
            If Me.ValidateNamePattern(filename, TargetExt, tempfilename) Then
                logger.InfoFormat("Structure file pattern: {0}", String.Format(filename, "{Top ID}", "{Top Rev}", "{Node ID}", "{Date}"))
                With InParser

                    For i = 0 To .ElementList.Count - 1
                        ' Only elements with HasBom get a file. WriteBom writes to "BOM_" & ID
                        ' for every entry of UniqueAsmElementList, so each of those entries
                        ' needs a file registered here.
                        If .ElementList(i).HasBom Then
                            ofiles.Add("BOM_" & .ElementList(i).ID,
                                           Path.Combine(TargetPath,
                                                        String.Format(filename, .TopElement.ID, .TopElement.Rev, .ElementList(i).ID, TimeStamp)),
                                           Path.Combine(TargetPath,
                                                        String.Format(tempfilename, .TopElement.ID, .TopElement.Rev, .ElementList(i).ID, TimeStamp)))

                        End If
                    Next
                End With
            Else
                logger.ErrorFormat("Structure file pattern is invalid: {0}", filename)
                Throw New ArgumentException("Structure file pattern is invalid: " & filename)
            End If

        Catch ex As Exception
            logger.ErrorFormat("Format of Structure file pattern is invalid: {0}", filename)
            Throw New ArgumentException("Format of Structure file pattern is invalid: " & filename)
        End Try

    End Sub


    ''' <summary>
    ''' Creates a string with fields names separated by the field separator.
    ''' </summary>
    ''' <param name="DoOutputHeader">if set to <c>true</c> [do output header].</param>
    ''' <param name="Elements">The list of field elemnts (field name).</param>
    ''' <param name="FieldSepChar">The field separator.</param>
    Private Function GetDataHeader(ByVal DoOutputHeader As Boolean, ByVal Elements As List(Of Framework.Interfaces.ITransferOptions.TransferField),
                                   ByVal FieldSepChar As String) As String

        Me._LineCount = 0
        If DoOutputHeader Then

            For i As Integer = 0 To Elements.Count - 1
                Me.AddToOutputLine(Elements(i).Name, FieldSepChar, (i >= Elements.Count - 1))
            Next
            ' Elements must hold at least one field, because _sb is only created inside
            ' AddToOutputLine and is read here directly. Clearing it afterwards keeps the next
            ' line from starting with this header.
            GetDataHeader = Me._sb.ToString
            Me._sb = Nothing
        Else
            GetDataHeader = Nothing
        End If
    End Function


    ''' <summary>
    ''' Combines the one record with many lines in one line for csv file
    ''' When there is another line to be added the result will be null
    ''' </summary>
    ''' <param name="FieldList">List of fields to be added to the output</param>
    ''' <param name="DataList">List of data fields to be added to output</param>
    ''' <param name="DoFieldHeader">if set to <c>true</c> [do field header].</param>
    ''' <param name="FieldSeparator">The field separator.</param>
    ''' <returns>A String with a single field or null when all fields are written</returns>
    Private Function GetNextDataLine(ByVal FieldList As List(Of Framework.Interfaces.ITransferOptions.TransferField),
                                     ByVal DataList As List(Of Framework.Interfaces.ITransferOptions.TransferFieldData),
                                     ByVal DoFieldHeader As Boolean, ByVal FieldSeparator As String) As String
        ' This is stateful. Each call returns the next field, counting _LineCount from 1, and
        ' callers reset it to 0 before each record. With three data values the calls return
        ' fields 1, 2 and 3, and the fourth call returns Nothing.
        Me._LineCount += 1

        If Me._LineCount > DataList.Count Then
            Return Nothing
        End If
        If DoFieldHeader Then

            ' FieldList and DataList are matched by position, so FieldList needs at least as
            ' many entries as DataList, in the same order. The full FieldSeparator string is
            ' used here, and values are written as they are, without the separator replacement
            ' done in AddToOutputLine.
            Return FieldList((Me._LineCount - 1)).Name & FieldSeparator & DataList((Me._LineCount - 1)).OutValue
        Else

            Return DataList((Me._LineCount - 1)).OutValue
        End If


    End Function


    ''' <summary>
    ''' Combines the sigle values of one node to main lines (all fields for one node are one line)
    ''' </summary>
    ''' <param name="FieldList">String of all element elements to be added</param>
    ''' <param name="DataList">String of all element lines to be added</param>
    ''' <returns>A String with the combined element information of the node using a separated format.</returns>
    ''' <remarks>A string with all elements separated by the field separator
    ''' </remarks>
    Private Function GetDataInOneLine(ByVal FieldList As List(Of Framework.Interfaces.ITransferOptions.TransferField),
                                      ByVal DataList As List(Of Framework.Interfaces.ITransferOptions.TransferFieldData),
                                      ByVal FieldSepChar As String) As String

        For i As Integer = 0 To DataList.Count - 1

            If Not Me._OutOptions.DoTrailingSeparators Then
                'Default option: no separator after the last field
                Me.AddToOutputLine(DataList(i).OutValue, FieldSepChar, (i >= DataList.Count - 1))
            Else
                'Separator also after the last field
                Me.AddToOutputLine(DataList(i).OutValue, FieldSepChar, False)
            End If
        Next

        ' As in GetDataHeader, DataList must not be empty, since _sb only exists after
        ' AddToOutputLine has run at least once.
        GetDataInOneLine = Me._sb.ToString
        Me._sb = Nothing
    End Function


    ''' <summary>
    ''' Populates the CSV String of fields for one record
    ''' </summary>
    Private Sub AddToOutputLine(ByVal sValue As String, ByVal Sep As Char, ByVal Last As Boolean)

        ' Sep is a Char, so a String separator passed by the callers is narrowed to its first
        ' character. _sb is created here on first use and set back to Nothing by the caller
        ' after ToString, so each header or record line starts from an empty builder.
        If Me._sb Is Nothing Then Me._sb = New StringBuilder(2000)

        ' Values are never quoted. Any separator inside a value becomes a space, so with ";"
        ' the value "A;B" is written as "A B" and the column count stays the same.
        If sValue.Contains(Sep) Then sValue = sValue.Replace(Sep, " "c)

        Me._sb.Append(sValue)

        ' Last suppresses the separator. Values a, b, c give "a;b;c", and passing False for
        ' every value gives "a;b;c;".
        If Not Last Then Me._sb.Append(Sep)

    End Sub

    ''' <summary>
    ''' Validates the file Name Pattern
    ''' </summary>
    ''' <param name="NamePattern">The name Pattern to be checked</param>
    ''' <param name="FileExtension">The extension of the file specified in the namepattern with leading '.'</param>
    ''' <remarks>The NamePattern has tobe valid and must end with a '.' and at least one other character</remarks>
    Private Function ValidateNamePattern(ByVal NamePattern As String, ByRef FileExtension As String, ByRef NamePatternTemp As String) As Boolean
        Dim BasePattern As String
        Try
            FileExtension = Path.GetExtension(NamePattern)
        Catch ex As Exception
            'Do nothing
        End Try
        NamePatternTemp = ""
        ' A pattern without an extension, or one ending in ".", is rejected here. If
        ' Path.GetExtension threw, FileExtension keeps the caller's "" and the pattern is
        ' rejected as well.
        If FileExtension = "" Or Not FileExtension.StartsWith(".") Then Return False
        If NamePattern.EndsWith(FileExtension) Then

            BasePattern = NamePattern.Substring(0, NamePattern.Length - FileExtension.Length)

            ' The temp name keeps the extension and appends ".temp", so
            ' "Bom_{0}_{1}_{2:yyyyMMddHHmmss}.erp" becomes
            ' "Bom_{0}_{1}_{2:yyyyMMddHHmmss}.erp.temp". Two patterns that differ only in their
            ' extension therefore produce different temp file names.
            NamePatternTemp = BasePattern & FileExtension & ".temp"
            Return True
        Else
            Return False
        End If

    End Function
#End Region

End Class
