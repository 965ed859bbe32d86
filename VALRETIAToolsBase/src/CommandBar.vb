''' <summary>
''' The floating command bar of a command: groups
''' of buttons, check buttons and combo boxes on a CommandBarForm. The handler creates one for every
''' command; a form is only built for commands with DoCommandBar. Its position is kept in the common
''' command bar options (ConfigFileName).
''' </summary>
Public Class CommandBar

    ''' <summary>
    ''' Name of the options file shared by the command bars of all tools.
    ''' </summary>
    Public Shared ReadOnly Property ConfigFileName As String = "VALRETIA_CommandBar"

    Private _Parent As CommandHandler
    Private _Groups As New List(Of CommandBarGroup)
    Private _Form As CommandBarForm

    Public Sub New(ByVal parent As CommandHandler)
        _Parent = parent
        DisplayInfo = New IDialog.DialogDisplayInformation
    End Sub

    Public ReadOnly Property Parent() As CommandHandler
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property MyApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _Parent.SEApplication
        End Get
    End Property

    ''' <summary>
    ''' Position and floating state of the bar.
    ''' </summary>
    Public Property DisplayInfo As IDialog.DialogDisplayInformation

    Public ReadOnly Property Groups() As List(Of CommandBarGroup)
        Get
            Return _Groups
        End Get
    End Property

    ''' <summary>
    ''' Full name of the image shown at the left end of the bar.
    ''' </summary>
    Public Property ToolImageFile As String = ""

    Public Property ElementBackColor As Color = SystemColors.Window
    Public Property ElementMouseOverColor As Color = Color.LightSteelBlue
    Public Property ElementSelectedColor As Color = Color.LightSkyBlue
    Public Property ElementDisabledColor As Color = SystemColors.Control

    ''' <summary>
    ''' A language key in the tool's language; a text that is no key comes back as it is (NLS).
    ''' </summary>
    Public Function Translate(ByVal key As String) As String
        Dim rc As Integer = 0
        If _Parent Is Nothing OrElse _Parent.ToolNls Is Nothing OrElse String.IsNullOrEmpty(key) Then Return key
        Return _Parent.ToolNls.GetNLString(key, rc)
    End Function

    ''' <summary>
    ''' Takes the given display information; Nothing reads it from the common command bar options.
    ''' </summary>
    Public Sub SetDialogInfo(ByVal CHandler As CommandHandler, ByVal DInfo As IDialog.DialogDisplayInformation)
        If DInfo IsNot Nothing Then
            DisplayInfo = DInfo
        ElseIf CHandler IsNot Nothing AndAlso CHandler.ToolOptions IsNot Nothing AndAlso CHandler.ToolOptions.CommonCommandBarConfig IsNot Nothing Then
            With CHandler.ToolOptions.CommonCommandBarConfig
                DisplayInfo.DialogFloating = .Floating
                DisplayInfo.Left = .TBLeft
                DisplayInfo.Top = .TBTop
            End With
        End If
    End Sub

    ''' <summary>
    ''' Writes the display information back to the common command bar options and returns it.
    ''' </summary>
    Public Function GetDialogInfo(ByVal CHandler As CommandHandler) As IDialog.DialogDisplayInformation
        If CHandler IsNot Nothing AndAlso CHandler.ToolOptions IsNot Nothing AndAlso CHandler.ToolOptions.CommonCommandBarConfig IsNot Nothing Then
            With CHandler.ToolOptions.CommonCommandBarConfig
                .Floating = DisplayInfo.DialogFloating
                .TBLeft = DisplayInfo.Left
                .TBTop = DisplayInfo.Top
            End With
        End If
        Return DisplayInfo
    End Function

    ''' <summary>
    ''' Creates the form with the tool image and the groups' controls.
    ''' </summary>
    Public Sub BuildForm()
        If _Form IsNot Nothing Then Return
        _Form = New CommandBarForm
        _Form.MyCommandBar = Me
        _Form.ValretiaCommandBarControl1.SetToolImage(ToolImageFile)
        _Form.ValretiaCommandBarControl1.LayoutElements(New List(Of CommandBarElement))
        Dim width As Integer = _Form.ValretiaCommandBarControl1.Width
        For Each grp As CommandBarGroup In _Groups
            grp.PBUCBControl.LayoutElements(grp.Elements)
            _Form.FlowLayoutPanel1.Controls.Add(grp.PBUCBControl)
            width += grp.PBUCBControl.Width
        Next
        _Form.Width = width + 4
    End Sub

    Public Sub Show()
        If _Form Is Nothing Then BuildForm()
        _Form.Show()
    End Sub

    Public Sub Hide()
        If _Form IsNot Nothing Then _Form.Hide()
    End Sub

    Public ReadOnly Property Visible() As Boolean
        Get
            Return _Form IsNot Nothing AndAlso _Form.Visible
        End Get
    End Property

    Public Property TopMost() As Boolean
        Get
            Return _Form IsNot Nothing AndAlso _Form.TopMost
        End Get
        Set(ByVal value As Boolean)
            If _Form IsNot Nothing Then _Form.TopMost = value
        End Set
    End Property

    ''' <summary>
    ''' Closes the form (its position goes to DisplayInfo); the groups stay.
    ''' </summary>
    Public Sub RemoveForm()
        If _Form Is Nothing Then Return
        Try
            _Form.Close()
            _Form.Dispose()
        Finally
            _Form = Nothing
        End Try
    End Sub

End Class
