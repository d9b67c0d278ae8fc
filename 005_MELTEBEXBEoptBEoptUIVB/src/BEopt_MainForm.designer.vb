Partial Class BEopt_MainForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(BEopt_MainForm))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewProjectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenProjectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseProjectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveProjectAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.QuitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScreenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeometryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SiteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.OutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewCaseToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenameToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.DesignModeToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ParametricModeToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptimizationModeToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RunToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RunToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PauseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AbortToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GenerateDetailedReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionManagerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.TimeseriesOutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GenerateSimulationInputFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToCaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.OpenTempDirToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnlockLibraryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GraphsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CostEnergyGraphToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.yToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.annualizedCostsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnergyRelatedCostsNetPresentValueToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnergyRelatedCostsLifeCycleCostToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SimplePaybackyrsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModifiedPaybackyrsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.internalRateOfReturnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.modifiedInternalRateOfReturnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LevelizedCostOfEnergykWhToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.xToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.siteEnergyConsumptionMBtuyrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.siteEnergySavingsMBtuyrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.siteEnergySavingsyrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.sourceEnergyConsumptionMBtuyrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.sourceEnergySavingsMBtuyrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.sourceEnergySavingsyrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CO2EmissionsLbsyrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CO2SavingsLbsyrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CO2SavingsyrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.hideGraphPointsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.hideLowerBoundaryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowOptionSensitivityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetScaleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyDataToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.EndUseGraphToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.sourceEnergyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.utilityBillsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SiteEnergyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.siteEnergyElectricityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.siteEnergyNaturalGasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.siteEnergyOilToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.siteEnergyPropaneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cO2EmissionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ComponentLoadsHeatingMBtuyrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ComponentLoadsCoolingMBtuyrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.loadsNotMetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HVACCapacitieskBtuhrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DesignLoadsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ComponentDesignLoadsHeatingMBtuyrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ComponentDesignLoadsCoolingMBtuyrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResilienceBatteryHoursToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.aggregateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.noneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.byEndUseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.byFuelTypeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.hideDataLabelsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.hideConstantEndUsesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.hideProductionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyImageToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.copyGraphToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyDataToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.copyDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsGraphToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphTypeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.presentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.initialCostToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.graphDisplayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.incrementalCostsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowDifferencesOnlyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyImageToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.copyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyDataToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.exportDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BEoptHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BEoptWebsiteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.BAHouseSimulationProtocolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BASolutionCenterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NationalResidentialEfficiencyMeasuresDatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.tsbNewProject = New System.Windows.Forms.ToolStripButton()
        Me.tsbOpenProject = New System.Windows.Forms.ToolStripButton()
        Me.tsbSaveProject = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tslInput = New System.Windows.Forms.ToolStripLabel()
        Me.tsbGeometry = New System.Windows.Forms.ToolStripButton()
        Me.tsbOptions = New System.Windows.Forms.ToolStripButton()
        Me.tsbSite = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tslOutput = New System.Windows.Forms.ToolStripLabel()
        Me.tsbOutput = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tslRun = New System.Windows.Forms.ToolStripLabel()
        Me.tsbRun = New System.Windows.Forms.ToolStripButton()
        Me.tsbPause = New System.Windows.Forms.ToolStripButton()
        Me.tsbAbort = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.sbr_message = New System.Windows.Forms.ToolStripStatusLabel()
        Me.sbr_SelectedPoint = New System.Windows.Forms.ToolStripStatusLabel()
        Me.sbr_progress = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tspb_progress = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.caseTabCntxtMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.NewCaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearAllCasesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.DesignModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ParametricModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptimizationModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.runTimer = New System.Windows.Forms.Timer(Me.components)
        Me.tmrHandleCountChecker = New System.Windows.Forms.Timer(Me.components)
        Me.cmsOptionManagement = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OptionManagerContextToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChooseColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbCases = New MELTEBEX.BEopt.BEoptUIVB.CaseTabControl()
        Me.MenuStrip1.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.caseTabCntxtMenuStrip.SuspendLayout()
        Me.cmsOptionManagement.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem1, Me.ScreenToolStripMenuItem, Me.CaseToolStripMenuItem, Me.RunToolStripMenuItem, Me.ReportsToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.GraphsToolStripMenuItem, Me.HelpToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1083, 24)
        Me.MenuStrip1.TabIndex = 36
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem1
        '
        Me.FileToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewProjectToolStripMenuItem, Me.OpenProjectToolStripMenuItem, Me.RecentFilesToolStripMenuItem, Me.CloseProjectToolStripMenuItem, Me.ToolStripSeparator10, Me.SaveToolStripMenuItem, Me.SaveProjectAsToolStripMenuItem, Me.ToolStripSeparator9, Me.QuitToolStripMenuItem})
        Me.FileToolStripMenuItem1.Name = "FileToolStripMenuItem1"
        Me.FileToolStripMenuItem1.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem1.Text = "&File"
        '
        'NewProjectToolStripMenuItem
        '
        Me.NewProjectToolStripMenuItem.Image = CType(resources.GetObject("NewProjectToolStripMenuItem.Image"), System.Drawing.Image)
        Me.NewProjectToolStripMenuItem.Name = "NewProjectToolStripMenuItem"
        Me.NewProjectToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.NewProjectToolStripMenuItem.Size = New System.Drawing.Size(185, 26)
        Me.NewProjectToolStripMenuItem.Text = "&New Project"
        '
        'OpenProjectToolStripMenuItem
        '
        Me.OpenProjectToolStripMenuItem.Image = CType(resources.GetObject("OpenProjectToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenProjectToolStripMenuItem.Name = "OpenProjectToolStripMenuItem"
        Me.OpenProjectToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.OpenProjectToolStripMenuItem.Size = New System.Drawing.Size(185, 26)
        Me.OpenProjectToolStripMenuItem.Text = "&Open Project..."
        '
        'RecentFilesToolStripMenuItem
        '
        Me.RecentFilesToolStripMenuItem.Name = "RecentFilesToolStripMenuItem"
        Me.RecentFilesToolStripMenuItem.Size = New System.Drawing.Size(185, 26)
        Me.RecentFilesToolStripMenuItem.Text = "Recent Files"
        '
        'CloseProjectToolStripMenuItem
        '
        Me.CloseProjectToolStripMenuItem.Name = "CloseProjectToolStripMenuItem"
        Me.CloseProjectToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.W), System.Windows.Forms.Keys)
        Me.CloseProjectToolStripMenuItem.Size = New System.Drawing.Size(185, 26)
        Me.CloseProjectToolStripMenuItem.Text = "&Close Project"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(182, 6)
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Image = CType(resources.GetObject("SaveToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(185, 26)
        Me.SaveToolStripMenuItem.Text = "&Save Project"
        '
        'SaveProjectAsToolStripMenuItem
        '
        Me.SaveProjectAsToolStripMenuItem.Name = "SaveProjectAsToolStripMenuItem"
        Me.SaveProjectAsToolStripMenuItem.Size = New System.Drawing.Size(185, 26)
        Me.SaveProjectAsToolStripMenuItem.Text = "Save Project &As..."
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(182, 6)
        '
        'QuitToolStripMenuItem
        '
        Me.QuitToolStripMenuItem.Name = "QuitToolStripMenuItem"
        Me.QuitToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
        Me.QuitToolStripMenuItem.Size = New System.Drawing.Size(185, 26)
        Me.QuitToolStripMenuItem.Text = "E&xit"
        '
        'ScreenToolStripMenuItem
        '
        Me.ScreenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GeometryToolStripMenuItem, Me.OptionsToolStripMenuItem, Me.SiteToolStripMenuItem, Me.ToolStripSeparator7, Me.OutputToolStripMenuItem})
        Me.ScreenToolStripMenuItem.Name = "ScreenToolStripMenuItem"
        Me.ScreenToolStripMenuItem.Size = New System.Drawing.Size(53, 20)
        Me.ScreenToolStripMenuItem.Text = "&Screen"
        '
        'GeometryToolStripMenuItem
        '
        Me.GeometryToolStripMenuItem.Checked = True
        Me.GeometryToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.GeometryToolStripMenuItem.Name = "GeometryToolStripMenuItem"
        Me.GeometryToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F1), System.Windows.Forms.Keys)
        Me.GeometryToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.GeometryToolStripMenuItem.Text = "Geometry"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F2), System.Windows.Forms.Keys)
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.OptionsToolStripMenuItem.Text = "Options"
        '
        'SiteToolStripMenuItem
        '
        Me.SiteToolStripMenuItem.Name = "SiteToolStripMenuItem"
        Me.SiteToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F3), System.Windows.Forms.Keys)
        Me.SiteToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.SiteToolStripMenuItem.Text = "Site"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(156, 6)
        '
        'OutputToolStripMenuItem
        '
        Me.OutputToolStripMenuItem.Name = "OutputToolStripMenuItem"
        Me.OutputToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.OutputToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.OutputToolStripMenuItem.Text = "Output"
        '
        'CaseToolStripMenuItem
        '
        Me.CaseToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewCaseToolStripMenuItem1, Me.RenameToolStripMenuItem1, Me.ClearToolStripMenuItem1, Me.ClearAllToolStripMenuItem, Me.DeleteToolStripMenuItem1, Me.ToolStripSeparator8, Me.DesignModeToolStripMenuItem1, Me.ParametricModeToolStripMenuItem1, Me.OptimizationModeToolStripMenuItem1})
        Me.CaseToolStripMenuItem.Name = "CaseToolStripMenuItem"
        Me.CaseToolStripMenuItem.Size = New System.Drawing.Size(43, 20)
        Me.CaseToolStripMenuItem.Text = "&Case"
        '
        'NewCaseToolStripMenuItem1
        '
        Me.NewCaseToolStripMenuItem1.Name = "NewCaseToolStripMenuItem1"
        Me.NewCaseToolStripMenuItem1.Size = New System.Drawing.Size(161, 22)
        Me.NewCaseToolStripMenuItem1.Text = "&New Case"
        '
        'RenameToolStripMenuItem1
        '
        Me.RenameToolStripMenuItem1.Name = "RenameToolStripMenuItem1"
        Me.RenameToolStripMenuItem1.Size = New System.Drawing.Size(161, 22)
        Me.RenameToolStripMenuItem1.Text = "&Rename..."
        '
        'ClearToolStripMenuItem1
        '
        Me.ClearToolStripMenuItem1.Name = "ClearToolStripMenuItem1"
        Me.ClearToolStripMenuItem1.Size = New System.Drawing.Size(161, 22)
        Me.ClearToolStripMenuItem1.Text = "C&lear..."
        '
        'ClearAllToolStripMenuItem
        '
        Me.ClearAllToolStripMenuItem.Name = "ClearAllToolStripMenuItem"
        Me.ClearAllToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.ClearAllToolStripMenuItem.Text = "Clear &All Cases..."
        '
        'DeleteToolStripMenuItem1
        '
        Me.DeleteToolStripMenuItem1.Name = "DeleteToolStripMenuItem1"
        Me.DeleteToolStripMenuItem1.Size = New System.Drawing.Size(161, 22)
        Me.DeleteToolStripMenuItem1.Text = "&Delete..."
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(158, 6)
        '
        'DesignModeToolStripMenuItem1
        '
        Me.DesignModeToolStripMenuItem1.Name = "DesignModeToolStripMenuItem1"
        Me.DesignModeToolStripMenuItem1.Size = New System.Drawing.Size(161, 22)
        Me.DesignModeToolStripMenuItem1.Text = "Desi&gn Mode"
        '
        'ParametricModeToolStripMenuItem1
        '
        Me.ParametricModeToolStripMenuItem1.Name = "ParametricModeToolStripMenuItem1"
        Me.ParametricModeToolStripMenuItem1.Size = New System.Drawing.Size(161, 22)
        Me.ParametricModeToolStripMenuItem1.Text = "&Parametric Mode"
        '
        'OptimizationModeToolStripMenuItem1
        '
        Me.OptimizationModeToolStripMenuItem1.Name = "OptimizationModeToolStripMenuItem1"
        Me.OptimizationModeToolStripMenuItem1.Size = New System.Drawing.Size(161, 22)
        Me.OptimizationModeToolStripMenuItem1.Text = "&Optimization Mode"
        '
        'RunToolStripMenuItem
        '
        Me.RunToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RunToolStripMenuItem1, Me.PauseToolStripMenuItem, Me.AbortToolStripMenuItem})
        Me.RunToolStripMenuItem.Name = "RunToolStripMenuItem"
        Me.RunToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.RunToolStripMenuItem.Text = "&Run"
        '
        'RunToolStripMenuItem1
        '
        Me.RunToolStripMenuItem1.Image = CType(resources.GetObject("RunToolStripMenuItem1.Image"), System.Drawing.Image)
        Me.RunToolStripMenuItem1.Name = "RunToolStripMenuItem1"
        Me.RunToolStripMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.RunToolStripMenuItem1.Size = New System.Drawing.Size(126, 26)
        Me.RunToolStripMenuItem1.Text = "&Run..."
        '
        'PauseToolStripMenuItem
        '
        Me.PauseToolStripMenuItem.Image = CType(resources.GetObject("PauseToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PauseToolStripMenuItem.Name = "PauseToolStripMenuItem"
        Me.PauseToolStripMenuItem.Size = New System.Drawing.Size(126, 26)
        Me.PauseToolStripMenuItem.Text = "Pause"
        '
        'AbortToolStripMenuItem
        '
        Me.AbortToolStripMenuItem.Enabled = False
        Me.AbortToolStripMenuItem.Image = CType(resources.GetObject("AbortToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AbortToolStripMenuItem.Name = "AbortToolStripMenuItem"
        Me.AbortToolStripMenuItem.Size = New System.Drawing.Size(126, 26)
        Me.AbortToolStripMenuItem.Text = "Stop..."
        '
        'ReportsToolStripMenuItem
        '
        Me.ReportsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GenerateDetailedReportToolStripMenuItem})
        Me.ReportsToolStripMenuItem.Name = "ReportsToolStripMenuItem"
        Me.ReportsToolStripMenuItem.Size = New System.Drawing.Size(56, 20)
        Me.ReportsToolStripMenuItem.Text = "Re&ports"
        '
        'GenerateDetailedReportToolStripMenuItem
        '
        Me.GenerateDetailedReportToolStripMenuItem.Name = "GenerateDetailedReportToolStripMenuItem"
        Me.GenerateDetailedReportToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.GenerateDetailedReportToolStripMenuItem.Text = "&Detailed Report..."
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionManagerToolStripMenuItem, Me.ToolStripSeparator15, Me.TimeseriesOutputToolStripMenuItem, Me.GenerateSimulationInputFilesToolStripMenuItem, Me.ExportToCaseToolStripMenuItem, Me.ToolStripSeparator6, Me.OpenTempDirToolStripMenuItem, Me.SettingsToolStripMenuItem, Me.UnlockLibraryToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(45, 20)
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        '
        'OptionManagerToolStripMenuItem
        '
        Me.OptionManagerToolStripMenuItem.Name = "OptionManagerToolStripMenuItem"
        Me.OptionManagerToolStripMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.OptionManagerToolStripMenuItem.Text = "&Option Manager..."
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(246, 6)
        '
        'TimeseriesOutputToolStripMenuItem
        '
        Me.TimeseriesOutputToolStripMenuItem.Enabled = False
        Me.TimeseriesOutputToolStripMenuItem.Name = "TimeseriesOutputToolStripMenuItem"
        Me.TimeseriesOutputToolStripMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.TimeseriesOutputToolStripMenuItem.Text = "Generate &Timeseries Output..."
        '
        'GenerateSimulationInputFilesToolStripMenuItem
        '
        Me.GenerateSimulationInputFilesToolStripMenuItem.Enabled = False
        Me.GenerateSimulationInputFilesToolStripMenuItem.Name = "GenerateSimulationInputFilesToolStripMenuItem"
        Me.GenerateSimulationInputFilesToolStripMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.GenerateSimulationInputFilesToolStripMenuItem.Text = "Generate HPXML/EnergyPlus &Files..."
        '
        'ExportToCaseToolStripMenuItem
        '
        Me.ExportToCaseToolStripMenuItem.Enabled = False
        Me.ExportToCaseToolStripMenuItem.Name = "ExportToCaseToolStripMenuItem"
        Me.ExportToCaseToolStripMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.ExportToCaseToolStripMenuItem.Text = "&Export Point to New Case"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(246, 6)
        '
        'OpenTempDirToolStripMenuItem
        '
        Me.OpenTempDirToolStripMenuItem.Name = "OpenTempDirToolStripMenuItem"
        Me.OpenTempDirToolStripMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.OpenTempDirToolStripMenuItem.Text = "Open &Data Dir"
        '
        'SettingsToolStripMenuItem
        '
        Me.SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem"
        Me.SettingsToolStripMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.SettingsToolStripMenuItem.Text = "&Settings..."
        '
        'UnlockLibraryToolStripMenuItem
        '
        Me.UnlockLibraryToolStripMenuItem.Name = "UnlockLibraryToolStripMenuItem"
        Me.UnlockLibraryToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.U), System.Windows.Forms.Keys)
        Me.UnlockLibraryToolStripMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.UnlockLibraryToolStripMenuItem.Text = "Unlock Library"
        Me.UnlockLibraryToolStripMenuItem.Visible = False
        '
        'GraphsToolStripMenuItem
        '
        Me.GraphsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CostEnergyGraphToolStripMenuItem, Me.EndUseGraphToolStripMenuItem, Me.OptionsGraphToolStripMenuItem})
        Me.GraphsToolStripMenuItem.Name = "GraphsToolStripMenuItem"
        Me.GraphsToolStripMenuItem.Size = New System.Drawing.Size(53, 20)
        Me.GraphsToolStripMenuItem.Text = "&Graphs"
        Me.GraphsToolStripMenuItem.Visible = False
        '
        'CostEnergyGraphToolStripMenuItem
        '
        Me.CostEnergyGraphToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.ToolStripSeparator14, Me.CopyImageToolStripMenuItem, Me.ToolStripMenuItem4, Me.CopyDataToolStripMenuItem1, Me.ToolStripMenuItem5, Me.HelpToolStripMenuItem3})
        Me.CostEnergyGraphToolStripMenuItem.Name = "CostEnergyGraphToolStripMenuItem"
        Me.CostEnergyGraphToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.CostEnergyGraphToolStripMenuItem.Text = "&Cost/Energy Graph"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.yToolStripMenuItem, Me.xToolStripMenuItem, Me.hideGraphPointsToolStripMenuItem, Me.hideLowerBoundaryToolStripMenuItem, Me.ShowOptionSensitivityToolStripMenuItem, Me.SetScaleToolStripMenuItem})
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(140, 22)
        Me.ToolStripMenuItem3.Text = "Graph &Display"
        '
        'yToolStripMenuItem
        '
        Me.yToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.annualizedCostsToolStripMenuItem, Me.EnergyRelatedCostsNetPresentValueToolStripMenuItem, Me.EnergyRelatedCostsLifeCycleCostToolStripMenuItem, Me.SimplePaybackyrsToolStripMenuItem, Me.ModifiedPaybackyrsToolStripMenuItem, Me.internalRateOfReturnToolStripMenuItem, Me.modifiedInternalRateOfReturnToolStripMenuItem, Me.LevelizedCostOfEnergykWhToolStripMenuItem})
        Me.yToolStripMenuItem.Name = "yToolStripMenuItem"
        Me.yToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.yToolStripMenuItem.Text = "Y-Axis"
        '
        'annualizedCostsToolStripMenuItem
        '
        Me.annualizedCostsToolStripMenuItem.Checked = True
        Me.annualizedCostsToolStripMenuItem.CheckOnClick = True
        Me.annualizedCostsToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.annualizedCostsToolStripMenuItem.Name = "annualizedCostsToolStripMenuItem"
        Me.annualizedCostsToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.annualizedCostsToolStripMenuItem.Tag = "AnnualizedCosts"
        Me.annualizedCostsToolStripMenuItem.Text = "Energy Related Costs, Annualized ($/yr)"
        '
        'EnergyRelatedCostsNetPresentValueToolStripMenuItem
        '
        Me.EnergyRelatedCostsNetPresentValueToolStripMenuItem.CheckOnClick = True
        Me.EnergyRelatedCostsNetPresentValueToolStripMenuItem.Name = "EnergyRelatedCostsNetPresentValueToolStripMenuItem"
        Me.EnergyRelatedCostsNetPresentValueToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.EnergyRelatedCostsNetPresentValueToolStripMenuItem.Tag = "NetPresentValue"
        Me.EnergyRelatedCostsNetPresentValueToolStripMenuItem.Text = "Energy Related Costs, Net Present Value ($)"
        '
        'EnergyRelatedCostsLifeCycleCostToolStripMenuItem
        '
        Me.EnergyRelatedCostsLifeCycleCostToolStripMenuItem.CheckOnClick = True
        Me.EnergyRelatedCostsLifeCycleCostToolStripMenuItem.Name = "EnergyRelatedCostsLifeCycleCostToolStripMenuItem"
        Me.EnergyRelatedCostsLifeCycleCostToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.EnergyRelatedCostsLifeCycleCostToolStripMenuItem.Tag = "LifeCycleCost"
        Me.EnergyRelatedCostsLifeCycleCostToolStripMenuItem.Text = "Energy Related Costs, Life Cycle Cost ($)"
        '
        'SimplePaybackyrsToolStripMenuItem
        '
        Me.SimplePaybackyrsToolStripMenuItem.CheckOnClick = True
        Me.SimplePaybackyrsToolStripMenuItem.Name = "SimplePaybackyrsToolStripMenuItem"
        Me.SimplePaybackyrsToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.SimplePaybackyrsToolStripMenuItem.Text = "Payback, Simple (yrs)"
        '
        'ModifiedPaybackyrsToolStripMenuItem
        '
        Me.ModifiedPaybackyrsToolStripMenuItem.CheckOnClick = True
        Me.ModifiedPaybackyrsToolStripMenuItem.Name = "ModifiedPaybackyrsToolStripMenuItem"
        Me.ModifiedPaybackyrsToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.ModifiedPaybackyrsToolStripMenuItem.Text = "Payback, Modified (yrs)"
        '
        'internalRateOfReturnToolStripMenuItem
        '
        Me.internalRateOfReturnToolStripMenuItem.CheckOnClick = True
        Me.internalRateOfReturnToolStripMenuItem.Name = "internalRateOfReturnToolStripMenuItem"
        Me.internalRateOfReturnToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.internalRateOfReturnToolStripMenuItem.Text = "&Internal Rate of Return (%)"
        Me.internalRateOfReturnToolStripMenuItem.Visible = False
        '
        'modifiedInternalRateOfReturnToolStripMenuItem
        '
        Me.modifiedInternalRateOfReturnToolStripMenuItem.CheckOnClick = True
        Me.modifiedInternalRateOfReturnToolStripMenuItem.Name = "modifiedInternalRateOfReturnToolStripMenuItem"
        Me.modifiedInternalRateOfReturnToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.modifiedInternalRateOfReturnToolStripMenuItem.Text = "Modified Internal Rate of Return (%)"
        '
        'LevelizedCostOfEnergykWhToolStripMenuItem
        '
        Me.LevelizedCostOfEnergykWhToolStripMenuItem.CheckOnClick = True
        Me.LevelizedCostOfEnergykWhToolStripMenuItem.Name = "LevelizedCostOfEnergykWhToolStripMenuItem"
        Me.LevelizedCostOfEnergykWhToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.LevelizedCostOfEnergykWhToolStripMenuItem.Text = "Levelized Cost of Energy, Source ($/MBtu)"
        '
        'xToolStripMenuItem
        '
        Me.xToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.siteEnergyConsumptionMBtuyrToolStripMenuItem, Me.siteEnergySavingsMBtuyrToolStripMenuItem, Me.siteEnergySavingsyrToolStripMenuItem, Me.sourceEnergyConsumptionMBtuyrToolStripMenuItem, Me.sourceEnergySavingsMBtuyrToolStripMenuItem, Me.sourceEnergySavingsyrToolStripMenuItem, Me.CO2EmissionsLbsyrToolStripMenuItem, Me.CO2SavingsLbsyrToolStripMenuItem, Me.CO2SavingsyrToolStripMenuItem})
        Me.xToolStripMenuItem.Name = "xToolStripMenuItem"
        Me.xToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.xToolStripMenuItem.Text = "X-Axis"
        '
        'siteEnergyConsumptionMBtuyrToolStripMenuItem
        '
        Me.siteEnergyConsumptionMBtuyrToolStripMenuItem.CheckOnClick = True
        Me.siteEnergyConsumptionMBtuyrToolStripMenuItem.Name = "siteEnergyConsumptionMBtuyrToolStripMenuItem"
        Me.siteEnergyConsumptionMBtuyrToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.siteEnergyConsumptionMBtuyrToolStripMenuItem.Text = "Site Energy Consumption (MBtu/yr)"
        '
        'siteEnergySavingsMBtuyrToolStripMenuItem
        '
        Me.siteEnergySavingsMBtuyrToolStripMenuItem.CheckOnClick = True
        Me.siteEnergySavingsMBtuyrToolStripMenuItem.Name = "siteEnergySavingsMBtuyrToolStripMenuItem"
        Me.siteEnergySavingsMBtuyrToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.siteEnergySavingsMBtuyrToolStripMenuItem.Text = "Site Energy Savings (MBtu/yr)"
        '
        'siteEnergySavingsyrToolStripMenuItem
        '
        Me.siteEnergySavingsyrToolStripMenuItem.CheckOnClick = True
        Me.siteEnergySavingsyrToolStripMenuItem.Name = "siteEnergySavingsyrToolStripMenuItem"
        Me.siteEnergySavingsyrToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.siteEnergySavingsyrToolStripMenuItem.Text = "Site Energy Savings (%/yr)"
        '
        'sourceEnergyConsumptionMBtuyrToolStripMenuItem
        '
        Me.sourceEnergyConsumptionMBtuyrToolStripMenuItem.CheckOnClick = True
        Me.sourceEnergyConsumptionMBtuyrToolStripMenuItem.Name = "sourceEnergyConsumptionMBtuyrToolStripMenuItem"
        Me.sourceEnergyConsumptionMBtuyrToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.sourceEnergyConsumptionMBtuyrToolStripMenuItem.Text = "Source Energy Consumption (MBtu/yr)"
        '
        'sourceEnergySavingsMBtuyrToolStripMenuItem
        '
        Me.sourceEnergySavingsMBtuyrToolStripMenuItem.CheckOnClick = True
        Me.sourceEnergySavingsMBtuyrToolStripMenuItem.Name = "sourceEnergySavingsMBtuyrToolStripMenuItem"
        Me.sourceEnergySavingsMBtuyrToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.sourceEnergySavingsMBtuyrToolStripMenuItem.Tag = "SourceEnergySavingsAbs"
        Me.sourceEnergySavingsMBtuyrToolStripMenuItem.Text = "Source Energy Savings (MBtu/yr)"
        '
        'sourceEnergySavingsyrToolStripMenuItem
        '
        Me.sourceEnergySavingsyrToolStripMenuItem.Checked = True
        Me.sourceEnergySavingsyrToolStripMenuItem.CheckOnClick = True
        Me.sourceEnergySavingsyrToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.sourceEnergySavingsyrToolStripMenuItem.Name = "sourceEnergySavingsyrToolStripMenuItem"
        Me.sourceEnergySavingsyrToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.sourceEnergySavingsyrToolStripMenuItem.Tag = "SourceEnergySavingsPercent"
        Me.sourceEnergySavingsyrToolStripMenuItem.Text = "Source Energy Savings (%/yr)"
        '
        'CO2EmissionsLbsyrToolStripMenuItem
        '
        Me.CO2EmissionsLbsyrToolStripMenuItem.CheckOnClick = True
        Me.CO2EmissionsLbsyrToolStripMenuItem.Name = "CO2EmissionsLbsyrToolStripMenuItem"
        Me.CO2EmissionsLbsyrToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.CO2EmissionsLbsyrToolStripMenuItem.Text = "CO2e Emissions (Lbs/yr)"
        '
        'CO2SavingsLbsyrToolStripMenuItem
        '
        Me.CO2SavingsLbsyrToolStripMenuItem.CheckOnClick = True
        Me.CO2SavingsLbsyrToolStripMenuItem.Name = "CO2SavingsLbsyrToolStripMenuItem"
        Me.CO2SavingsLbsyrToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.CO2SavingsLbsyrToolStripMenuItem.Text = "CO2e Savings (Lbs/yr)"
        '
        'CO2SavingsyrToolStripMenuItem
        '
        Me.CO2SavingsyrToolStripMenuItem.CheckOnClick = True
        Me.CO2SavingsyrToolStripMenuItem.Name = "CO2SavingsyrToolStripMenuItem"
        Me.CO2SavingsyrToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.CO2SavingsyrToolStripMenuItem.Text = "CO2e Savings (%/yr)"
        '
        'hideGraphPointsToolStripMenuItem
        '
        Me.hideGraphPointsToolStripMenuItem.CheckOnClick = True
        Me.hideGraphPointsToolStripMenuItem.Name = "hideGraphPointsToolStripMenuItem"
        Me.hideGraphPointsToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.hideGraphPointsToolStripMenuItem.Text = "Hide Graph Points"
        '
        'hideLowerBoundaryToolStripMenuItem
        '
        Me.hideLowerBoundaryToolStripMenuItem.CheckOnClick = True
        Me.hideLowerBoundaryToolStripMenuItem.Name = "hideLowerBoundaryToolStripMenuItem"
        Me.hideLowerBoundaryToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.hideLowerBoundaryToolStripMenuItem.Text = "Hide Optimal Line"
        '
        'ShowOptionSensitivityToolStripMenuItem
        '
        Me.ShowOptionSensitivityToolStripMenuItem.CheckOnClick = True
        Me.ShowOptionSensitivityToolStripMenuItem.Name = "ShowOptionSensitivityToolStripMenuItem"
        Me.ShowOptionSensitivityToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.ShowOptionSensitivityToolStripMenuItem.Text = "Show Option Sensitivities"
        '
        'SetScaleToolStripMenuItem
        '
        Me.SetScaleToolStripMenuItem.Name = "SetScaleToolStripMenuItem"
        Me.SetScaleToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.SetScaleToolStripMenuItem.Text = "Set Scales..."
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(137, 6)
        '
        'CopyImageToolStripMenuItem
        '
        Me.CopyImageToolStripMenuItem.Name = "CopyImageToolStripMenuItem"
        Me.CopyImageToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.CopyImageToolStripMenuItem.Text = "&Copy Image"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(140, 22)
        Me.ToolStripMenuItem4.Text = "Export &Image"
        '
        'CopyDataToolStripMenuItem1
        '
        Me.CopyDataToolStripMenuItem1.Name = "CopyDataToolStripMenuItem1"
        Me.CopyDataToolStripMenuItem1.Size = New System.Drawing.Size(140, 22)
        Me.CopyDataToolStripMenuItem1.Text = "Copy D&ata"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(140, 22)
        Me.ToolStripMenuItem5.Text = "&Export Data"
        '
        'HelpToolStripMenuItem3
        '
        Me.HelpToolStripMenuItem3.Name = "HelpToolStripMenuItem3"
        Me.HelpToolStripMenuItem3.Size = New System.Drawing.Size(140, 22)
        Me.HelpToolStripMenuItem3.Text = "&Help"
        '
        'EndUseGraphToolStripMenuItem
        '
        Me.EndUseGraphToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2, Me.ToolStripSeparator13, Me.CopyImageToolStripMenuItem1, Me.copyGraphToolStripMenuItem, Me.CopyDataToolStripMenuItem2, Me.copyDataToolStripMenuItem, Me.HelpToolStripMenuItem4})
        Me.EndUseGraphToolStripMenuItem.Name = "EndUseGraphToolStripMenuItem"
        Me.EndUseGraphToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.EndUseGraphToolStripMenuItem.Text = "&End Use Graph"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.sourceEnergyToolStripMenuItem, Me.utilityBillsToolStripMenuItem, Me.SiteEnergyToolStripMenuItem, Me.siteEnergyElectricityToolStripMenuItem, Me.siteEnergyNaturalGasToolStripMenuItem, Me.siteEnergyOilToolStripMenuItem, Me.siteEnergyPropaneToolStripMenuItem, Me.cO2EmissionsToolStripMenuItem, Me.LoadsToolStripMenuItem, Me.ComponentLoadsHeatingMBtuyrToolStripMenuItem, Me.ComponentLoadsCoolingMBtuyrToolStripMenuItem, Me.loadsNotMetToolStripMenuItem, Me.HVACCapacitieskBtuhrToolStripMenuItem, Me.DesignLoadsToolStripMenuItem, Me.ComponentDesignLoadsHeatingMBtuyrToolStripMenuItem, Me.ComponentDesignLoadsCoolingMBtuyrToolStripMenuItem, Me.ResilienceBatteryHoursToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(140, 22)
        Me.ToolStripMenuItem1.Text = "Graph &Type"
        '
        'sourceEnergyToolStripMenuItem
        '
        Me.sourceEnergyToolStripMenuItem.Checked = True
        Me.sourceEnergyToolStripMenuItem.CheckOnClick = True
        Me.sourceEnergyToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.sourceEnergyToolStripMenuItem.Name = "sourceEnergyToolStripMenuItem"
        Me.sourceEnergyToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.sourceEnergyToolStripMenuItem.Text = "Source Energy (MBtu/yr)"
        '
        'utilityBillsToolStripMenuItem
        '
        Me.utilityBillsToolStripMenuItem.CheckOnClick = True
        Me.utilityBillsToolStripMenuItem.Name = "utilityBillsToolStripMenuItem"
        Me.utilityBillsToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.utilityBillsToolStripMenuItem.Text = "Utility Bills ($/yr)"
        '
        'SiteEnergyToolStripMenuItem
        '
        Me.SiteEnergyToolStripMenuItem.CheckOnClick = True
        Me.SiteEnergyToolStripMenuItem.Name = "SiteEnergyToolStripMenuItem"
        Me.SiteEnergyToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.SiteEnergyToolStripMenuItem.Text = "Site Energy (MBtu/yr)"
        '
        'siteEnergyElectricityToolStripMenuItem
        '
        Me.siteEnergyElectricityToolStripMenuItem.CheckOnClick = True
        Me.siteEnergyElectricityToolStripMenuItem.Name = "siteEnergyElectricityToolStripMenuItem"
        Me.siteEnergyElectricityToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.siteEnergyElectricityToolStripMenuItem.Text = "Site Energy - Electricity (kWh/yr)"
        '
        'siteEnergyNaturalGasToolStripMenuItem
        '
        Me.siteEnergyNaturalGasToolStripMenuItem.CheckOnClick = True
        Me.siteEnergyNaturalGasToolStripMenuItem.Name = "siteEnergyNaturalGasToolStripMenuItem"
        Me.siteEnergyNaturalGasToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.siteEnergyNaturalGasToolStripMenuItem.Text = "Site Energy - Natural Gas (Therms/yr)"
        '
        'siteEnergyOilToolStripMenuItem
        '
        Me.siteEnergyOilToolStripMenuItem.CheckOnClick = True
        Me.siteEnergyOilToolStripMenuItem.Name = "siteEnergyOilToolStripMenuItem"
        Me.siteEnergyOilToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.siteEnergyOilToolStripMenuItem.Text = "Site Energy - Oil (gal/yr)"
        '
        'siteEnergyPropaneToolStripMenuItem
        '
        Me.siteEnergyPropaneToolStripMenuItem.CheckOnClick = True
        Me.siteEnergyPropaneToolStripMenuItem.Name = "siteEnergyPropaneToolStripMenuItem"
        Me.siteEnergyPropaneToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.siteEnergyPropaneToolStripMenuItem.Text = "Site Energy - Propane (gal/yr)"
        '
        'cO2EmissionsToolStripMenuItem
        '
        Me.cO2EmissionsToolStripMenuItem.CheckOnClick = True
        Me.cO2EmissionsToolStripMenuItem.Name = "cO2EmissionsToolStripMenuItem"
        Me.cO2EmissionsToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.cO2EmissionsToolStripMenuItem.Text = "CO2e Emissions (Lbs/yr)"
        '
        'LoadsToolStripMenuItem
        '
        Me.LoadsToolStripMenuItem.CheckOnClick = True
        Me.LoadsToolStripMenuItem.Name = "LoadsToolStripMenuItem"
        Me.LoadsToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.LoadsToolStripMenuItem.Text = "Loads (MBtu/yr)"
        '
        'ComponentLoadsHeatingMBtuyrToolStripMenuItem
        '
        Me.ComponentLoadsHeatingMBtuyrToolStripMenuItem.Name = "ComponentLoadsHeatingMBtuyrToolStripMenuItem"
        Me.ComponentLoadsHeatingMBtuyrToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.ComponentLoadsHeatingMBtuyrToolStripMenuItem.Text = "Loads - Heating Components (MBtu/yr)"
        '
        'ComponentLoadsCoolingMBtuyrToolStripMenuItem
        '
        Me.ComponentLoadsCoolingMBtuyrToolStripMenuItem.Name = "ComponentLoadsCoolingMBtuyrToolStripMenuItem"
        Me.ComponentLoadsCoolingMBtuyrToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.ComponentLoadsCoolingMBtuyrToolStripMenuItem.Text = "Loads - Cooling Components (MBtu/yr)"
        '
        'loadsNotMetToolStripMenuItem
        '
        Me.loadsNotMetToolStripMenuItem.CheckOnClick = True
        Me.loadsNotMetToolStripMenuItem.Name = "loadsNotMetToolStripMenuItem"
        Me.loadsNotMetToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.loadsNotMetToolStripMenuItem.Text = "Loads Not Met (hrs)"
        '
        'HVACCapacitieskBtuhrToolStripMenuItem
        '
        Me.HVACCapacitieskBtuhrToolStripMenuItem.CheckOnClick = True
        Me.HVACCapacitieskBtuhrToolStripMenuItem.Name = "HVACCapacitieskBtuhrToolStripMenuItem"
        Me.HVACCapacitieskBtuhrToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.HVACCapacitieskBtuhrToolStripMenuItem.Text = "HVAC Capacities (kBtu/hr)"
        '
        'DesignLoadsToolStripMenuItem
        '
        Me.DesignLoadsToolStripMenuItem.CheckOnClick = True
        Me.DesignLoadsToolStripMenuItem.Name = "DesignLoadsToolStripMenuItem"
        Me.DesignLoadsToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.DesignLoadsToolStripMenuItem.Text = "HVAC Design Loads (kBtu/hr)"
        '
        'ComponentDesignLoadsHeatingMBtuyrToolStripMenuItem
        '
        Me.ComponentDesignLoadsHeatingMBtuyrToolStripMenuItem.Name = "ComponentDesignLoadsHeatingMBtuyrToolStripMenuItem"
        Me.ComponentDesignLoadsHeatingMBtuyrToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.ComponentDesignLoadsHeatingMBtuyrToolStripMenuItem.Text = "HVAC Design Loads - Heating Components (kBtu/hr)"
        '
        'ComponentDesignLoadsCoolingMBtuyrToolStripMenuItem
        '
        Me.ComponentDesignLoadsCoolingMBtuyrToolStripMenuItem.Name = "ComponentDesignLoadsCoolingMBtuyrToolStripMenuItem"
        Me.ComponentDesignLoadsCoolingMBtuyrToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.ComponentDesignLoadsCoolingMBtuyrToolStripMenuItem.Text = "HVAC Design Loads - Cooling Components (kBtu/hr)"
        '
        'ResilienceBatteryHoursToolStripMenuItem
        '
        Me.ResilienceBatteryHoursToolStripMenuItem.Name = "ResilienceBatteryHoursToolStripMenuItem"
        Me.ResilienceBatteryHoursToolStripMenuItem.Size = New System.Drawing.Size(324, 22)
        Me.ResilienceBatteryHoursToolStripMenuItem.Text = "Resilience - Battery (hrs)"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.aggregateToolStripMenuItem, Me.hideDataLabelsToolStripMenuItem, Me.hideConstantEndUsesToolStripMenuItem, Me.hideProductionToolStripMenuItem})
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(140, 22)
        Me.ToolStripMenuItem2.Text = "Graph &Display"
        '
        'aggregateToolStripMenuItem
        '
        Me.aggregateToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.noneToolStripMenuItem, Me.byEndUseToolStripMenuItem, Me.byFuelTypeToolStripMenuItem})
        Me.aggregateToolStripMenuItem.Name = "aggregateToolStripMenuItem"
        Me.aggregateToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
        Me.aggregateToolStripMenuItem.Text = "Aggregate"
        '
        'noneToolStripMenuItem
        '
        Me.noneToolStripMenuItem.Checked = True
        Me.noneToolStripMenuItem.CheckOnClick = True
        Me.noneToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.noneToolStripMenuItem.Name = "noneToolStripMenuItem"
        Me.noneToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.noneToolStripMenuItem.Text = "None"
        '
        'byEndUseToolStripMenuItem
        '
        Me.byEndUseToolStripMenuItem.CheckOnClick = True
        Me.byEndUseToolStripMenuItem.Name = "byEndUseToolStripMenuItem"
        Me.byEndUseToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.byEndUseToolStripMenuItem.Text = "By End Use"
        '
        'byFuelTypeToolStripMenuItem
        '
        Me.byFuelTypeToolStripMenuItem.CheckOnClick = True
        Me.byFuelTypeToolStripMenuItem.Name = "byFuelTypeToolStripMenuItem"
        Me.byFuelTypeToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.byFuelTypeToolStripMenuItem.Text = "By Fuel Type"
        '
        'hideDataLabelsToolStripMenuItem
        '
        Me.hideDataLabelsToolStripMenuItem.CheckOnClick = True
        Me.hideDataLabelsToolStripMenuItem.Name = "hideDataLabelsToolStripMenuItem"
        Me.hideDataLabelsToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
        Me.hideDataLabelsToolStripMenuItem.Text = "Hide Data Labels"
        '
        'hideConstantEndUsesToolStripMenuItem
        '
        Me.hideConstantEndUsesToolStripMenuItem.CheckOnClick = True
        Me.hideConstantEndUsesToolStripMenuItem.Name = "hideConstantEndUsesToolStripMenuItem"
        Me.hideConstantEndUsesToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
        Me.hideConstantEndUsesToolStripMenuItem.Text = "Hide Constant End Uses"
        '
        'hideProductionToolStripMenuItem
        '
        Me.hideProductionToolStripMenuItem.CheckOnClick = True
        Me.hideProductionToolStripMenuItem.Name = "hideProductionToolStripMenuItem"
        Me.hideProductionToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
        Me.hideProductionToolStripMenuItem.Text = "Hide Production"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(137, 6)
        '
        'CopyImageToolStripMenuItem1
        '
        Me.CopyImageToolStripMenuItem1.Name = "CopyImageToolStripMenuItem1"
        Me.CopyImageToolStripMenuItem1.Size = New System.Drawing.Size(140, 22)
        Me.CopyImageToolStripMenuItem1.Text = "&Copy Image"
        '
        'copyGraphToolStripMenuItem
        '
        Me.copyGraphToolStripMenuItem.Name = "copyGraphToolStripMenuItem"
        Me.copyGraphToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.copyGraphToolStripMenuItem.Text = "Export &Image"
        '
        'CopyDataToolStripMenuItem2
        '
        Me.CopyDataToolStripMenuItem2.Name = "CopyDataToolStripMenuItem2"
        Me.CopyDataToolStripMenuItem2.Size = New System.Drawing.Size(140, 22)
        Me.CopyDataToolStripMenuItem2.Text = "Copy D&ata"
        '
        'copyDataToolStripMenuItem
        '
        Me.copyDataToolStripMenuItem.Name = "copyDataToolStripMenuItem"
        Me.copyDataToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.copyDataToolStripMenuItem.Text = "&Export Data"
        '
        'HelpToolStripMenuItem4
        '
        Me.HelpToolStripMenuItem4.Name = "HelpToolStripMenuItem4"
        Me.HelpToolStripMenuItem4.Size = New System.Drawing.Size(140, 22)
        Me.HelpToolStripMenuItem4.Text = "&Help"
        '
        'OptionsGraphToolStripMenuItem
        '
        Me.OptionsGraphToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.graphTypeToolStripMenuItem, Me.graphDisplayToolStripMenuItem, Me.ToolStripSeparator12, Me.CopyImageToolStripMenuItem2, Me.copyToolStripMenuItem, Me.CopyDataToolStripMenuItem3, Me.exportDataToolStripMenuItem, Me.HelpToolStripMenuItem5})
        Me.OptionsGraphToolStripMenuItem.Name = "OptionsGraphToolStripMenuItem"
        Me.OptionsGraphToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.OptionsGraphToolStripMenuItem.Text = "&Options Graph"
        '
        'graphTypeToolStripMenuItem
        '
        Me.graphTypeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.presentToolStripMenuItem, Me.initialCostToolStripMenuItem})
        Me.graphTypeToolStripMenuItem.Name = "graphTypeToolStripMenuItem"
        Me.graphTypeToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.graphTypeToolStripMenuItem.Text = "Graph &Type"
        '
        'presentToolStripMenuItem
        '
        Me.presentToolStripMenuItem.Checked = True
        Me.presentToolStripMenuItem.CheckOnClick = True
        Me.presentToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.presentToolStripMenuItem.Name = "presentToolStripMenuItem"
        Me.presentToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.presentToolStripMenuItem.Text = "Present Value ($)"
        '
        'initialCostToolStripMenuItem
        '
        Me.initialCostToolStripMenuItem.CheckOnClick = True
        Me.initialCostToolStripMenuItem.Name = "initialCostToolStripMenuItem"
        Me.initialCostToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.initialCostToolStripMenuItem.Text = "Initial Cost ($)"
        '
        'graphDisplayToolStripMenuItem
        '
        Me.graphDisplayToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.incrementalCostsToolStripMenuItem, Me.ShowDifferencesOnlyToolStripMenuItem})
        Me.graphDisplayToolStripMenuItem.Name = "graphDisplayToolStripMenuItem"
        Me.graphDisplayToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.graphDisplayToolStripMenuItem.Text = "Graph &Display"
        '
        'incrementalCostsToolStripMenuItem
        '
        Me.incrementalCostsToolStripMenuItem.CheckOnClick = True
        Me.incrementalCostsToolStripMenuItem.Name = "incrementalCostsToolStripMenuItem"
        Me.incrementalCostsToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.incrementalCostsToolStripMenuItem.Text = "Show Incremental Costs"
        '
        'ShowDifferencesOnlyToolStripMenuItem
        '
        Me.ShowDifferencesOnlyToolStripMenuItem.CheckOnClick = True
        Me.ShowDifferencesOnlyToolStripMenuItem.Name = "ShowDifferencesOnlyToolStripMenuItem"
        Me.ShowDifferencesOnlyToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.ShowDifferencesOnlyToolStripMenuItem.Text = "Show Differences Only"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(137, 6)
        '
        'CopyImageToolStripMenuItem2
        '
        Me.CopyImageToolStripMenuItem2.Name = "CopyImageToolStripMenuItem2"
        Me.CopyImageToolStripMenuItem2.Size = New System.Drawing.Size(140, 22)
        Me.CopyImageToolStripMenuItem2.Text = "&Copy Image"
        '
        'copyToolStripMenuItem
        '
        Me.copyToolStripMenuItem.Name = "copyToolStripMenuItem"
        Me.copyToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.copyToolStripMenuItem.Text = "Export &Image"
        '
        'CopyDataToolStripMenuItem3
        '
        Me.CopyDataToolStripMenuItem3.Name = "CopyDataToolStripMenuItem3"
        Me.CopyDataToolStripMenuItem3.Size = New System.Drawing.Size(140, 22)
        Me.CopyDataToolStripMenuItem3.Text = "Copy D&ata"
        '
        'exportDataToolStripMenuItem
        '
        Me.exportDataToolStripMenuItem.Name = "exportDataToolStripMenuItem"
        Me.exportDataToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.exportDataToolStripMenuItem.Text = "&Export Data"
        '
        'HelpToolStripMenuItem5
        '
        Me.HelpToolStripMenuItem5.Name = "HelpToolStripMenuItem5"
        Me.HelpToolStripMenuItem5.Size = New System.Drawing.Size(140, 22)
        Me.HelpToolStripMenuItem5.Text = "&Help"
        '
        'HelpToolStripMenuItem1
        '
        Me.HelpToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BEoptHelpToolStripMenuItem, Me.BEoptWebsiteToolStripMenuItem, Me.ToolStripSeparator16, Me.BAHouseSimulationProtocolsToolStripMenuItem, Me.BASolutionCenterToolStripMenuItem, Me.NationalResidentialEfficiencyMeasuresDatabaseToolStripMenuItem, Me.ToolStripSeparator11, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem1.Name = "HelpToolStripMenuItem1"
        Me.HelpToolStripMenuItem1.Size = New System.Drawing.Size(41, 20)
        Me.HelpToolStripMenuItem1.Text = "&Help"
        '
        'BEoptHelpToolStripMenuItem
        '
        Me.BEoptHelpToolStripMenuItem.Name = "BEoptHelpToolStripMenuItem"
        Me.BEoptHelpToolStripMenuItem.Size = New System.Drawing.Size(315, 22)
        Me.BEoptHelpToolStripMenuItem.Text = "BEopt &Help"
        '
        'BEoptWebsiteToolStripMenuItem
        '
        Me.BEoptWebsiteToolStripMenuItem.Name = "BEoptWebsiteToolStripMenuItem"
        Me.BEoptWebsiteToolStripMenuItem.Size = New System.Drawing.Size(315, 22)
        Me.BEoptWebsiteToolStripMenuItem.Text = "BEopt Websi&te"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(312, 6)
        '
        'BAHouseSimulationProtocolsToolStripMenuItem
        '
        Me.BAHouseSimulationProtocolsToolStripMenuItem.Name = "BAHouseSimulationProtocolsToolStripMenuItem"
        Me.BAHouseSimulationProtocolsToolStripMenuItem.Size = New System.Drawing.Size(315, 22)
        Me.BAHouseSimulationProtocolsToolStripMenuItem.Text = "&Building America Housing Simulation Protocols"
        '
        'BASolutionCenterToolStripMenuItem
        '
        Me.BASolutionCenterToolStripMenuItem.Name = "BASolutionCenterToolStripMenuItem"
        Me.BASolutionCenterToolStripMenuItem.Size = New System.Drawing.Size(315, 22)
        Me.BASolutionCenterToolStripMenuItem.Text = "Building America &Solution Center"
        '
        'NationalResidentialEfficiencyMeasuresDatabaseToolStripMenuItem
        '
        Me.NationalResidentialEfficiencyMeasuresDatabaseToolStripMenuItem.Name = "NationalResidentialEfficiencyMeasuresDatabaseToolStripMenuItem"
        Me.NationalResidentialEfficiencyMeasuresDatabaseToolStripMenuItem.Size = New System.Drawing.Size(315, 22)
        Me.NationalResidentialEfficiencyMeasuresDatabaseToolStripMenuItem.Text = "&National Residential Efficiency Measures Database"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(312, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(315, 22)
        Me.AboutToolStripMenuItem.Text = "&About BEopt..."
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'MainToolStrip
        '
        Me.MainToolStrip.AutoSize = False
        Me.MainToolStrip.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.ImageScalingSize = New System.Drawing.Size(20, 19)
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbNewProject, Me.tsbOpenProject, Me.tsbSaveProject, Me.ToolStripSeparator1, Me.tslInput, Me.tsbGeometry, Me.tsbOptions, Me.tsbSite, Me.ToolStripSeparator3, Me.tslOutput, Me.tsbOutput, Me.ToolStripSeparator2, Me.tslRun, Me.tsbRun, Me.tsbPause, Me.tsbAbort})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 24)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(1083, 30)
        Me.MainToolStrip.TabIndex = 37
        Me.MainToolStrip.Text = "ToolStrip1"
        '
        'tsbNewProject
        '
        Me.tsbNewProject.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbNewProject.Image = CType(resources.GetObject("tsbNewProject.Image"), System.Drawing.Image)
        Me.tsbNewProject.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbNewProject.Name = "tsbNewProject"
        Me.tsbNewProject.Size = New System.Drawing.Size(24, 27)
        Me.tsbNewProject.Text = "New Project"
        Me.tsbNewProject.ToolTipText = "New Project"
        '
        'tsbOpenProject
        '
        Me.tsbOpenProject.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbOpenProject.Image = CType(resources.GetObject("tsbOpenProject.Image"), System.Drawing.Image)
        Me.tsbOpenProject.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbOpenProject.Name = "tsbOpenProject"
        Me.tsbOpenProject.Size = New System.Drawing.Size(24, 27)
        Me.tsbOpenProject.Text = "Open Project"
        Me.tsbOpenProject.ToolTipText = "Open Project"
        '
        'tsbSaveProject
        '
        Me.tsbSaveProject.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSaveProject.Image = CType(resources.GetObject("tsbSaveProject.Image"), System.Drawing.Image)
        Me.tsbSaveProject.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSaveProject.Name = "tsbSaveProject"
        Me.tsbSaveProject.Size = New System.Drawing.Size(24, 27)
        Me.tsbSaveProject.Text = "Save Project"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 30)
        '
        'tslInput
        '
        Me.tslInput.Name = "tslInput"
        Me.tslInput.Size = New System.Drawing.Size(34, 27)
        Me.tslInput.Text = "Input:"
        '
        'tsbGeometry
        '
        Me.tsbGeometry.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbGeometry.Image = CType(resources.GetObject("tsbGeometry.Image"), System.Drawing.Image)
        Me.tsbGeometry.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbGeometry.Name = "tsbGeometry"
        Me.tsbGeometry.Size = New System.Drawing.Size(24, 27)
        Me.tsbGeometry.Text = "ToolStripButton3"
        Me.tsbGeometry.ToolTipText = "Geometry Screen"
        '
        'tsbOptions
        '
        Me.tsbOptions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbOptions.Image = CType(resources.GetObject("tsbOptions.Image"), System.Drawing.Image)
        Me.tsbOptions.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbOptions.Name = "tsbOptions"
        Me.tsbOptions.Size = New System.Drawing.Size(24, 27)
        Me.tsbOptions.Text = "ToolStripButton4"
        Me.tsbOptions.ToolTipText = "Options Screen"
        '
        'tsbSite
        '
        Me.tsbSite.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSite.Image = CType(resources.GetObject("tsbSite.Image"), System.Drawing.Image)
        Me.tsbSite.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSite.Name = "tsbSite"
        Me.tsbSite.Size = New System.Drawing.Size(24, 27)
        Me.tsbSite.Text = "ToolStripButton5"
        Me.tsbSite.ToolTipText = "Site Screen"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 30)
        '
        'tslOutput
        '
        Me.tslOutput.Name = "tslOutput"
        Me.tslOutput.Size = New System.Drawing.Size(42, 27)
        Me.tslOutput.Text = "Output:"
        '
        'tsbOutput
        '
        Me.tsbOutput.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbOutput.Image = CType(resources.GetObject("tsbOutput.Image"), System.Drawing.Image)
        Me.tsbOutput.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbOutput.Name = "tsbOutput"
        Me.tsbOutput.Size = New System.Drawing.Size(24, 27)
        Me.tsbOutput.Text = "ToolStripButton2"
        Me.tsbOutput.ToolTipText = "Output Screen"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 30)
        '
        'tslRun
        '
        Me.tslRun.Name = "tslRun"
        Me.tslRun.Size = New System.Drawing.Size(30, 27)
        Me.tslRun.Text = "Run:"
        '
        'tsbRun
        '
        Me.tsbRun.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRun.Image = CType(resources.GetObject("tsbRun.Image"), System.Drawing.Image)
        Me.tsbRun.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRun.Name = "tsbRun"
        Me.tsbRun.Size = New System.Drawing.Size(24, 27)
        Me.tsbRun.Text = "Run Simulations"
        Me.tsbRun.ToolTipText = "Run Simulations"
        '
        'tsbPause
        '
        Me.tsbPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPause.Image = CType(resources.GetObject("tsbPause.Image"), System.Drawing.Image)
        Me.tsbPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPause.Name = "tsbPause"
        Me.tsbPause.Size = New System.Drawing.Size(24, 27)
        Me.tsbPause.Text = "Pause Simulations"
        Me.tsbPause.Visible = False
        '
        'tsbAbort
        '
        Me.tsbAbort.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbAbort.Image = CType(resources.GetObject("tsbAbort.Image"), System.Drawing.Image)
        Me.tsbAbort.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAbort.Name = "tsbAbort"
        Me.tsbAbort.Size = New System.Drawing.Size(24, 27)
        Me.tsbAbort.Text = "Stop Simulations"
        Me.tsbAbort.Visible = False
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        '
        'StatusStrip1
        '
        ' Fixed height: under Mono an auto-sized strip shrinks while its labels are empty, and the case tab above it resizes.
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.sbr_message, Me.sbr_SelectedPoint, Me.sbr_progress, Me.tspb_progress})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 646)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1083, 22)
        Me.StatusStrip1.TabIndex = 38
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'sbr_message
        '
        Me.sbr_message.Name = "sbr_message"
        Me.sbr_message.Size = New System.Drawing.Size(1068, 17)
        Me.sbr_message.Spring = True
        Me.sbr_message.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'sbr_SelectedPoint
        '
        Me.sbr_SelectedPoint.Name = "sbr_SelectedPoint"
        Me.sbr_SelectedPoint.Size = New System.Drawing.Size(0, 17)
        '
        'sbr_progress
        '
        Me.sbr_progress.ForeColor = System.Drawing.SystemColors.ControlText
        Me.sbr_progress.Name = "sbr_progress"
        Me.sbr_progress.Size = New System.Drawing.Size(0, 17)
        Me.sbr_progress.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.sbr_progress.Visible = False
        '
        'tspb_progress
        '
        Me.tspb_progress.Name = "tspb_progress"
        Me.tspb_progress.Size = New System.Drawing.Size(300, 16)
        Me.tspb_progress.Visible = False
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(111, 17)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        '
        'caseTabCntxtMenuStrip
        '
        Me.caseTabCntxtMenuStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.caseTabCntxtMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewCaseToolStripMenuItem, Me.RenameToolStripMenuItem, Me.ClearToolStripMenuItem, Me.ClearAllCasesToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.ToolStripSeparator4, Me.DesignModeToolStripMenuItem, Me.ParametricModeToolStripMenuItem, Me.OptimizationModeToolStripMenuItem, Me.ToolStripSeparator5, Me.HelpToolStripMenuItem})
        Me.caseTabCntxtMenuStrip.Name = "caseTabCntxtMenuStrip"
        Me.caseTabCntxtMenuStrip.Size = New System.Drawing.Size(178, 214)
        '
        'NewCaseToolStripMenuItem
        '
        Me.NewCaseToolStripMenuItem.Name = "NewCaseToolStripMenuItem"
        Me.NewCaseToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.NewCaseToolStripMenuItem.Text = "&New Case"
        '
        'RenameToolStripMenuItem
        '
        Me.RenameToolStripMenuItem.Name = "RenameToolStripMenuItem"
        Me.RenameToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.RenameToolStripMenuItem.Text = "&Rename..."
        '
        'ClearToolStripMenuItem
        '
        Me.ClearToolStripMenuItem.Name = "ClearToolStripMenuItem"
        Me.ClearToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.ClearToolStripMenuItem.Text = "C&lear..."
        '
        'ClearAllCasesToolStripMenuItem
        '
        Me.ClearAllCasesToolStripMenuItem.Name = "ClearAllCasesToolStripMenuItem"
        Me.ClearAllCasesToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.ClearAllCasesToolStripMenuItem.Text = "Clear &All Cases..."
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.DeleteToolStripMenuItem.Text = "&Delete..."
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(174, 6)
        '
        'DesignModeToolStripMenuItem
        '
        Me.DesignModeToolStripMenuItem.Name = "DesignModeToolStripMenuItem"
        Me.DesignModeToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.DesignModeToolStripMenuItem.Text = "Desi&gn Mode"
        '
        'ParametricModeToolStripMenuItem
        '
        Me.ParametricModeToolStripMenuItem.Name = "ParametricModeToolStripMenuItem"
        Me.ParametricModeToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.ParametricModeToolStripMenuItem.Text = "&Parametric Mode"
        '
        'OptimizationModeToolStripMenuItem
        '
        Me.OptimizationModeToolStripMenuItem.Name = "OptimizationModeToolStripMenuItem"
        Me.OptimizationModeToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.OptimizationModeToolStripMenuItem.Text = "&Optimization Mode"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(174, 6)
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'runTimer
        '
        Me.runTimer.Interval = 500
        '
        'tmrHandleCountChecker
        '
        Me.tmrHandleCountChecker.Interval = 500
        '
        'cmsOptionManagement
        '
        Me.cmsOptionManagement.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsOptionManagement.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionManagerContextToolStripMenuItem, Me.ChooseColumnsToolStripMenuItem, Me.ToolStripSeparator17, Me.HelpToolStripMenuItem2})
        Me.cmsOptionManagement.Name = "cmsOptionManagement"
        Me.cmsOptionManagement.Size = New System.Drawing.Size(175, 76)
        '
        'OptionManagerContextToolStripMenuItem
        '
        Me.OptionManagerContextToolStripMenuItem.Name = "OptionManagerContextToolStripMenuItem"
        Me.OptionManagerContextToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.OptionManagerContextToolStripMenuItem.Text = "&Option Manager..."
        '
        'ChooseColumnsToolStripMenuItem
        '
        Me.ChooseColumnsToolStripMenuItem.Name = "ChooseColumnsToolStripMenuItem"
        Me.ChooseColumnsToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.ChooseColumnsToolStripMenuItem.Text = "Choo&se Columns..."
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(171, 6)
        '
        'HelpToolStripMenuItem2
        '
        Me.HelpToolStripMenuItem2.Name = "HelpToolStripMenuItem2"
        Me.HelpToolStripMenuItem2.Size = New System.Drawing.Size(174, 22)
        Me.HelpToolStripMenuItem2.Text = "&Help"
        '
        'tbCases
        '
        Me.tbCases.AllowDrop = True
        Me.tbCases.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbCases.HideTab = False
        Me.tbCases.ItemSize = New System.Drawing.Size(0, 20)
        Me.tbCases.Location = New System.Drawing.Point(0, 54)
        Me.tbCases.Name = "tbCases"
        Me.tbCases.SelectedIndex = 0
        Me.tbCases.Size = New System.Drawing.Size(1083, 592)
        Me.tbCases.TabIndex = 45
        '
        'BEopt_MainForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1083, 668)
        Me.Controls.Add(Me.tbCases)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(750, 549)
        Me.Name = "BEopt_MainForm"
        Me.Text = "BEopt"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.caseTabCntxtMenuStrip.ResumeLayout(False)
        Me.cmsOptionManagement.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
