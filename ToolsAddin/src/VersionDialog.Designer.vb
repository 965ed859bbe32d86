<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VersionDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VersionDialog))
        Me.ChkHideThisDialog = New System.Windows.Forms.CheckBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.LblUpdateLink = New System.Windows.Forms.LinkLabel()
        Me.TxtVersionInfo = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ChkHideThisDialog
        '
        resources.ApplyResources(Me.ChkHideThisDialog, "ChkHideThisDialog")
        Me.ChkHideThisDialog.BackColor = System.Drawing.Color.Transparent
        Me.ChkHideThisDialog.Name = "ChkHideThisDialog"
        Me.ChkHideThisDialog.UseVisualStyleBackColor = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'LblUpdateLink
        '
        resources.ApplyResources(Me.LblUpdateLink, "LblUpdateLink")
        Me.LblUpdateLink.BackColor = System.Drawing.Color.Transparent
        Me.LblUpdateLink.Name = "LblUpdateLink"
        Me.LblUpdateLink.TabStop = True
        Me.LblUpdateLink.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'TxtVersionInfo
        '
        Me.TxtVersionInfo.BackColor = System.Drawing.SystemColors.Info
        Me.TxtVersionInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtVersionInfo.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.TxtVersionInfo, "TxtVersionInfo")
        Me.TxtVersionInfo.Name = "TxtVersionInfo"
        Me.TxtVersionInfo.ShortcutsEnabled = False
        Me.TxtVersionInfo.TabStop = False
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'VersionDialog
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TxtVersionInfo)
        Me.Controls.Add(Me.LblUpdateLink)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.ChkHideThisDialog)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "VersionDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ChkHideThisDialog As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LblUpdateLink As System.Windows.Forms.LinkLabel
    Friend WithEvents TxtVersionInfo As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
