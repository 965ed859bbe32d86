<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Wird vom Windows Form Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.WindowFloat = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.DataGridTol = New System.Windows.Forms.DataGridView()
        Me.ImagesPin = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.DataGridTol, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WindowFloat})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(8, 2, 0, 2)
        Me.MenuStrip1.Size = New System.Drawing.Size(496, 24)
        Me.MenuStrip1.TabIndex = 7
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'WindowFloat
        '
        Me.WindowFloat.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.WindowFloat.Checked = True
        Me.WindowFloat.CheckOnClick = True
        Me.WindowFloat.CheckState = System.Windows.Forms.CheckState.Checked
        Me.WindowFloat.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.WindowFloat.Name = "WindowFloat"
        Me.WindowFloat.Size = New System.Drawing.Size(12, 20)
        Me.WindowFloat.Text = "Top"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.RadioButton2)
        Me.Panel1.Controls.Add(Me.RadioButton1)
        Me.Panel1.Controls.Add(Me.RadioButton3)
        Me.Panel1.Controls.Add(Me.RadioButton4)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 24)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(496, 65)
        Me.Panel1.TabIndex = 11
        '
        'RadioButton2
        '
        Me.RadioButton2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.RadioButton2.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton2.BackColor = System.Drawing.SystemColors.Window
        Me.RadioButton2.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDarkDark
        Me.RadioButton2.FlatAppearance.BorderSize = 2
        Me.RadioButton2.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
        Me.RadioButton2.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.RadioButton2.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control
        Me.RadioButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton2.Location = New System.Drawing.Point(383, 6)
        Me.RadioButton2.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(80, 49)
        Me.RadioButton2.TabIndex = 1
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "RadioButton2"
        Me.RadioButton2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RadioButton2.UseVisualStyleBackColor = False
        '
        'RadioButton1
        '
        Me.RadioButton1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.RadioButton1.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton1.BackColor = System.Drawing.SystemColors.Window
        Me.RadioButton1.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDarkDark
        Me.RadioButton1.FlatAppearance.BorderSize = 2
        Me.RadioButton1.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
        Me.RadioButton1.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.RadioButton1.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control
        Me.RadioButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton1.Location = New System.Drawing.Point(291, 6)
        Me.RadioButton1.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(80, 49)
        Me.RadioButton1.TabIndex = 1
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "RadioButton1"
        Me.RadioButton1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RadioButton1.UseVisualStyleBackColor = False
        '
        'RadioButton3
        '
        Me.RadioButton3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.RadioButton3.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton3.BackColor = System.Drawing.SystemColors.Window
        Me.RadioButton3.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDarkDark
        Me.RadioButton3.FlatAppearance.BorderSize = 2
        Me.RadioButton3.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
        Me.RadioButton3.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.RadioButton3.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control
        Me.RadioButton3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton3.Location = New System.Drawing.Point(197, 5)
        Me.RadioButton3.Margin = New System.Windows.Forms.Padding(7, 6, 7, 6)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(80, 49)
        Me.RadioButton3.TabIndex = 1
        Me.RadioButton3.TabStop = True
        Me.RadioButton3.Text = "RadioButton3"
        Me.RadioButton3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RadioButton3.UseVisualStyleBackColor = False
        '
        'RadioButton4
        '
        Me.RadioButton4.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.RadioButton4.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton4.BackColor = System.Drawing.SystemColors.Window
        Me.RadioButton4.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDarkDark
        Me.RadioButton4.FlatAppearance.BorderSize = 2
        Me.RadioButton4.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
        Me.RadioButton4.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.RadioButton4.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control
        Me.RadioButton4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton4.ImageKey = "(Keine)"
        Me.RadioButton4.Location = New System.Drawing.Point(133, 5)
        Me.RadioButton4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(80, 49)
        Me.RadioButton4.TabIndex = 0
        Me.RadioButton4.TabStop = True
        Me.RadioButton4.Text = "RadioButton4"
        Me.RadioButton4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RadioButton4.UseCompatibleTextRendering = True
        Me.RadioButton4.UseVisualStyleBackColor = False
        '
        'DataGridTol
        '
        Me.DataGridTol.AllowUserToAddRows = False
        Me.DataGridTol.AllowUserToDeleteRows = False
        Me.DataGridTol.AllowUserToResizeColumns = False
        Me.DataGridTol.AllowUserToResizeRows = False
        Me.DataGridTol.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGridTol.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridTol.CausesValidation = False
        Me.DataGridTol.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.DataGridTol.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridTol.ColumnHeadersVisible = False
        Me.DataGridTol.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridTol.Enabled = False
        Me.DataGridTol.Location = New System.Drawing.Point(0, 108)
        Me.DataGridTol.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DataGridTol.MultiSelect = False
        Me.DataGridTol.Name = "DataGridTol"
        Me.DataGridTol.ReadOnly = True
        Me.DataGridTol.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.DataGridTol.RowHeadersVisible = False
        Me.DataGridTol.RowTemplate.Height = 24
        Me.DataGridTol.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DataGridTol.Size = New System.Drawing.Size(483, 309)
        Me.DataGridTol.TabIndex = 15
        '
        'ImagesPin
        '
        Me.ImagesPin.ImageStream = CType(resources.GetObject("ImagesPin.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImagesPin.TransparentColor = System.Drawing.Color.Transparent
        Me.ImagesPin.Images.SetKeyName(0, "Pushpin_In.png")
        Me.ImagesPin.Images.SetKeyName(1, "Pushpin_out.png")
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ClientSize = New System.Drawing.Size(496, 430)
        Me.Controls.Add(Me.DataGridTol)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(10, 56)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.Text = "Form1"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.DataGridTol, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents WindowFloat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents DataGridTol As System.Windows.Forms.DataGridView
    Friend WithEvents ImagesPin As System.Windows.Forms.ImageList
End Class
