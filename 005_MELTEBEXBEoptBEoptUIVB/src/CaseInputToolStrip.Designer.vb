<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CaseInputToolStrip
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tslAnalysis = New System.Windows.Forms.ToolStripLabel()
        Me.tscbAnalysis = New System.Windows.Forms.ToolStripComboBox()
        Me.tslRefBldg = New System.Windows.Forms.ToolStripLabel()
        Me.tscbRefBldg = New MELTEBEX.BEopt.BEoptCommon.BEoptToolStripComboBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tslAnalysis
        '
        Me.tslAnalysis.Font = Me.Font
        Me.tslAnalysis.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tslAnalysis.Name = "tslAnalysis"
        Me.tslAnalysis.Size = New System.Drawing.Size(71, 24)
        Me.tslAnalysis.Text = "Analysis:"
        '
        'tscbAnalysis
        '
        Me.tscbAnalysis.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscbAnalysis.Font = Me.Font
        Me.tscbAnalysis.Items.AddRange(New Object() {"Design", "Parametric", "Optimization"})
        Me.tscbAnalysis.Name = "tscbAnalysis"
        Me.tscbAnalysis.Size = New System.Drawing.Size(121, 28)
        Me.tscbAnalysis.ToolTipText = "Analysis modes: individual building designs (Design), combinations (Parametric), " &
    "or cost-optimal search (Optimization)"
        '
        'tslRefBldg
        '
        Me.tslRefBldg.Font = Me.Font
        Me.tslRefBldg.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tslRefBldg.Name = "tslRefBldg"
        Me.tslRefBldg.Size = New System.Drawing.Size(100, 24)
        Me.tslRefBldg.Text = "   Reference:"
        '
        'tscbRefBldg
        '
        Me.tscbRefBldg.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscbRefBldg.Font = Me.Font
        Me.tscbRefBldg.Name = "tscbRefBldg"
        Me.tscbRefBldg.Size = New System.Drawing.Size(160, 28)
        Me.tscbRefBldg.ToolTipText = "The reference affects energy savings and incremental costs on the output screen"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslAnalysis, Me.tscbAnalysis, Me.tslRefBldg, Me.tscbRefBldg})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(955, 28)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "InputToolStrip"
        '
        'CaseInputToolStrip
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "CaseInputToolStrip"
        Me.Size = New System.Drawing.Size(955, 25)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tslAnalysis As ToolStripLabel
    Friend WithEvents tscbAnalysis As ToolStripComboBox
    Friend WithEvents tslRefBldg As ToolStripLabel
    Friend WithEvents tscbRefBldg As BEoptCommon.BEoptToolStripComboBox
    Friend WithEvents ToolStrip1 As ToolStrip
End Class
