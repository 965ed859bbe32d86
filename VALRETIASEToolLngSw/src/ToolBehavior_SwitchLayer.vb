' Drives the language-switch command as a step machine run by the BehaviorHandler. InitStep checks
' for a draft document, builds the layer list from the active sheet, fills the dialog's language
' combo box with one extra final entry for all languages, and then moves to the next step.
' SwitchFunction applies the chosen language to the sheet's layers in the show step and sends
' control back to the dialog step, so the user can switch again; the idle step ends the command
' with Abort. The document and layer list are kept in fields between these calls.
Imports VALRETIAToolInterface
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFramework_VALRETIA

Class ToolBehavior_SwitchLayer
    Inherits StandardCommandBehavior

    Private _SEDraftDoc As SolidEdgeDraft_VALRETIA.DraftDocument
    Private _IsInBlock As Boolean = False
    Private _LayerList As SE_Layers(Of MyDraftLayer)
    Private _ActiveLanguageIndex As Integer


    Friend Enum CommandStepStates
        STEP_Idle
        STEP_Step1_Dialog
        STEP_Step2_ShowOnlyLayer
    End Enum
    Public Sub New()

    End Sub


    Public Overrides ReadOnly Property StepStatesType As Type
        Get
            Return GetType(CommandStepStates)
        End Get
    End Property

    Friend Overrides Function InitStep(SController As BehaviorHandler) As BehaviorHandler.StateResult
        'setup everyhting here (valid at first step only)
        SController.UserPrompt = ""
        ' The dialog is made active before the document type is checked, so it is active even when
        ' InitStep returns Error.
        SController.ActivateDialog(0)

        If VALRETIATool.SEApplication.ActiveDocumentType <> DocumentTypeConstants.igDraftDocument Then
            Return BehaviorHandler.StateResult.Error
        End If


        _SEDraftDoc = VALRETIATool.SEApplication.ActiveDocument
        _IsInBlock = False
        ' Marks block editing when the environment is either of the two block-edit environments.
        If VALRETIATool.SEApplication.ActiveEnvironment = "EditBlockInPlace" Or VALRETIATool.SEApplication.ActiveEnvironment = "EditBlockView" Then
            _IsInBlock = True
        End If

        Dim ResNum As Integer

        _LayerList = New SE_Layers(Of MyDraftLayer)(_SEDraftDoc.ActiveSheet)
        ' Becomes the initial combo selection, so it must index into LanguageNames in the order
        ' the names are added below.
        _ActiveLanguageIndex = _LayerList.ActiveLanguageNameIndex

        With CType(SController.Parent.ActiveDialog, LngSelect).CboLanguages
            .Items.AddRange(_LayerList.LanguageNames.ToArray)
            ' The all-languages entry is appended last, and SwitchFunction finds it by position:
            ' with three languages at indices 0 to 2, it sits at index 3, which equals Items.Count
            ' - 1.
            .Items.Add(VALRETIATool.ToolNls.GetNLString("Form1.AllLanguages", ResNum, New String() {}))
            .SelectedIndex = _ActiveLanguageIndex
        End With

        ' Starts the step sequence from init through the Next transition.
        Return SController.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)

    End Function
    Friend Overrides Function SwitchFunction(SController As BehaviorHandler, NewStep As Integer, ByRef SwitchToStep As Integer) As BehaviorHandler.StateResult
        Dim res As BehaviorHandler.StateResult = BehaviorHandler.StateResult.Continue
        Dim NewStepEnum As CommandStepStates = NewStep
        Dim LngString As String
        Select Case NewStepEnum
            'Start command
            Case CommandStepStates.STEP_Step1_Dialog
                'initialize all variables
                SController.FormHiddenBySteps = False

            Case CommandStepStates.STEP_Step2_ShowOnlyLayer
                SController.FormHiddenBySteps = True
                ' SelectedItem is an Object and is converted to String on assignment; for the
                ' all-languages entry it holds the localized label, and the AllLanguages flag is
                ' what marks this case.
                LngString = CType(SController.Parent.ActiveDialog, LngSelect).CboLanguages.SelectedItem
                Dim AllLanguages As Boolean = False
                With CType(SController.Parent.ActiveDialog, LngSelect).CboLanguages
                    If .SelectedIndex = .Items.Count - 1 Then AllLanguages = True
                End With
                ' FormHiddenBySteps stays True during this call, so FormSwitchDisplay in
                ' CommandHandler will not show the form while the layers change.
                _LayerList.ShowLanguage(_SEDraftDoc.ActiveSheet, LngString, AllLanguages)
                SController.FormHiddenBySteps = False
                ' Routing back to the dialog step keeps the command running after each switch
                ' instead of ending it.
                SwitchToStep = CommandStepStates.STEP_Step1_Dialog
                Return BehaviorHandler.StateResult.Continue
            Case CommandStepStates.STEP_Idle
                SController.FormHiddenBySteps = True
                SController.UserPrompt = ""
                SetStatusBar(VALRETIATool.SEApplication, SController.UserPrompt)
                ' Abort from the idle step tells the behavior handler to stop the command.
                Return BehaviorHandler.StateResult.Abort

        End Select
        Return res

    End Function

    Friend Overrides Sub DeactivateEventFunction(SController As BehaviorHandler)
    End Sub
    Friend Overrides Sub ReactivateEventFunction(SController As BehaviorHandler)
        SetStatusBar(VALRETIATool.SEApplication, SController.UserPrompt)
    End Sub

    Friend Overrides Function MouseClickFunction(SController As BehaviorHandler, sButton As Short, sShift As Short, dX As Double, dY As Double, dZ As Double, lKeyPointType As Integer, pGraphicDispatch As Object) As BehaviorHandler.StateResult
        ' Clicks are ignored, and Continue keeps CommandHandler from setting the command done.
        Return BehaviorHandler.StateResult.Continue
    End Function


End Class
