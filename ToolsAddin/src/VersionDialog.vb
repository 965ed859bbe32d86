' Shows a notice of a newer release, with a download link and a box for hiding future notices. The
' caller fills NewVersion and NewSeVersion before showing the form. On load, a real CAD update
' string takes precedence; otherwise the tools version text is shown and the link is taken from
' the translated download links. Clicking the form or the button closes it with OK.
Imports VALRETIA_Framework
Friend Class VersionDialog
    Private _NewVersion As String
    
    Private _NewSeVersion As String
    Public Property NewVersion() As String
        Get
            Return _NewVersion
        End Get
        Set(ByVal value As String)
            _NewVersion = value
        End Set
    End Property

    Public Property NewSeVersion() As String
        Get
            Return _NewSeVersion
        End Get
        Set(ByVal value As String)
            _NewSeVersion = value
        End Set
    End Property


    Private Sub VersionDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Language Support
        Dim outInt As Integer
        Me.ChkHideThisDialog.Text = SECommands.MyNLS.GetNLString("ToolsAddin.HideVersionDialog", outInt)

        ' "?" is the placeholder ToolVersionInfo puts in its outputs before anything is read, so
        ' it is filtered out like an empty string.
        If Not String.IsNullOrEmpty(NewSeVersion) AndAlso NewSeVersion <> "?" Then
            Me.LblUpdateLink.Text = SECommands.MyNLS.GetNLString("ToolsAddin.DownLoadLinkSE", outInt)
            Me.TxtVersionInfo.Text = SECommands.MyNLS.GetNLString("ToolsAddin.NewerSEVersionDetected", outInt, NewSeVersion)
            Exit Sub
        End If

        Me.TxtVersionInfo.Text = SECommands.MyNLS.GetNLString("ToolsAddin.NewerVersionDetected", outInt, NewVersion)
        ' The first translated link starting with InternetHelper.ToolsBaseURL becomes the link
        ' text, which LblUpdateLink_LinkClicked passes unchanged to Process.Start.
        Dim lstLinks As List(Of String) = SECommands.MyNLS.TranslateList("ToolsAddin", "DownLoadLink")

        For Each strURL As String In lstLinks

            If strURL.StartsWith(InternetHelper.ToolsBaseURL) Then
                Me.LblUpdateLink.Text = strURL
                Exit Sub
            End If
        Next

    End Sub

    Private Sub ChkHideThisDialog_CheckedChanged(sender As Object, e As EventArgs) Handles ChkHideThisDialog.CheckedChanged
        ' Runs on every toggle and passes the inverse of Checked.
        ToolsPreferences.ChangeUserVersionMessageHidden(Not ChkHideThisDialog.Checked)
    End Sub

    Private Sub LblUpdateLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LblUpdateLink.LinkClicked
        Process.Start(LblUpdateLink.Text)
    End Sub

    Private Sub VersionDialog_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        ' Setting DialogResult on a form shown modally closes it.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
