#Region "Namespaces"
Imports General = VALRETIA.Framework.General
Imports WindowsFormHelper = VALRETIA.Framework.WindowsFormHelper
Imports VALRETIATool
Imports SolidEdgeFramework
#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LngSelect
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LngSelect))
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.ToolImage = New System.Windows.Forms.PictureBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CboLanguages = New System.Windows.Forms.ComboBox()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.BtnAbort = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTipTool = New System.Windows.Forms.ToolTip(Me.components)
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.ToolImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FlowLayoutPanel1.Controls.Add(Me.ToolImage)
        Me.FlowLayoutPanel1.Controls.Add(Me.CheckBox1)
        Me.FlowLayoutPanel1.Controls.Add(Me.CboLanguages)
        Me.FlowLayoutPanel1.Controls.Add(Me.BtnOK)
        Me.FlowLayoutPanel1.Controls.Add(Me.BtnAbort)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(316, 40)
        Me.FlowLayoutPanel1.TabIndex = 0
        Me.FlowLayoutPanel1.WrapContents = False
        '
        'ToolImage
        '
        Me.ToolImage.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ToolImage.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.ToolImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ToolImage.Image = Global.VALRETIA.SETool.LngSw.My.Resources.Resources.Language
        Me.ToolImage.Location = New System.Drawing.Point(3, 1)
        Me.ToolImage.Margin = New System.Windows.Forms.Padding(3, 1, 1, 1)
        Me.ToolImage.Name = "ToolImage"
        Me.ToolImage.Size = New System.Drawing.Size(42, 36)
        Me.ToolImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.ToolImage.TabIndex = 3
        Me.ToolImage.TabStop = False
        '
        'CheckBox1
        '
        Me.CheckBox1.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.CheckBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox1.Image = CType(resources.GetObject("CheckBox1.Image"), System.Drawing.Image)
        Me.CheckBox1.Location = New System.Drawing.Point(49, 3)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(30, 30)
        Me.CheckBox1.TabIndex = 4
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CboLanguages
        '
        Me.CboLanguages.FormattingEnabled = True
        Me.CboLanguages.Location = New System.Drawing.Point(85, 9)
        Me.CboLanguages.Margin = New System.Windows.Forms.Padding(3, 9, 3, 3)
        Me.CboLanguages.Name = "CboLanguages"
        Me.CboLanguages.Size = New System.Drawing.Size(75, 21)
        Me.CboLanguages.TabIndex = 0
        Me.CboLanguages.Text = "undefined"
        '
        'BtnOK
        '
        Me.BtnOK.Location = New System.Drawing.Point(166, 6)
        Me.BtnOK.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(65, 28)
        Me.BtnOK.TabIndex = 1
        Me.BtnOK.Text = "Appliquer"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'BtnAbort
        '
        Me.BtnAbort.CausesValidation = False
        Me.BtnAbort.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnAbort.Location = New System.Drawing.Point(237, 6)
        Me.BtnAbort.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.BtnAbort.Name = "BtnAbort"
        Me.BtnAbort.Size = New System.Drawing.Size(67, 28)
        Me.BtnAbort.TabIndex = 5
        Me.BtnAbort.Text = "Abort"
        Me.BtnAbort.UseVisualStyleBackColor = True
        '
        'LngSelect
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.CancelButton = Me.BtnAbort
        Me.ClientSize = New System.Drawing.Size(316, 40)
        Me.ControlBox = False
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(330, 100)
        Me.MinimizeBox = False
        Me.Name = "LngSelect"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "test"
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        CType(Me.ToolImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents ToolImage As PictureBox
    Friend WithEvents CboLanguages As ComboBox
    Friend WithEvents BtnOK As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ToolTipTool As ToolTip
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents BtnAbort As Button
End Class
