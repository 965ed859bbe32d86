''' <summary>
''' The tool info dialog of the License Manager: a list of the name/value rows FrmMain puts into
''' GlobalInfo, the help link, and the command list of one tool (SetupCommandList) or the list of
''' all tools (SetupToolList). FrmMain fills GlobalInfo, Text, HelpLink and StartLink first and then
''' calls one of the Setup methods, which builds the view, before ShowDialog.
''' </summary>
Friend Class ToolInfo
    Inherits Form

    Friend ReadOnly Property GlobalInfo As New List(Of ToolGlobalInfoHelper)
    Friend Property ProgramOptions As MyProgramOptions
    Friend Property HelpLink As String = ""
    Friend Property StartLink As String = ""

    Private WithEvents LvwInfo As New ListView
    Private WithEvents LnkHelp As New LinkLabel
    Private LblList As New Label
    Private LvwList As New ListView
    Private PnlButtons As New Panel
    Private WithEvents BtnClose As New Button

    Public Sub New()
        Me.Size = New Size(640, 480)
        Me.MinimumSize = New Size(400, 300)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False

        For Each Lvw As ListView In {LvwInfo, LvwList}
            Lvw.View = View.Details
            Lvw.FullRowSelect = True
            Lvw.GridLines = True
            Lvw.HideSelection = False
        Next
        LvwInfo.Dock = DockStyle.Top
        LvwInfo.Height = 170
        LvwInfo.HeaderStyle = ColumnHeaderStyle.None
        LnkHelp.Dock = DockStyle.Top
        LnkHelp.Height = 22
        LnkHelp.TextAlign = ContentAlignment.MiddleLeft
        LblList.Dock = DockStyle.Top
        LblList.Height = 22
        LblList.TextAlign = ContentAlignment.BottomLeft
        LvwList.Dock = DockStyle.Fill
        PnlButtons.Dock = DockStyle.Bottom
        PnlButtons.Height = 40
        BtnClose.Size = New Size(88, 28)
        BtnClose.Anchor = AnchorStyles.Right Or AnchorStyles.Top
        BtnClose.Location = New Point(PnlButtons.Width - BtnClose.Width - 8, 6)
        BtnClose.DialogResult = DialogResult.OK
        PnlButtons.Controls.Add(BtnClose)

        ' Docking runs from the last added control to the first, so the filling list comes first.
        Me.Controls.Add(LvwList)
        Me.Controls.Add(LblList)
        Me.Controls.Add(LnkHelp)
        Me.Controls.Add(LvwInfo)
        Me.Controls.Add(PnlButtons)
        Me.AcceptButton = BtnClose
        Me.CancelButton = BtnClose
    End Sub

    ''' <summary>
    ''' Shows the info rows, the help link and the command list of one tool.
    ''' </summary>
    Friend Sub SetupCommandList(commands As List(Of ToolCommandInfoHelper), nls As VALRETIA.Framework.Text.NLS)
        SetupInfo(nls)
        LblList.Text = GetText(nls, "ToolsInfo.ToolCommands", "Commands")
        SetColumns(nls, "ColID:ID", "ColCommand:Command", "ColDescription:Description", "ColMessage:Status bar",
                   "ColGroup:Group", "ColIcon:Icon", "ColStyle:Style")
        For Each Cmd As ToolCommandInfoHelper In commands
            LvwList.Items.Add(New ListViewItem(New String() {Cmd.ID.ToString, Cmd.Command, Cmd.Description, Cmd.Message,
                                                            Cmd.Group, Cmd.Icon, Cmd.Style.ToString}))
        Next
        LvwList.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
    End Sub

    ''' <summary>
    ''' Shows the info rows, the release help link and the list of all tools.
    ''' </summary>
    Friend Sub SetupToolList(tools As List(Of SEAddinToolInfo), nls As VALRETIA.Framework.Text.NLS)
        SetupInfo(nls)
        LblList.Text = GetText(nls, "ToolsInfo.ToolList", "Tools")
        SetColumns(nls, "ColID:ID", "ColTool:Tool", "ColSEVersion:SE version", "ColFileVersion:File version",
                   "ColFile:File", "ColEnabled:Enabled", "ColLicense:License")
        For Each Tool As SEAddinToolInfo In tools
            LvwList.Items.Add(New ListViewItem(New String() {Tool.SEToolInfo.ToolIndex.ToString, Tool.SEToolInfo.ToolName,
                                                            Tool.SEToolInfo.ToolSEVersion.ToString, Tool.FileVersion, Tool.AsmName,
                                                            Tool.Enabled.ToString, Tool.LicenseStatus.ToString}))
        Next
        LvwList.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
    End Sub

    Private Sub SetupInfo(nls As VALRETIA.Framework.Text.NLS)
        LvwInfo.Items.Clear()
        LvwInfo.Columns.Clear()
        LvwInfo.Columns.Add(GetText(nls, "ToolsInfo.ColName", "Name"), 160)
        LvwInfo.Columns.Add(GetText(nls, "ToolsInfo.ColValue", "Value"), 440)
        For Each Row As ToolGlobalInfoHelper In GlobalInfo
            LvwInfo.Items.Add(New ListViewItem(New String() {Row.Name, Row.Value}))
        Next
        ' An empty help URL shows "??" and the start link, as FrmMain puts it into the rows.
        If HelpLink <> "" Then
            LnkHelp.Text = HelpLink
        Else
            LnkHelp.Text = "??" & StartLink
        End If
        LnkHelp.Enabled = (HelpLink <> "" Or StartLink <> "")
        BtnClose.Text = GetText(nls, "ToolsInfo.BtnClose", "Close")
        LvwList.Items.Clear()
        LvwList.Columns.Clear()
    End Sub

    ''' <summary>Columns given as "NLSKey:Default text", the key in section ToolsInfo.</summary>
    Private Sub SetColumns(nls As VALRETIA.Framework.Text.NLS, ParamArray columns() As String)
        For Each Col As String In columns
            Dim Parts() As String = Col.Split(":"c)
            LvwList.Columns.Add(GetText(nls, "ToolsInfo." & Parts(0), Parts(1)))
        Next
    End Sub

    Private Function GetText(nls As VALRETIA.Framework.Text.NLS, key As String, defaultText As String) As String
        Dim Rc As Integer
        If nls Is Nothing Then Return defaultText
        Dim Text As String = nls.GetNLString(key, Rc)
        If Rc > 0 Then Return defaultText
        Return Text
    End Function

    Private Sub LnkHelp_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LnkHelp.LinkClicked
        Dim Url As String = HelpLink
        If Url = "" Then Url = StartLink
        If Url = "" Then Return
        Try
            Help.ShowHelp(Me, Url)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

End Class
