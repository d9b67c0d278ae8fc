Partial Class BEopt_MainForm
    Inherits System.Windows.Forms.Form


    Private WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sbr_SelectedPoint As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents internalRateOfReturnToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Private WithEvents modifiedInternalRateOfReturnToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents BEoptHelpToolStripMenuItem As Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator17 As ToolStripSeparator
    Friend WithEvents HelpToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents RecentFilesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UnlockLibraryToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BASolutionCenterToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenTempDirToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem3 As ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem4 As ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem5 As ToolStripMenuItem
    Friend WithEvents BEoptWebsiteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EnergyRelatedCostsNetPresentValueToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EnergyRelatedCostsLifeCycleCostToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CO2EmissionsLbsyrToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CO2SavingsLbsyrToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CO2SavingsyrToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PauseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents tsbPause As System.Windows.Forms.ToolStripButton
    Friend WithEvents SimplePaybackyrsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ModifiedPaybackyrsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LevelizedCostOfEnergykWhToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LoadsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DesignLoadsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GenerateSimulationInputFilesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ShowOptionSensitivityToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SetScaleToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ShowDifferencesOnlyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyImageToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyImageToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents CopyImageToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents SiteEnergyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyDataToolStripMenuItem1 As ToolStripMenuItem
End Class
