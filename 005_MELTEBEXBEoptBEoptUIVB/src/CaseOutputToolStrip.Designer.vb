<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CaseOutputToolStrip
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CaseOutputToolStrip))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tslSelect = New System.Windows.Forms.ToolStripLabel()
        Me.tscbSelect = New MELTEBEX.BEopt.BEoptCommon.BEoptToolStripComboBox()
        Me.tslTools = New System.Windows.Forms.ToolStripLabel()
        Me.tsbGenerateTimeseriesOutput = New System.Windows.Forms.ToolStripButton()
        Me.tsbExportPoint = New System.Windows.Forms.ToolStripButton()
        Me.GenerateSimulationInputFiles = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Font = Me.Font
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslSelect, Me.tscbSelect, Me.tslTools, Me.tsbGenerateTimeseriesOutput, Me.GenerateSimulationInputFiles, Me.tsbExportPoint})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(529, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "OutputToolStrip"
        '
        'tslSelect
        '
        Me.tslSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tslSelect.Image = CType(resources.GetObject("tslSelect.Image"), System.Drawing.Image)
        Me.tslSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tslSelect.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tslSelect.Name = "tslSelect"
        Me.tslSelect.Size = New System.Drawing.Size(41, 21)
        Me.tslSelect.Text = "Select:"
        '
        'tscbSelect
        '
        Me.tscbSelect.ComboBox.Font = Me.Font
        Me.tscbSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tscbSelect.Name = "tscbSelect"
        Me.tscbSelect.Size = New System.Drawing.Size(121, 25)
        Me.tscbSelect.ToolTipText = "Select a specific point from the Cost/Energy graph"
        '
        'tslTools
        '
        Me.tslTools.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tslTools.Image = CType(resources.GetObject("tslTools.Image"), System.Drawing.Image)
        Me.tslTools.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tslTools.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.tslTools.Name = "tslTools"
        Me.tslTools.Size = New System.Drawing.Size(48, 21)
        Me.tslTools.Text = "   Tools:"
        '
        'tsbGenerateTimeseriesOutput
        '
        Me.tsbGenerateTimeseriesOutput.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbGenerateTimeseriesOutput.Image = CType(resources.GetObject("tsbGenerateTimeseriesOutput.Image"), System.Drawing.Image)
        Me.tsbGenerateTimeseriesOutput.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbGenerateTimeseriesOutput.Name = "tsbGenerateTimeseriesOutput"
        Me.tsbGenerateTimeseriesOutput.Size = New System.Drawing.Size(23, 22)
        Me.tsbGenerateTimeseriesOutput.Text = "GenerateTimeseriesOutput"
        Me.tsbGenerateTimeseriesOutput.ToolTipText = "Generate Timeseries Output..."
        '
        'tsbExportPoint
        '
        Me.tsbExportPoint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbExportPoint.Image = CType(resources.GetObject("tsbExportPoint.Image"), System.Drawing.Image)
        Me.tsbExportPoint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExportPoint.Name = "tsbExportPoint"
        Me.tsbExportPoint.Size = New System.Drawing.Size(23, 22)
        Me.tsbExportPoint.Text = "ToolStripButton3"
        Me.tsbExportPoint.ToolTipText = "Export selected point(s) to new case..."
        '
        'GenerateSimulationInputFiles
        '
        Me.GenerateSimulationInputFiles.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.GenerateSimulationInputFiles.Image = CType(resources.GetObject("GenerateSimulationInputFiles.Image"), System.Drawing.Image)
        Me.GenerateSimulationInputFiles.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.GenerateSimulationInputFiles.Name = "GenerateSimulationInputFiles"
        Me.GenerateSimulationInputFiles.Size = New System.Drawing.Size(23, 22)
        Me.GenerateSimulationInputFiles.Text = "ToolStripButton1"
        Me.GenerateSimulationInputFiles.ToolTipText = "Generate HPXML/EnergyPlus files for selected point(s)..."
        '
        'CaseOutputToolStrip
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "CaseOutputToolStrip"
        Me.Size = New System.Drawing.Size(529, 25)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tscbSelect As BEoptCommon.BEoptToolStripComboBox
    Friend WithEvents tsbGenerateTimeseriesOutput As System.Windows.Forms.ToolStripButton
    Friend WithEvents tslSelect As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tslTools As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsbExportPoint As System.Windows.Forms.ToolStripButton
    Friend WithEvents GenerateSimulationInputFiles As System.Windows.Forms.ToolStripButton

End Class
