' Exports the active Solid Edge document through the ERP transfer as a single-step command.
' InitStepDelegates hooks SwitchToStep into a CmdStepController. On step 1, SwitchToStep checks
' the preferences, sets the status prompt and dispatches by the active document type. A draft is
' resolved to the model behind the first drawing view on its active sheet, and that model then
' takes the same TransferSEModel path as assemblies, parts and sheet metal. TransferSEModel builds
' an SEModelParser from the current preferences, wraps the document as the top transfer element,
' runs TransferHandler.DoTransfer and reports the outcome by message box and log.
Imports System.Globalization

Friend Class ToolComand_ExportERP
    ''' <summary>
    ''' Logger named after the declaring type and shared by every method of this class.
    ''' </summary>
    Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Public Shared Sub InitStepDelegates(ByVal StepController As CmdStepController)
        ' Registers SwitchToStep as the controller's step-switch callback; the class keeps no
        ' other reference to the controller.
        StepController.DelSwitchFunction = AddressOf SwitchToStep
    End Sub

    ''' <summary>
    ''' Only step 1 does any work, and any other NewStep returns Continue unchanged. Both transfer
    ''' paths return Abort, so one run performs exactly one export.
    ''' </summary>
    Public Shared Function SwitchToStep(ByVal StepController As CmdStepController, ByVal NewStep As Integer, ByVal AddStatusMessage As String) As CmdStepController.EStateResult
        Dim EC As Integer
        Dim ToolResult As CmdStepController.EStateResult = CmdStepController.EStateResult.Continue

        If NewStep = 1 Then
            ' Missing global preferences are reported, but the function still returns Continue
            ' rather than Abort.
            If Not VALRETIATool.MyOptions.HasGlobalPrefs Then
                MsgBox(VALRETIATool.MyNls.GetNLString("Preferences.NoPreferenceFile", EC) + vbCrLf + VALRETIATool.MyOptions.GlobalPrefsError)
                Return ToolResult
            End If

            ' The global preferences are read again before the transfer when the output
            ' preferences ask for it, so changes to them are used for this run.
            If VALRETIATool.MyOptions.PrefsOutput.RereadPreferences Then VALRETIATool.MyOptions.RereadGlobal()
            ' The caller's message is prefixed to the localized parse prompt, and the same text is
            ' also put on the status bar.
            StepController.UserPrompt = AddStatusMessage + VALRETIATool.MyNls.GetNLString("Parse.DoParse", EC)

            _logger.Info($"Start Transfer: {VALRETIATool.SEApplication.ActiveDocument.Name}")
            ToolBase.SetStatusBar(VALRETIATool.SEApplication, StepController.UserPrompt)
            Dim SETyp As SolidEdgeFramework_VALRETIA.DocumentTypeConstants = VALRETIATool.SEApplication.ActiveDocumentType
            ' The draft check comes first because a draft holds no model of its own;
            ' TransferSEDraft finds the linked model and passes it on to TransferSEModel.
            If SETyp = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
                TransferSEDraft(VALRETIATool.SEApplication.ActiveDocument)
                Return CmdStepController.EStateResult.Abort
            End If

            TransferSEModel(VALRETIATool.SEApplication.ActiveDocument)
            ToolResult = CmdStepController.EStateResult.Abort

        End If
        Return ToolResult
    End Function

    Private Shared Sub TransferSEModel(ByVal Doc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
        Dim EC As Integer
        Dim Parser As SEModelParser
        ' One ValueFormater instance is handed to both the parser and the top element, so both
        ' format values the same way.
        Dim vFormat As New ValueFormater
        ' This is a shared static value, set on the class and not on the parser instance; the
        ' localized texts are used for the log file.
        SEModelParser.Locals = VALRETIATool.MyNls 'für LogFile

        Parser = New SEModelParser(VALRETIATool.MyOptions.PrefsTransfer, VALRETIATool.MyOptions.PrefsOutput, vFormat)

        ' Without this option the parser keeps its default format provider.
        If VALRETIATool.MyOptions.PrefsOutput.UseCurrentCulture Then Parser.FormatProvider = CultureInfo.CurrentCulture

        ' ErrText is already filled after construction when the preference configuration is
        ' invalid, and the transfer stops before any document is read.
        If Parser.ErrText <> "" Then
            MsgBox(VALRETIATool.MyNls.GetNLString("Preferences.Configuration", EC, VALRETIATool.MyOptions.GlobalPrefsFilename) + vbCrLf + Parser.ErrText)
            Return
        End If
        Dim TransferOutput As New OutputFormatter(VALRETIATool.MyOptions.PrefsTransfer.AllowMultipleRevisions, VALRETIATool.MyOptions.PrefsOutput.DoNodeOutput)


        Dim SEDoc As OccurrenceDocumentInfo
        ' This static switch is set before the top occurrence info is built.
        OccurrenceDocumentInfo.CollectSEOccDocuments = True
        SEDoc = Nothing
        ' Only assembly, part and sheet metal documents are wrapped. Any other type leaves SEDoc
        ' as Nothing when the top element is built.
        Select Case Doc.Type
            Case SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument
                SEDoc = New OccurrenceDocumentInfo(CType(Doc, SolidEdgeAssembly_VALRETIA.AssemblyDocument))
            Case SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument
                SEDoc = New OccurrenceDocumentInfo(CType(Doc, SolidEdgePart_VALRETIA.PartDocument))
            Case SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument
                SEDoc = New OccurrenceDocumentInfo(CType(Doc, SolidEdgePart_VALRETIA.SheetMetalDocument))
        End Select

        Parser.TopElement = New SETransferElement(SEDoc, Parser.TConfig, vFormat)

        If Parser.TopElement.ModelType = SETransferElement.ESEModelType.Undefined Then
            MsgBox(VALRETIATool.MyNls.GetNLString("Output.ParserUndefinedTopElement", EC, Parser.ErrText))
            _logger.Error(VALRETIATool.MyNls.GetNLString("Output.ParserUndefinedTopElement", EC, Parser.ErrText))
            Return
        End If

        ' An assembly family as the top element is rejected with its own message.
        If Parser.TopElement.ModelType = SETransferElement.ESEModelType.AssemblyFamily Then
            MsgBox(VALRETIATool.MyNls.GetNLString("Output.ParserTopElementAsmFamily", EC, Parser.ErrText))
            _logger.Error(VALRETIATool.MyNls.GetNLString("Output.ParserTopElementAsmFamily", EC, Parser.ErrText))
            Return
        End If

        Dim Transfer As New TransferHandler
        If Transfer.DoTransfer(Parser, VALRETIATool.MyOptions.PrefsOutput, TransferOutput) Then
            ' Both lists being empty means the transfer ran but produced no entries. This is shown
            ' as information but logged as an error. Because of And, both counts are always read.
            If Parser.ElementList.Count = 0 And Parser.UniqueAsmElementList.Count = 0 Then
                MsgBox(VALRETIATool.MyNls.GetNLString("Output.TransferNoFiles", EC, Parser.TopElement.ID), MsgBoxStyle.Information)
                _logger.Error(VALRETIATool.MyNls.GetNLString("Output.TransferNoFiles", EC, Parser.TopElement.ID))
            Else
                If VALRETIATool.MyOptions.PrefsOutput.ShowReadyMessage Then
                    Dim FilterText As String = ""
                    ' For example, 3 skipped elements and 0 skipped structures still append the
                    ' filter note, two line breaks below the success text.
                    If Parser.SkippedElements.Count > 0 Or Parser.SkippedStructures.Count > 0 Then
                        FilterText = vbCrLf + vbCrLf + VALRETIATool.MyNls.NLTranslate("Output", "TransferFilter", Parser.SkippedElements.Count.ToString, Parser.SkippedStructures.Count)
                    End If
                    MsgBox(VALRETIATool.MyNls.GetNLString("Output.TransferOK", EC, Parser.TopElement.ID, Parser.ElementList.Count.ToString, Parser.UniqueAsmElementList.Count.ToString) + FilterText)
                End If
            End If
        Else
            If Not String.IsNullOrEmpty(Parser.ErrText) Then
                'It is not an error if the trasfer is not implemented for the prefered language
                MsgBox(VALRETIATool.MyNls.GetNLString("Output.TransferError", EC, Parser.ErrText))
                _logger.Error(VALRETIATool.MyNls.GetNLString("Output.TransferError", EC, Parser.ErrText))
            End If
        End If

    End Sub

    Private Shared Sub TransferSEDraft(ByVal Doc As SolidEdgeDraft_VALRETIA.DraftDocument)
        Dim EC As Integer
        Dim DrftSht As SolidEdgeDraft_VALRETIA.Sheet = Nothing
        Dim DrftViews As SolidEdgeDraft_VALRETIA.DrawingViews = Nothing
        Dim DrftViw As SolidEdgeDraft_VALRETIA.DrawingView = Nothing
        Dim ModLnk As SolidEdgeDraft_VALRETIA.ModelLink = Nothing
        Dim ModelDoc As Object = Nothing
        Try

            ' Only the active sheet is examined, so views on other sheets are ignored.
            DrftSht = Doc.ActiveSheet
            DrftViews = DrftSht.DrawingViews
            If DrftViews.Count > 0 Then
                DrftViw = DrftViews.Item(1) ' Nimmt immer das erste Sheet, das ist nicht immer das sinnvollste
                ' The inner Try turns a failing ModelLink access into a Nothing link. The specific
                ' "no model in draft" message is then shown instead of the generic one from the
                ' outer Catch.
                Try
                    ModLnk = DrftViw.ModelLink
                Catch ex As Exception

                End Try
                If ModLnk IsNot Nothing Then
                    ModelDoc = ModLnk.ModelDocument
                Else
                    MsgBox(VALRETIATool.MyNls.GetNLString("Parse.ErrNoModelInDraft", EC), MsgBoxStyle.Exclamation, VALRETIATool.MyNls.GetNLString("VALRETIATool.ToolName", EC))
                    _logger.Error(VALRETIATool.MyNls.GetNLString("Parse.ErrNoModelInDraft", EC))
                End If
            Else
                MsgBox(VALRETIATool.MyNls.GetNLString("Parse.ErrNoViewInDraft", EC), MsgBoxStyle.Exclamation, VALRETIATool.MyNls.GetNLString("VALRETIATool.ToolName", EC))
                _logger.Error(VALRETIATool.MyNls.GetNLString("Parse.ErrNoViewInDraft", EC))
            End If
        Catch ex As Exception
            ' Any other failure while reading the sheet, the views or the model document ends up
            ' here.
            MsgBox(VALRETIATool.MyNls.GetNLString("Parse.ErrNoModelFileForDraft", EC), MsgBoxStyle.Exclamation, VALRETIATool.MyNls.GetNLString("VALRETIATool.ToolName", EC))
            _logger.Error(VALRETIATool.MyNls.GetNLString("Parse.ErrNoModelFileForDraft", EC))
        End Try
        ' The model is transferred outside the Try, so its own errors keep their messages.
        If ModelDoc IsNot Nothing Then TransferSEModel(ModelDoc)

        ' The draft COM objects are released in reverse order of acquisition, after the model
        ' transfer has finished; the model document itself is not released here.
        ToolBase.ReleaseCOM(ModLnk)
        ToolBase.ReleaseCOM(DrftViw)
        ToolBase.ReleaseCOM(DrftViews)
        ToolBase.ReleaseCOM(DrftSht)
    End Sub
End Class
