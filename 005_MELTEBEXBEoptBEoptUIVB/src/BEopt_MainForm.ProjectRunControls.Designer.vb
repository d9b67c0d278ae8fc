Partial Class BEopt_MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents FileToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QuitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RunToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RunToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GraphsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents OpenProjectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveProjectAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents NewProjectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseProjectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbNewProject As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbOpenProject As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSaveProject As System.Windows.Forms.ToolStripButton
    Friend WithEvents sbr_progress As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tspb_progress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsbAbort As System.Windows.Forms.ToolStripButton
    Friend WithEvents AbortToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents runTimer As System.Windows.Forms.Timer
    Friend WithEvents OptionManagerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearAllCasesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbCases As MELTEBEX.BEopt.BEoptUIVB.CaseTabControl
    Friend WithEvents TimeseriesOutputToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GenerateDetailedReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrHandleCountChecker As System.Windows.Forms.Timer
    Friend WithEvents cmsOptionManagement As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents OptionManagerContextToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BAHouseSimulationProtocolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExportToCaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChooseColumnsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NationalResidentialEfficiencyMeasuresDatabaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsGraphToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EndUseGraphToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CostEnergyGraphToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents graphTypeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
