<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class CommandBarForm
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
        Me.components = New System.ComponentModel.Container()
        Me.ToolTipTool = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTipControls = New System.Windows.Forms.ToolTip(Me.components)
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.ValretiaCommandBarControl1 = New VALRETIA.ToolsBase.CommandBarGroupControl()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolTipTool
        '
        '
        'ToolTipControls
        '
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FlowLayoutPanel1.Controls.Add(Me.ValretiaCommandBarControl1)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(488, 67)
        Me.FlowLayoutPanel1.TabIndex = 1
        '
        'ValretiaCommandBarControl1
        '
        Me.ValretiaCommandBarControl1.BackColor = System.Drawing.SystemColors.Window
        Me.ValretiaCommandBarControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.ValretiaCommandBarControl1.Location = New System.Drawing.Point(0, 0)
        Me.ValretiaCommandBarControl1.Margin = New System.Windows.Forms.Padding(0)
        Me.ValretiaCommandBarControl1.MinimumSize = New System.Drawing.Size(0, 40)
        Me.ValretiaCommandBarControl1.Name = "ValretiaCommandBarControl1"
        Me.ValretiaCommandBarControl1.Size = New System.Drawing.Size(244, 40)
        Me.ValretiaCommandBarControl1.TabIndex = 0
        '
        'CommandBarForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(488, 67)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "CommandBarForm"
        Me.ShowInTaskbar = False
        Me.Text = "ToolBarForm"
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTipTool As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTipControls As System.Windows.Forms.ToolTip
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ValretiaCommandBarControl1 As VALRETIA.ToolsBase.CommandBarGroupControl

End Class
