Imports VALRETIA.Framework.Text

''' <summary>
''' A small tool on ToolsBase, written like the tools' own (008): private options, a dialog that
''' implements IDialog and a behaviour that records what reaches it.
''' </summary>
Public Class TestPrivateOptions
    Public Property ToolForm1Left As Integer
    Public Property ToolForm1Top As Integer
End Class

Public Class TestOptions
    Inherits ToolOptions

    Public Sub New(ByVal privatePath As String, ByVal globalPath As String)
        MyBase.New(privatePath, globalPath, "TestTool")
        PrivateConfig = New TestPrivateOptions
        _Options.AddPrivateOption(PrivateConfig)
        _Options.InitializePrivate()
    End Sub

    Public Property PrivateConfig As TestPrivateOptions
End Class

Public Class TestDialog
    Inherits Form
    Implements IDialog

    Private _Info As IDialog.DialogDisplayInformation

    Public Sub New()
        StartPosition = FormStartPosition.Manual
        Location = New Drawing.Point(123, 45)
        Size = New Drawing.Size(200, 100)
        ShowInTaskbar = False
    End Sub

    Public Sub SetDialogInfo(CHandler As CommandHandler, DInfo As IDialog.DialogDisplayInformation) Implements IDialog.SetDialogInfo
        _Info = DInfo
    End Sub

    Public Function GetDialogInfo(CHandler As CommandHandler) As IDialog.DialogDisplayInformation Implements IDialog.GetDialogInfo
        _Info.Left = Left
        _Info.Top = Top
        Return _Info
    End Function

    Public Sub UpdateFormDisplay() Implements IDialog.UpdateFormDisplay
    End Sub
End Class

Public Class TestBehavior
    Inherits StandardCommandBehavior

    Public InitStepCalls As Integer
    Public DialogVisibleInInitStep As Boolean
    Public ShowDialogInInitStep As Boolean = True
    Public InitDialogIndexes As New List(Of Integer)
    Public InitDialogForms As New List(Of Form)
    Public Steps As New List(Of Integer)
    Public Clicks As New List(Of String)
    Public ThrowInInitCommandBar As Boolean

    Public Overrides Function InitStep(BH As BehaviorHandler) As BehaviorHandler.EStateResult
        InitStepCalls += 1
        BH.UserPrompt = "Pick an element"
        If ShowDialogInInitStep Then
            BH.FormHiddenBySteps = False
            BH.ActivateDialog(0)
            DialogVisibleInInitStep = BH.Parent.ActiveDialog.Form.Visible
        End If
        Return BH.SwitchState(BehaviorHandler.ESwitchTransition.NextStep)
    End Function

    Public Overrides Function SwitchFunction(BH As BehaviorHandler, NewStep As Integer, ByRef SwitchToStep As Integer) As BehaviorHandler.EStateResult
        Steps.Add(NewStep)
        If NewStep = 0 Then Return BehaviorHandler.EStateResult.Terminate
        Return BehaviorHandler.EStateResult.FunctionPerformed
    End Function

    Public Overrides Sub InitDialog(CmdHandler As CommandHandler, DialogIndex As Integer)
        InitDialogIndexes.Add(DialogIndex)
        InitDialogForms.Add(CmdHandler.Dialogs(DialogIndex).Form)
    End Sub

    Public Overrides Sub SaveDialog(CmdHandler As CommandHandler, DialogIndex As Integer, DialogInfo As IDialog.DialogDisplayInformation)
        Dim opts As TestOptions = CType(CmdHandler.ToolOptions, TestOptions)
        opts.PrivateConfig.ToolForm1Left = DialogInfo.Left
        opts.PrivateConfig.ToolForm1Top = DialogInfo.Top
    End Sub

    Public Overrides Sub InitCommandBar(CmdHandler As CommandHandler)
        If ThrowInInitCommandBar Then Throw New InvalidOperationException("command bar setup failed")
        Dim group As New CommandBarGroup(CmdHandler.CommandBar, "Actions")
        Dim apply As New CommandBarButton("Apply", group)
        apply.Text = "Apply"
    End Sub

    Public Overrides Function MouseClickFunction(BH As BehaviorHandler, sButton As Short, sShift As Short, dX As Double, dY As Double, dZ As Double, lKeyPointType As Integer, pGraphicDispatch As Object) As BehaviorHandler.EStateResult
        Clicks.Add(String.Format("{0} {1} {2} {3} {4}", sButton, dX, dY, dZ, pGraphicDispatch))
        Return BehaviorHandler.EStateResult.FunctionPerformed
    End Function
End Class

Public Class TestCommands
    Inherits ToolCommandsBase

    Public Sub New(ByVal behavior As TestBehavior, ByVal ParamArray dialogTypes() As Type)
        Dim def As New CommandDefinition(0) With {
            .CommandText = "Test command",
            .RunAndTerminate = False,
            .DoDialog = True,
            .DoMouseEvents = True,
            .Behavior = behavior}
        def.DialogTypes.AddRange(dialogTypes)
        _CommandDefinitions.Add(def)
    End Sub
End Class
