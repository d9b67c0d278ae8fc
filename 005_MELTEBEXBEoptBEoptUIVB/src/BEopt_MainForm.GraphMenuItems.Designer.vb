Partial Class BEopt_MainForm
    Inherits System.Windows.Forms.Form

    Private WithEvents presentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents initialCostToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents graphDisplayToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents incrementalCostsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents copyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents exportDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents sourceEnergyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents utilityBillsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents siteEnergyElectricityToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents siteEnergyNaturalGasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents siteEnergyOilToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents siteEnergyPropaneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents cO2EmissionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents loadsNotMetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ResilienceBatteryHoursToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents aggregateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents noneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents byEndUseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents byFuelTypeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents hideDataLabelsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents hideConstantEndUsesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents hideProductionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents copyGraphToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents copyDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents yToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents annualizedCostsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents xToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents siteEnergyConsumptionMBtuyrToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents siteEnergySavingsMBtuyrToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents siteEnergySavingsyrToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents sourceEnergyConsumptionMBtuyrToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents sourceEnergySavingsMBtuyrToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents sourceEnergySavingsyrToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents hideGraphPointsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents hideLowerBoundaryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
End Class
