<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewValuesForm
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.LabelInfo = New System.Windows.Forms.Label()
        Me.LblValue1 = New System.Windows.Forms.Label()
        Me.TBoxValue1 = New System.Windows.Forms.TextBox()
        Me.LblValue2 = New System.Windows.Forms.Label()
        Me.TBoxValue2 = New System.Windows.Forms.TextBox()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.LabelInfo)
        Me.FlowLayoutPanel1.Controls.Add(Me.LblValue1)
        Me.FlowLayoutPanel1.Controls.Add(Me.TBoxValue1)
        Me.FlowLayoutPanel1.Controls.Add(Me.LblValue2)
        Me.FlowLayoutPanel1.Controls.Add(Me.TBoxValue2)
        Me.FlowLayoutPanel1.Controls.Add(Me.BtnOK)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(-1, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(10)
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(308, 183)
        Me.FlowLayoutPanel1.TabIndex = 1
        '
        'LabelInfo
        '
        Me.LabelInfo.AutoSize = True
        Me.LabelInfo.Location = New System.Drawing.Point(13, 10)
        Me.LabelInfo.Name = "LabelInfo"
        Me.LabelInfo.Padding = New System.Windows.Forms.Padding(5)
        Me.LabelInfo.Size = New System.Drawing.Size(49, 23)
        Me.LabelInfo.TabIndex = 1
        Me.LabelInfo.Text = "Label1"
        '
        'LblValue1
        '
        Me.LblValue1.AutoSize = True
        Me.LblValue1.Location = New System.Drawing.Point(13, 33)
        Me.LblValue1.Name = "LblValue1"
        Me.LblValue1.Padding = New System.Windows.Forms.Padding(10, 10, 10, 5)
        Me.LblValue1.Size = New System.Drawing.Size(45, 28)
        Me.LblValue1.TabIndex = 2
        Me.LblValue1.Text = "Key"
        '
        'TBoxValue1
        '
        Me.TBoxValue1.Location = New System.Drawing.Point(13, 64)
        Me.TBoxValue1.Name = "TBoxValue1"
        Me.TBoxValue1.Size = New System.Drawing.Size(263, 20)
        Me.TBoxValue1.TabIndex = 3
        '
        'LblValue2
        '
        Me.LblValue2.AutoSize = True
        Me.LblValue2.Location = New System.Drawing.Point(13, 87)
        Me.LblValue2.Name = "LblValue2"
        Me.LblValue2.Padding = New System.Windows.Forms.Padding(10, 10, 10, 5)
        Me.LblValue2.Size = New System.Drawing.Size(68, 28)
        Me.LblValue2.TabIndex = 4
        Me.LblValue2.Text = "PrimText"
        '
        'TBoxValue2
        '
        Me.TBoxValue2.Location = New System.Drawing.Point(13, 118)
        Me.TBoxValue2.Name = "TBoxValue2"
        Me.TBoxValue2.Size = New System.Drawing.Size(263, 20)
        Me.TBoxValue2.TabIndex = 5
        '
        'BtnOK
        '
        Me.BtnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnOK.Location = New System.Drawing.Point(201, 144)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(75, 23)
        Me.BtnOK.TabIndex = 6
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'NewValuesForm
        '
        Me.AcceptButton = Me.BtnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(307, 183)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "NewValuesForm"
        Me.Text = "Werte Eingeben"
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents LabelInfo As System.Windows.Forms.Label
    Friend WithEvents LblValue1 As System.Windows.Forms.Label
    Friend WithEvents TBoxValue1 As System.Windows.Forms.TextBox
    Friend WithEvents LblValue2 As System.Windows.Forms.Label
    Friend WithEvents TBoxValue2 As System.Windows.Forms.TextBox
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
