Partial Class SiteControl
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SiteControl))
        Me.tcFuelTypes = New System.Windows.Forms.TabControl()
        Me.tpElectricity = New System.Windows.Forms.TabPage()
        Me.gpSellback = New System.Windows.Forms.GroupBox()
        Me.cmbPVConnectionFee = New System.Windows.Forms.ComboBox()
        Me.lblPVConnectionFee = New System.Windows.Forms.Label()
        Me.pnlFeedInTariff = New System.Windows.Forms.Panel()
        Me.lblFeedInTariffNote = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtFeedInTariffEscalation = New System.Windows.Forms.TextBox()
        Me.txtFeedInTariffValue = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rbFeedInTariff = New System.Windows.Forms.RadioButton()
        Me.txtPVConnectionFee = New System.Windows.Forms.TextBox()
        Me.rbNetMetering = New System.Windows.Forms.RadioButton()
        Me.pnlNetMetering = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.rbSellbackUserSpecifiedElectricity = New System.Windows.Forms.RadioButton()
        Me.txtSellbackRateElectricity = New System.Windows.Forms.TextBox()
        Me.rbSellbackRetailCostElectricity = New System.Windows.Forms.RadioButton()
        Me.lblSellbackRateElectricity = New System.Windows.Forms.Label()
        Me.gpRatesElectricity = New System.Windows.Forms.GroupBox()
        Me.rbUtilityRateComplex = New System.Windows.Forms.RadioButton()
        Me.rbUtilityRateSimple = New System.Windows.Forms.RadioButton()
        Me.lblFuelEscalationElectricityUnits = New System.Windows.Forms.Label()
        Me.lblFuelEscalationElectricity = New System.Windows.Forms.Label()
        Me.txtlFuelEscalationElectricity = New System.Windows.Forms.TextBox()
        Me.pnlUtilityRateComplex = New System.Windows.Forms.Panel()
        Me.btnEditCustomRate = New System.Windows.Forms.Button()
        Me.rbComplexUserRateElec = New System.Windows.Forms.RadioButton()
        Me.btnDeleteCustomRate = New System.Windows.Forms.Button()
        Me.btnViewOpenEIUtilityRate = New System.Windows.Forms.Button()
        Me.rbComplexOpenEIRateElec = New System.Windows.Forms.RadioButton()
        Me.btnAddCustomRate = New System.Windows.Forms.Button()
        Me.cmbOpenEIutilityRate = New MELTEBEX.BEopt.BEoptCommon.BEoptComboBox()
        Me.cmbCustomRate = New MELTEBEX.BEopt.BEoptCommon.BEoptComboBox()
        Me.btnCopyOpenEIRate = New System.Windows.Forms.Button()
        Me.btnLookupZip = New System.Windows.Forms.Button()
        Me.pnlUtilityRateSimple = New System.Windows.Forms.Panel()
        Me.lblElecLine = New System.Windows.Forms.Label()
        Me.txtAverageRateElectricity = New System.Windows.Forms.TextBox()
        Me.rbSimpleUserRateElec = New System.Windows.Forms.RadioButton()
        Me.lblAverageRateElectricityUnits = New System.Windows.Forms.Label()
        Me.rbSimpleStateRateElec = New System.Windows.Forms.RadioButton()
        Me.lblFixedRateElectricityUnits = New System.Windows.Forms.Label()
        Me.rbSimpleNationalRateElec = New System.Windows.Forms.RadioButton()
        Me.lblMarginalRateElectricityUnits = New System.Windows.Forms.Label()
        Me.lblMarginalRateElectricity = New System.Windows.Forms.Label()
        Me.lblAverageRateElectricity = New System.Windows.Forms.Label()
        Me.txtMarginalRateElectricity = New System.Windows.Forms.TextBox()
        Me.lblFixedRateElectricity = New System.Windows.Forms.Label()
        Me.txtFixedRateElectricity = New System.Windows.Forms.TextBox()
        Me.gbEnergyFactorsElectricity = New System.Windows.Forms.GroupBox()
        Me.lblEFElectricityCO2eFactorUnits = New System.Windows.Forms.Label()
        Me.lblEFElectricitySiteRatio = New System.Windows.Forms.Label()
        Me.txtEFElectricityCO2eFactor = New System.Windows.Forms.TextBox()
        Me.txtEFElectricitySiteRatio = New System.Windows.Forms.TextBox()
        Me.tpNaturalGas = New System.Windows.Forms.TabPage()
        Me.gpRatesNatGas = New System.Windows.Forms.GroupBox()
        Me.lblGasLine = New System.Windows.Forms.Label()
        Me.lblAverageRateNatGasUnits = New System.Windows.Forms.Label()
        Me.lblFixedRateNatGasUnits = New System.Windows.Forms.Label()
        Me.lblMarginalRateNatGasUnits = New System.Windows.Forms.Label()
        Me.lblAverageRateNatGas = New System.Windows.Forms.Label()
        Me.lblFixedRateNatGas = New System.Windows.Forms.Label()
        Me.lblMarginalRateNatGas = New System.Windows.Forms.Label()
        Me.txtAverageRateNatGas = New System.Windows.Forms.TextBox()
        Me.txtFixedRateNatGas = New System.Windows.Forms.TextBox()
        Me.txtMarginalRateNatGas = New System.Windows.Forms.TextBox()
        Me.lblFuelEscalationNatGasUnits = New System.Windows.Forms.Label()
        Me.lblFuelEscalationNatGas = New System.Windows.Forms.Label()
        Me.txtlFuelEscalationNatGas = New System.Windows.Forms.TextBox()
        Me.rbNationalAverageRatesNatGas = New System.Windows.Forms.RadioButton()
        Me.rbStateAverageRateNatGas = New System.Windows.Forms.RadioButton()
        Me.rbUserSpecifiedRateNatGas = New System.Windows.Forms.RadioButton()
        Me.gbEnergyFactorsNatGas = New System.Windows.Forms.GroupBox()
        Me.lblEFNatGasCO2eFactorUnits = New System.Windows.Forms.Label()
        Me.lblEFNatGasCO2eFactor = New System.Windows.Forms.Label()
        Me.lblEFNatGasSiteRatio = New System.Windows.Forms.Label()
        Me.txtEFNatGasCO2eFactor = New System.Windows.Forms.TextBox()
        Me.txtEFNatGasSiteRatio = New System.Windows.Forms.TextBox()
        Me.tpOil = New System.Windows.Forms.TabPage()
        Me.gpRatesOil = New System.Windows.Forms.GroupBox()
        Me.lblOilLine = New System.Windows.Forms.Label()
        Me.lblMarginalRateOilUnits = New System.Windows.Forms.Label()
        Me.lblMarginalRateOil = New System.Windows.Forms.Label()
        Me.txtMarginalRateOil = New System.Windows.Forms.TextBox()
        Me.Label23lblFuelEscalationOilUnits = New System.Windows.Forms.Label()
        Me.lblFuelEscalationOil = New System.Windows.Forms.Label()
        Me.txtlFuelEscalationOil = New System.Windows.Forms.TextBox()
        Me.rbNationalAverageRatesOil = New System.Windows.Forms.RadioButton()
        Me.rbStateAverageRateOil = New System.Windows.Forms.RadioButton()
        Me.rbUserSpecifiedRateOil = New System.Windows.Forms.RadioButton()
        Me.gbEnergyFactorsOil = New System.Windows.Forms.GroupBox()
        Me.lblEFOilCO2eFactorUnits = New System.Windows.Forms.Label()
        Me.lblEFOilCO2eFactor = New System.Windows.Forms.Label()
        Me.lblEFOilSiteRatio = New System.Windows.Forms.Label()
        Me.txtEFOilCO2eFactor = New System.Windows.Forms.TextBox()
        Me.txtEFOilSiteRatio = New System.Windows.Forms.TextBox()
        Me.tpPropane = New System.Windows.Forms.TabPage()
        Me.gpRatesPropane = New System.Windows.Forms.GroupBox()
        Me.lblPropaneLine = New System.Windows.Forms.Label()
        Me.lblMarginalRatePropaneUnits = New System.Windows.Forms.Label()
        Me.lblMarginalRatePropane = New System.Windows.Forms.Label()
        Me.txtMarginalRatePropane = New System.Windows.Forms.TextBox()
        Me.lblFuelEscalationPropaneUnits = New System.Windows.Forms.Label()
        Me.lblFuelEscalationPropane = New System.Windows.Forms.Label()
        Me.txtlFuelEscalationPropane = New System.Windows.Forms.TextBox()
        Me.rbNationalAverageRatesPropane = New System.Windows.Forms.RadioButton()
        Me.rbStateAverageRatePropane = New System.Windows.Forms.RadioButton()
        Me.rbUserSpecifiedRatePropane = New System.Windows.Forms.RadioButton()
        Me.gbEnergyFactorsPropane = New System.Windows.Forms.GroupBox()
        Me.lblEFPropaneCO2eFactorUnits = New System.Windows.Forms.Label()
        Me.lblEFPropaneCO2eFactor = New System.Windows.Forms.Label()
        Me.lblEFPropaneSiteRatio = New System.Windows.Forms.Label()
        Me.txtEFPropaneCO2eFactor = New System.Windows.Forms.TextBox()
        Me.txtEFPropaneSiteRatio = New System.Windows.Forms.TextBox()
        Me.gbEconomics = New System.Windows.Forms.GroupBox()
        Me.txtPVLaborCostMultiplier = New System.Windows.Forms.TextBox()
        Me.txtPVMaterialCostMultiplier = New System.Windows.Forms.TextBox()
        Me.lblPVMaterialMultiplier = New System.Windows.Forms.Label()
        Me.lblPVLaborMultiplier = New System.Windows.Forms.Label()
        Me.lblEfficiencyLaborMultiplier = New System.Windows.Forms.Label()
        Me.txtEfficiencyLaborCostMultiplier = New System.Windows.Forms.TextBox()
        Me.lblEfficiencyMaterialMultiplier = New System.Windows.Forms.Label()
        Me.txtEfficiencyMaterialCostMultiplier = New System.Windows.Forms.TextBox()
        Me.lblDiscountRateUnits = New System.Windows.Forms.Label()
        Me.lblInflationRateUnits = New System.Windows.Forms.Label()
        Me.lblProjectPeriodUnits = New System.Windows.Forms.Label()
        Me.txtDiscountRate = New System.Windows.Forms.TextBox()
        Me.txtInflationRate = New System.Windows.Forms.TextBox()
        Me.txtProjectPeriod = New System.Windows.Forms.TextBox()
        Me.lblDiscountRate = New System.Windows.Forms.Label()
        Me.lblInflationRate = New System.Windows.Forms.Label()
        Me.lblProjectPeriod = New System.Windows.Forms.Label()
        Me.gbLoan = New System.Windows.Forms.GroupBox()
        Me.lblDownPaymentUnits = New System.Windows.Forms.Label()
        Me.txtDownPayment = New System.Windows.Forms.TextBox()
        Me.lblDownPayment = New System.Windows.Forms.Label()
        Me.pnlRetrofitPaymentType = New System.Windows.Forms.Panel()
        Me.rbRetrofitCash = New System.Windows.Forms.RadioButton()
        Me.lblRetrofitPaymentType = New System.Windows.Forms.Label()
        Me.rbRetrofitTaxDeductibleLoan = New System.Windows.Forms.RadioButton()
        Me.rbRetrofitLoan = New System.Windows.Forms.RadioButton()
        Me.lblMarginalTaxRateStateUnits = New System.Windows.Forms.Label()
        Me.txtMarginalIncomeTaxRateState = New System.Windows.Forms.TextBox()
        Me.lblMarginalTaxRateState = New System.Windows.Forms.Label()
        Me.lblMarginalTaxRateFederalUnits = New System.Windows.Forms.Label()
        Me.lblMortgageRateUnits = New System.Windows.Forms.Label()
        Me.lblMortgagePeriodUnits = New System.Windows.Forms.Label()
        Me.lblMarginalTaxRateFederal = New System.Windows.Forms.Label()
        Me.lblLoanRate = New System.Windows.Forms.Label()
        Me.lblLoanPeriod = New System.Windows.Forms.Label()
        Me.txtMarginalIncomeTaxRateFederal = New System.Windows.Forms.TextBox()
        Me.txtLoanInterestRate = New System.Windows.Forms.TextBox()
        Me.txtLoanPeriod = New System.Windows.Forms.TextBox()
        Me.gbBuilding = New System.Windows.Forms.GroupBox()
        Me.btnDownloadWeatherFile = New System.Windows.Forms.Button()
        Me.btnVisualizeWeather = New System.Windows.Forms.Button()
        Me.cmbEPWLocation = New MELTEBEX.BEopt.BEoptCommon.BEoptComboBox()
        Me.cmbTerrain = New System.Windows.Forms.ComboBox()
        Me.lblTerrain = New System.Windows.Forms.Label()
        Me.txtGroundConductivity = New System.Windows.Forms.TextBox()
        Me.lblGroundConductivity = New System.Windows.Forms.Label()
        Me.lblGroundConductivityUnits = New System.Windows.Forms.Label()
        Me.lblEPWLocation = New System.Windows.Forms.Label()
        Me.siteToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrCalcValues = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.lblIncentives = New System.Windows.Forms.Label()
        Me.btnPVincentives = New System.Windows.Forms.Button()
        Me.btnEfficiencyIncentives = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblBldgName = New System.Windows.Forms.Label()
        Me.lblBldgStreet = New System.Windows.Forms.Label()
        Me.lblBldgCity = New System.Windows.Forms.Label()
        Me.lblBldgState = New System.Windows.Forms.Label()
        Me.lblBldgZip = New System.Windows.Forms.Label()
        Me.lblBldgNotes = New System.Windows.Forms.Label()
        Me.txtBldgNotes = New System.Windows.Forms.TextBox()
        Me.txtBldgName = New System.Windows.Forms.TextBox()
        Me.txtBldgStreet = New System.Windows.Forms.TextBox()
        Me.txtBldgCity = New System.Windows.Forms.TextBox()
        Me.txtBldgState = New System.Windows.Forms.TextBox()
        Me.txtBldgZip = New System.Windows.Forms.TextBox()
        Me.gbProject = New System.Windows.Forms.GroupBox()
        Me.txtBldgCountry = New System.Windows.Forms.TextBox()
        Me.lblBldgCountry = New System.Windows.Forms.Label()
        Me.btnHideShow = New System.Windows.Forms.Button()
        Me.rbEFElectricityCO2eFactor = New System.Windows.Forms.RadioButton()
        Me.rbEFElectricityCO2eFile = New System.Windows.Forms.RadioButton()
        Me.cmbEFElectricityCO2eFile = New MELTEBEX.BEopt.BEoptCommon.BEoptComboBox()
        Me.tcFuelTypes.SuspendLayout()
        Me.tpElectricity.SuspendLayout()
        Me.gpSellback.SuspendLayout()
        Me.pnlFeedInTariff.SuspendLayout()
        Me.pnlNetMetering.SuspendLayout()
        Me.gpRatesElectricity.SuspendLayout()
        Me.pnlUtilityRateComplex.SuspendLayout()
        Me.pnlUtilityRateSimple.SuspendLayout()
        Me.gbEnergyFactorsElectricity.SuspendLayout()
        Me.tpNaturalGas.SuspendLayout()
        Me.gpRatesNatGas.SuspendLayout()
        Me.gbEnergyFactorsNatGas.SuspendLayout()
        Me.tpOil.SuspendLayout()
        Me.gpRatesOil.SuspendLayout()
        Me.gbEnergyFactorsOil.SuspendLayout()
        Me.tpPropane.SuspendLayout()
        Me.gpRatesPropane.SuspendLayout()
        Me.gbEnergyFactorsPropane.SuspendLayout()
        Me.gbEconomics.SuspendLayout()
        Me.gbLoan.SuspendLayout()
        Me.pnlRetrofitPaymentType.SuspendLayout()
        Me.gbBuilding.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.gbProject.SuspendLayout()
        Me.SuspendLayout()
        '
        'tcFuelTypes
        '
        Me.tcFuelTypes.Controls.Add(Me.tpElectricity)
        Me.tcFuelTypes.Controls.Add(Me.tpNaturalGas)
        Me.tcFuelTypes.Controls.Add(Me.tpOil)
        Me.tcFuelTypes.Controls.Add(Me.tpPropane)
        Me.tcFuelTypes.Location = New System.Drawing.Point(17, 289)
        Me.tcFuelTypes.Name = "tcFuelTypes"
        Me.tcFuelTypes.SelectedIndex = 0
        Me.tcFuelTypes.Size = New System.Drawing.Size(693, 282)
        Me.tcFuelTypes.TabIndex = 9
        '
        'tpElectricity
        '
        Me.tpElectricity.BackColor = System.Drawing.SystemColors.Control
        Me.tpElectricity.Controls.Add(Me.gpSellback)
        Me.tpElectricity.Controls.Add(Me.gpRatesElectricity)
        Me.tpElectricity.Controls.Add(Me.gbEnergyFactorsElectricity)
        Me.tpElectricity.Location = New System.Drawing.Point(4, 22)
        Me.tpElectricity.Name = "tpElectricity"
        Me.tpElectricity.Padding = New System.Windows.Forms.Padding(3)
        Me.tpElectricity.Size = New System.Drawing.Size(685, 256)
        Me.tpElectricity.TabIndex = 0
        Me.tpElectricity.Text = "Electricity"
        '
        'gpSellback
        '
        Me.gpSellback.Controls.Add(Me.cmbPVConnectionFee)
        Me.gpSellback.Controls.Add(Me.lblPVConnectionFee)
        Me.gpSellback.Controls.Add(Me.pnlFeedInTariff)
        Me.gpSellback.Controls.Add(Me.rbFeedInTariff)
        Me.gpSellback.Controls.Add(Me.txtPVConnectionFee)
        Me.gpSellback.Controls.Add(Me.rbNetMetering)
        Me.gpSellback.Controls.Add(Me.pnlNetMetering)
        Me.gpSellback.Location = New System.Drawing.Point(356, 6)
        Me.gpSellback.Name = "gpSellback"
        Me.gpSellback.Size = New System.Drawing.Size(323, 141)
        Me.gpSellback.TabIndex = 6
        Me.gpSellback.TabStop = False
        Me.gpSellback.Text = "PV Compensation"
        '
        'cmbPVConnectionFee
        '
        Me.cmbPVConnectionFee.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPVConnectionFee.Font = Me.Font
        Me.cmbPVConnectionFee.FormattingEnabled = True
        Me.cmbPVConnectionFee.Items.AddRange(New Object() {"$", "$/kW"})
        Me.cmbPVConnectionFee.Location = New System.Drawing.Point(259, 116)
        Me.cmbPVConnectionFee.Name = "cmbPVConnectionFee"
        Me.cmbPVConnectionFee.Size = New System.Drawing.Size(59, 21)
        Me.cmbPVConnectionFee.TabIndex = 34
        '
        'lblPVConnectionFee
        '
        Me.lblPVConnectionFee.AutoSize = True
        Me.lblPVConnectionFee.Location = New System.Drawing.Point(17, 120)
        Me.lblPVConnectionFee.Name = "lblPVConnectionFee"
        Me.lblPVConnectionFee.Size = New System.Drawing.Size(144, 13)
        Me.lblPVConnectionFee.TabIndex = 33
        Me.lblPVConnectionFee.Text = "Monthly Grid Connection Fee"
        '
        'pnlFeedInTariff
        '
        Me.pnlFeedInTariff.Controls.Add(Me.lblFeedInTariffNote)
        Me.pnlFeedInTariff.Controls.Add(Me.Label5)
        Me.pnlFeedInTariff.Controls.Add(Me.Label4)
        Me.pnlFeedInTariff.Controls.Add(Me.txtFeedInTariffEscalation)
        Me.pnlFeedInTariff.Controls.Add(Me.txtFeedInTariffValue)
        Me.pnlFeedInTariff.Controls.Add(Me.Label6)
        Me.pnlFeedInTariff.Controls.Add(Me.Label2)
        Me.pnlFeedInTariff.Location = New System.Drawing.Point(41, 39)
        Me.pnlFeedInTariff.Name = "pnlFeedInTariff"
        Me.pnlFeedInTariff.Size = New System.Drawing.Size(273, 72)
        Me.pnlFeedInTariff.TabIndex = 32
        Me.pnlFeedInTariff.Visible = False
        '
        'lblFeedInTariffNote
        '
        Me.lblFeedInTariffNote.AutoSize = True
        Me.lblFeedInTariffNote.Font = Me.Font
        Me.lblFeedInTariffNote.Location = New System.Drawing.Point(3, 49)
        Me.lblFeedInTariffNote.Name = "lblFeedInTariffNote"
        Me.lblFeedInTariffNote.Size = New System.Drawing.Size(231, 13)
        Me.lblFeedInTariffNote.TabIndex = 31
        Me.lblFeedInTariffNote.Text = "Note: Applies to full (not excess) PV production."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(5, 27)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 30
        Me.Label5.Text = "Escalation (Real)"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(5, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(67, 13)
        Me.Label4.TabIndex = 30
        Me.Label4.Text = "Hourly Value"
        '
        'txtFeedInTariffEscalation
        '
        Me.txtFeedInTariffEscalation.Location = New System.Drawing.Point(174, 23)
        Me.txtFeedInTariffEscalation.Name = "txtFeedInTariffEscalation"
        Me.txtFeedInTariffEscalation.Size = New System.Drawing.Size(50, 20)
        Me.txtFeedInTariffEscalation.TabIndex = 9
        Me.txtFeedInTariffEscalation.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtFeedInTariffValue
        '
        Me.txtFeedInTariffValue.Location = New System.Drawing.Point(174, 2)
        Me.txtFeedInTariffValue.Name = "txtFeedInTariffValue"
        Me.txtFeedInTariffValue.Size = New System.Drawing.Size(50, 20)
        Me.txtFeedInTariffValue.TabIndex = 9
        Me.txtFeedInTariffValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(229, 27)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(40, 13)
        Me.Label6.TabIndex = 28
        Me.Label6.Text = "%/year"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(229, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 13)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "$/kWh"
        '
        'rbFeedInTariff
        '
        Me.rbFeedInTariff.AutoSize = True
        Me.rbFeedInTariff.Location = New System.Drawing.Point(108, 20)
        Me.rbFeedInTariff.Name = "rbFeedInTariff"
        Me.rbFeedInTariff.Size = New System.Drawing.Size(87, 17)
        Me.rbFeedInTariff.TabIndex = 29
        Me.rbFeedInTariff.TabStop = True
        Me.rbFeedInTariff.Text = "Feed-in Tariff"
        Me.rbFeedInTariff.UseVisualStyleBackColor = True
        '
        'txtPVConnectionFee
        '
        Me.txtPVConnectionFee.Location = New System.Drawing.Point(203, 117)
        Me.txtPVConnectionFee.Name = "txtPVConnectionFee"
        Me.txtPVConnectionFee.Size = New System.Drawing.Size(50, 20)
        Me.txtPVConnectionFee.TabIndex = 10
        Me.txtPVConnectionFee.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'rbNetMetering
        '
        Me.rbNetMetering.AutoSize = True
        Me.rbNetMetering.Location = New System.Drawing.Point(16, 20)
        Me.rbNetMetering.Name = "rbNetMetering"
        Me.rbNetMetering.Size = New System.Drawing.Size(86, 17)
        Me.rbNetMetering.TabIndex = 29
        Me.rbNetMetering.TabStop = True
        Me.rbNetMetering.Text = "Net Metering"
        Me.rbNetMetering.UseVisualStyleBackColor = True
        '
        'pnlNetMetering
        '
        Me.pnlNetMetering.Controls.Add(Me.Label3)
        Me.pnlNetMetering.Controls.Add(Me.rbSellbackUserSpecifiedElectricity)
        Me.pnlNetMetering.Controls.Add(Me.txtSellbackRateElectricity)
        Me.pnlNetMetering.Controls.Add(Me.rbSellbackRetailCostElectricity)
        Me.pnlNetMetering.Controls.Add(Me.lblSellbackRateElectricity)
        Me.pnlNetMetering.Location = New System.Drawing.Point(29, 43)
        Me.pnlNetMetering.Name = "pnlNetMetering"
        Me.pnlNetMetering.Size = New System.Drawing.Size(281, 73)
        Me.pnlNetMetering.TabIndex = 31
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.6!, System.Drawing.FontStyle.Underline)
        Me.Label3.Location = New System.Drawing.Point(5, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(126, 12)
        Me.Label3.TabIndex = 30
        Me.Label3.Text = "Annual Excess Sellback Rate"
        '
        'rbSellbackUserSpecifiedElectricity
        '
        Me.rbSellbackUserSpecifiedElectricity.AutoSize = True
        Me.rbSellbackUserSpecifiedElectricity.Location = New System.Drawing.Point(8, 47)
        Me.rbSellbackUserSpecifiedElectricity.Name = "rbSellbackUserSpecifiedElectricity"
        Me.rbSellbackUserSpecifiedElectricity.Size = New System.Drawing.Size(94, 17)
        Me.rbSellbackUserSpecifiedElectricity.TabIndex = 8
        Me.rbSellbackUserSpecifiedElectricity.Text = "User Specified"
        Me.rbSellbackUserSpecifiedElectricity.UseVisualStyleBackColor = True
        '
        'txtSellbackRateElectricity
        '
        Me.txtSellbackRateElectricity.Enabled = False
        Me.txtSellbackRateElectricity.Location = New System.Drawing.Point(174, 32)
        Me.txtSellbackRateElectricity.Name = "txtSellbackRateElectricity"
        Me.txtSellbackRateElectricity.Size = New System.Drawing.Size(50, 20)
        Me.txtSellbackRateElectricity.TabIndex = 9
        Me.txtSellbackRateElectricity.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtSellbackRateElectricity, "Marginal rate of electricity at which annual excess PV production is credited")
        '
        'rbSellbackRetailCostElectricity
        '
        Me.rbSellbackRetailCostElectricity.AutoSize = True
        Me.rbSellbackRetailCostElectricity.Checked = True
        Me.rbSellbackRetailCostElectricity.Location = New System.Drawing.Point(8, 24)
        Me.rbSellbackRetailCostElectricity.Name = "rbSellbackRetailCostElectricity"
        Me.rbSellbackRetailCostElectricity.Size = New System.Drawing.Size(124, 17)
        Me.rbSellbackRetailCostElectricity.TabIndex = 7
        Me.rbSellbackRetailCostElectricity.TabStop = True
        Me.rbSellbackRetailCostElectricity.Text = "Retail Electricity Cost"
        Me.rbSellbackRetailCostElectricity.UseVisualStyleBackColor = True
        '
        'lblSellbackRateElectricity
        '
        Me.lblSellbackRateElectricity.AutoSize = True
        Me.lblSellbackRateElectricity.Location = New System.Drawing.Point(230, 34)
        Me.lblSellbackRateElectricity.Name = "lblSellbackRateElectricity"
        Me.lblSellbackRateElectricity.Size = New System.Drawing.Size(41, 13)
        Me.lblSellbackRateElectricity.TabIndex = 28
        Me.lblSellbackRateElectricity.Text = "$/kWh"
        '
        'gpRatesElectricity
        '
        Me.gpRatesElectricity.Controls.Add(Me.rbUtilityRateComplex)
        Me.gpRatesElectricity.Controls.Add(Me.rbUtilityRateSimple)
        Me.gpRatesElectricity.Controls.Add(Me.lblFuelEscalationElectricityUnits)
        Me.gpRatesElectricity.Controls.Add(Me.lblFuelEscalationElectricity)
        Me.gpRatesElectricity.Controls.Add(Me.txtlFuelEscalationElectricity)
        Me.gpRatesElectricity.Controls.Add(Me.pnlUtilityRateComplex)
        Me.gpRatesElectricity.Controls.Add(Me.pnlUtilityRateSimple)
        Me.gpRatesElectricity.Location = New System.Drawing.Point(9, 6)
        Me.gpRatesElectricity.Name = "gpRatesElectricity"
        Me.gpRatesElectricity.Size = New System.Drawing.Size(341, 156)
        Me.gpRatesElectricity.TabIndex = 5
        Me.gpRatesElectricity.TabStop = False
        Me.gpRatesElectricity.Text = "Utility Rates"
        '
        'rbUtilityRateComplex
        '
        Me.rbUtilityRateComplex.AutoSize = True
        Me.rbUtilityRateComplex.Location = New System.Drawing.Point(78, 20)
        Me.rbUtilityRateComplex.Name = "rbUtilityRateComplex"
        Me.rbUtilityRateComplex.Size = New System.Drawing.Size(64, 17)
        Me.rbUtilityRateComplex.TabIndex = 28
        Me.rbUtilityRateComplex.TabStop = True
        Me.rbUtilityRateComplex.Text = "Detailed"
        Me.siteToolTip.SetToolTip(Me.rbUtilityRateComplex, "Time-of-use, tiered, real-time pricing rates")
        Me.rbUtilityRateComplex.UseVisualStyleBackColor = True
        '
        'rbUtilityRateSimple
        '
        Me.rbUtilityRateSimple.AutoSize = True
        Me.rbUtilityRateSimple.Location = New System.Drawing.Point(16, 20)
        Me.rbUtilityRateSimple.Name = "rbUtilityRateSimple"
        Me.rbUtilityRateSimple.Size = New System.Drawing.Size(56, 17)
        Me.rbUtilityRateSimple.TabIndex = 28
        Me.rbUtilityRateSimple.TabStop = True
        Me.rbUtilityRateSimple.Text = "Simple"
        Me.siteToolTip.SetToolTip(Me.rbUtilityRateSimple, "Flat rates")
        Me.rbUtilityRateSimple.UseVisualStyleBackColor = True
        '
        'lblFuelEscalationElectricityUnits
        '
        Me.lblFuelEscalationElectricityUnits.AutoSize = True
        Me.lblFuelEscalationElectricityUnits.Location = New System.Drawing.Point(285, 132)
        Me.lblFuelEscalationElectricityUnits.Name = "lblFuelEscalationElectricityUnits"
        Me.lblFuelEscalationElectricityUnits.Size = New System.Drawing.Size(40, 13)
        Me.lblFuelEscalationElectricityUnits.TabIndex = 15
        Me.lblFuelEscalationElectricityUnits.Text = "%/year"
        '
        'lblFuelEscalationElectricity
        '
        Me.lblFuelEscalationElectricity.AutoSize = True
        Me.lblFuelEscalationElectricity.Location = New System.Drawing.Point(15, 132)
        Me.lblFuelEscalationElectricity.Name = "lblFuelEscalationElectricity"
        Me.lblFuelEscalationElectricity.Size = New System.Drawing.Size(110, 13)
        Me.lblFuelEscalationElectricity.TabIndex = 14
        Me.lblFuelEscalationElectricity.Text = "Fuel Escalation (Real)"
        '
        'txtlFuelEscalationElectricity
        '
        Me.txtlFuelEscalationElectricity.Location = New System.Drawing.Point(229, 129)
        Me.txtlFuelEscalationElectricity.Name = "txtlFuelEscalationElectricity"
        Me.txtlFuelEscalationElectricity.Size = New System.Drawing.Size(50, 20)
        Me.txtlFuelEscalationElectricity.TabIndex = 6
        Me.txtlFuelEscalationElectricity.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtlFuelEscalationElectricity, "Real fuel escalation rate for electricity (excludes inflation)")
        '
        'pnlUtilityRateComplex
        '
        Me.pnlUtilityRateComplex.Controls.Add(Me.btnEditCustomRate)
        Me.pnlUtilityRateComplex.Controls.Add(Me.rbComplexUserRateElec)
        Me.pnlUtilityRateComplex.Controls.Add(Me.btnDeleteCustomRate)
        Me.pnlUtilityRateComplex.Controls.Add(Me.btnViewOpenEIUtilityRate)
        Me.pnlUtilityRateComplex.Controls.Add(Me.rbComplexOpenEIRateElec)
        Me.pnlUtilityRateComplex.Controls.Add(Me.btnAddCustomRate)
        Me.pnlUtilityRateComplex.Controls.Add(Me.cmbOpenEIutilityRate)
        Me.pnlUtilityRateComplex.Controls.Add(Me.cmbCustomRate)
        Me.pnlUtilityRateComplex.Controls.Add(Me.btnCopyOpenEIRate)
        Me.pnlUtilityRateComplex.Controls.Add(Me.btnLookupZip)
        Me.pnlUtilityRateComplex.Location = New System.Drawing.Point(30, 39)
        Me.pnlUtilityRateComplex.Name = "pnlUtilityRateComplex"
        Me.pnlUtilityRateComplex.Size = New System.Drawing.Size(310, 79)
        Me.pnlUtilityRateComplex.TabIndex = 32
        '
        'btnEditCustomRate
        '
        Me.btnEditCustomRate.Image = My.Resources.Resources.data
        Me.btnEditCustomRate.Location = New System.Drawing.Point(290, 48)
        Me.btnEditCustomRate.Name = "btnEditCustomRate"
        Me.btnEditCustomRate.Size = New System.Drawing.Size(21, 21)
        Me.btnEditCustomRate.TabIndex = 34
        Me.siteToolTip.SetToolTip(Me.btnEditCustomRate, "View/edit custom rate")
        Me.btnEditCustomRate.UseVisualStyleBackColor = True
        '
        'rbComplexUserRateElec
        '
        Me.rbComplexUserRateElec.AutoSize = True
        Me.rbComplexUserRateElec.Location = New System.Drawing.Point(2, 49)
        Me.rbComplexUserRateElec.Name = "rbComplexUserRateElec"
        Me.rbComplexUserRateElec.Size = New System.Drawing.Size(94, 17)
        Me.rbComplexUserRateElec.TabIndex = 36
        Me.rbComplexUserRateElec.TabStop = True
        Me.rbComplexUserRateElec.Text = "User Specified"
        Me.rbComplexUserRateElec.UseVisualStyleBackColor = True
        '
        'btnDeleteCustomRate
        '
        Me.btnDeleteCustomRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.6!, System.Drawing.FontStyle.Bold)
        Me.btnDeleteCustomRate.Image = My.Resources.Resources.delete2
        Me.btnDeleteCustomRate.Location = New System.Drawing.Point(269, 48)
        Me.btnDeleteCustomRate.Name = "btnDeleteCustomRate"
        Me.btnDeleteCustomRate.Size = New System.Drawing.Size(21, 21)
        Me.btnDeleteCustomRate.TabIndex = 9
        Me.siteToolTip.SetToolTip(Me.btnDeleteCustomRate, "Delete custom rate")
        Me.btnDeleteCustomRate.UseVisualStyleBackColor = True
        '
        'btnViewOpenEIUtilityRate
        '
        Me.btnViewOpenEIUtilityRate.Image = My.Resources.Resources.data
        Me.btnViewOpenEIUtilityRate.Location = New System.Drawing.Point(290, 21)
        Me.btnViewOpenEIUtilityRate.Name = "btnViewOpenEIUtilityRate"
        Me.btnViewOpenEIUtilityRate.Size = New System.Drawing.Size(21, 21)
        Me.btnViewOpenEIUtilityRate.TabIndex = 33
        Me.siteToolTip.SetToolTip(Me.btnViewOpenEIUtilityRate, "View selected utility rate")
        Me.btnViewOpenEIUtilityRate.UseVisualStyleBackColor = True
        '
        'rbComplexOpenEIRateElec
        '
        Me.rbComplexOpenEIRateElec.AutoSize = True
        Me.rbComplexOpenEIRateElec.Location = New System.Drawing.Point(2, 22)
        Me.rbComplexOpenEIRateElec.Name = "rbComplexOpenEIRateElec"
        Me.rbComplexOpenEIRateElec.Size = New System.Drawing.Size(61, 17)
        Me.rbComplexOpenEIRateElec.TabIndex = 27
        Me.rbComplexOpenEIRateElec.Text = "OpenEI"
        Me.rbComplexOpenEIRateElec.UseVisualStyleBackColor = True
        '
        'btnAddCustomRate
        '
        Me.btnAddCustomRate.Image = My.Resources.Resources._new
        Me.btnAddCustomRate.Location = New System.Drawing.Point(248, 48)
        Me.btnAddCustomRate.Name = "btnAddCustomRate"
        Me.btnAddCustomRate.Size = New System.Drawing.Size(21, 21)
        Me.btnAddCustomRate.TabIndex = 9
        Me.siteToolTip.SetToolTip(Me.btnAddCustomRate, "Copy custom rate")
        Me.btnAddCustomRate.UseVisualStyleBackColor = True
        '
        'cmbOpenEIutilityRate
        '
        Me.cmbOpenEIutilityRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOpenEIutilityRate.DropDownWidth = 600
        Me.cmbOpenEIutilityRate.FormattingEnabled = True
        Me.cmbOpenEIutilityRate.Location = New System.Drawing.Point(103, 21)
        Me.cmbOpenEIutilityRate.Name = "cmbOpenEIutilityRate"
        Me.cmbOpenEIutilityRate.Size = New System.Drawing.Size(143, 21)
        Me.cmbOpenEIutilityRate.TabIndex = 32
        '
        'cmbCustomRate
        '
        Me.cmbCustomRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCustomRate.FormattingEnabled = True
        Me.cmbCustomRate.Location = New System.Drawing.Point(103, 48)
        Me.cmbCustomRate.Name = "cmbCustomRate"
        Me.cmbCustomRate.Size = New System.Drawing.Size(143, 21)
        Me.cmbCustomRate.TabIndex = 0
        '
        'btnCopyOpenEIRate
        '
        Me.btnCopyOpenEIRate.Image = My.Resources.Resources._new
        Me.btnCopyOpenEIRate.Location = New System.Drawing.Point(269, 21)
        Me.btnCopyOpenEIRate.Name = "btnCopyOpenEIRate"
        Me.btnCopyOpenEIRate.Size = New System.Drawing.Size(21, 21)
        Me.btnCopyOpenEIRate.TabIndex = 37
        Me.siteToolTip.SetToolTip(Me.btnCopyOpenEIRate, "Copy utility rate")
        Me.btnCopyOpenEIRate.UseVisualStyleBackColor = True
        '
        'btnLookupZip
        '
        Me.btnLookupZip.Image = My.Resources.Resources.openei
        Me.btnLookupZip.Location = New System.Drawing.Point(248, 21)
        Me.btnLookupZip.Name = "btnLookupZip"
        Me.btnLookupZip.Size = New System.Drawing.Size(21, 21)
        Me.btnLookupZip.TabIndex = 34
        Me.siteToolTip.SetToolTip(Me.btnLookupZip, "Search for utility rate")
        Me.btnLookupZip.UseVisualStyleBackColor = True
        '
        'pnlUtilityRateSimple
        '
        Me.pnlUtilityRateSimple.Controls.Add(Me.lblElecLine)
        Me.pnlUtilityRateSimple.Controls.Add(Me.txtAverageRateElectricity)
        Me.pnlUtilityRateSimple.Controls.Add(Me.rbSimpleUserRateElec)
        Me.pnlUtilityRateSimple.Controls.Add(Me.lblAverageRateElectricityUnits)
        Me.pnlUtilityRateSimple.Controls.Add(Me.rbSimpleStateRateElec)
        Me.pnlUtilityRateSimple.Controls.Add(Me.lblFixedRateElectricityUnits)
        Me.pnlUtilityRateSimple.Controls.Add(Me.rbSimpleNationalRateElec)
        Me.pnlUtilityRateSimple.Controls.Add(Me.lblMarginalRateElectricityUnits)
        Me.pnlUtilityRateSimple.Controls.Add(Me.lblMarginalRateElectricity)
        Me.pnlUtilityRateSimple.Controls.Add(Me.lblAverageRateElectricity)
        Me.pnlUtilityRateSimple.Controls.Add(Me.txtMarginalRateElectricity)
        Me.pnlUtilityRateSimple.Controls.Add(Me.lblFixedRateElectricity)
        Me.pnlUtilityRateSimple.Controls.Add(Me.txtFixedRateElectricity)
        Me.pnlUtilityRateSimple.Location = New System.Drawing.Point(29, 39)
        Me.pnlUtilityRateSimple.Name = "pnlUtilityRateSimple"
        Me.pnlUtilityRateSimple.Size = New System.Drawing.Size(310, 81)
        Me.pnlUtilityRateSimple.TabIndex = 29
        '
        'lblElecLine
        '
        Me.lblElecLine.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblElecLine.Location = New System.Drawing.Point(129, 10)
        Me.lblElecLine.Name = "lblElecLine"
        Me.lblElecLine.Size = New System.Drawing.Size(1, 55)
        Me.lblElecLine.TabIndex = 36
        Me.lblElecLine.Text = "Label7"
        '
        'txtAverageRateElectricity
        '
        Me.txtAverageRateElectricity.Enabled = False
        Me.txtAverageRateElectricity.Location = New System.Drawing.Point(MinProjInfoWidth, 49)
        Me.txtAverageRateElectricity.Name = "txtAverageRateElectricity"
        Me.txtAverageRateElectricity.Size = New System.Drawing.Size(50, 20)
        Me.txtAverageRateElectricity.TabIndex = 35
        Me.txtAverageRateElectricity.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtAverageRateElectricity, "Average cost of electricity (includes monthly fixed charges)")
        '
        'rbSimpleUserRateElec
        '
        Me.rbSimpleUserRateElec.AutoSize = True
        Me.rbSimpleUserRateElec.Checked = True
        Me.rbSimpleUserRateElec.Location = New System.Drawing.Point(8, 5)
        Me.rbSimpleUserRateElec.Name = "rbSimpleUserRateElec"
        Me.rbSimpleUserRateElec.Size = New System.Drawing.Size(94, 17)
        Me.rbSimpleUserRateElec.TabIndex = 0
        Me.rbSimpleUserRateElec.TabStop = True
        Me.rbSimpleUserRateElec.Text = "User Specified"
        Me.rbSimpleUserRateElec.UseVisualStyleBackColor = True
        '
        'lblAverageRateElectricityUnits
        '
        Me.lblAverageRateElectricityUnits.AutoSize = True
        Me.lblAverageRateElectricityUnits.Location = New System.Drawing.Point(256, 52)
        Me.lblAverageRateElectricityUnits.Name = "lblAverageRateElectricityUnits"
        Me.lblAverageRateElectricityUnits.Size = New System.Drawing.Size(41, 13)
        Me.lblAverageRateElectricityUnits.TabIndex = 34
        Me.lblAverageRateElectricityUnits.Text = "$/kWh"
        '
        'rbSimpleStateRateElec
        '
        Me.rbSimpleStateRateElec.AutoSize = True
        Me.rbSimpleStateRateElec.Location = New System.Drawing.Point(8, 28)
        Me.rbSimpleStateRateElec.Name = "rbSimpleStateRateElec"
        Me.rbSimpleStateRateElec.Size = New System.Drawing.Size(93, 17)
        Me.rbSimpleStateRateElec.TabIndex = 1
        Me.rbSimpleStateRateElec.Text = "State Average"
        Me.rbSimpleStateRateElec.UseVisualStyleBackColor = True
        '
        'lblFixedRateElectricityUnits
        '
        Me.lblFixedRateElectricityUnits.AutoSize = True
        Me.lblFixedRateElectricityUnits.Location = New System.Drawing.Point(256, 8)
        Me.lblFixedRateElectricityUnits.Name = "lblFixedRateElectricityUnits"
        Me.lblFixedRateElectricityUnits.Size = New System.Drawing.Size(47, 13)
        Me.lblFixedRateElectricityUnits.TabIndex = 33
        Me.lblFixedRateElectricityUnits.Text = "$/month"
        '
        'rbSimpleNationalRateElec
        '
        Me.rbSimpleNationalRateElec.AutoSize = True
        Me.rbSimpleNationalRateElec.Location = New System.Drawing.Point(8, 51)
        Me.rbSimpleNationalRateElec.Name = "rbSimpleNationalRateElec"
        Me.rbSimpleNationalRateElec.Size = New System.Drawing.Size(107, 17)
        Me.rbSimpleNationalRateElec.TabIndex = 2
        Me.rbSimpleNationalRateElec.Text = "National Average"
        Me.rbSimpleNationalRateElec.UseVisualStyleBackColor = True
        '
        'lblMarginalRateElectricityUnits
        '
        Me.lblMarginalRateElectricityUnits.AutoSize = True
        Me.lblMarginalRateElectricityUnits.Location = New System.Drawing.Point(256, 30)
        Me.lblMarginalRateElectricityUnits.Name = "lblMarginalRateElectricityUnits"
        Me.lblMarginalRateElectricityUnits.Size = New System.Drawing.Size(41, 13)
        Me.lblMarginalRateElectricityUnits.TabIndex = 32
        Me.lblMarginalRateElectricityUnits.Text = "$/kWh"
        '
        'lblMarginalRateElectricity
        '
        Me.lblMarginalRateElectricity.AutoSize = True
        Me.lblMarginalRateElectricity.Location = New System.Drawing.Point(144, 30)
        Me.lblMarginalRateElectricity.Name = "lblMarginalRateElectricity"
        Me.lblMarginalRateElectricity.Size = New System.Drawing.Size(47, 13)
        Me.lblMarginalRateElectricity.TabIndex = 29
        Me.lblMarginalRateElectricity.Text = "Marginal"
        Me.lblMarginalRateElectricity.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblAverageRateElectricity
        '
        Me.lblAverageRateElectricity.AutoSize = True
        Me.lblAverageRateElectricity.Location = New System.Drawing.Point(144, 52)
        Me.lblAverageRateElectricity.Name = "lblAverageRateElectricity"
        Me.lblAverageRateElectricity.Size = New System.Drawing.Size(47, 13)
        Me.lblAverageRateElectricity.TabIndex = 31
        Me.lblAverageRateElectricity.Text = "Average"
        Me.lblAverageRateElectricity.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtMarginalRateElectricity
        '
        Me.txtMarginalRateElectricity.Enabled = False
        Me.txtMarginalRateElectricity.Location = New System.Drawing.Point(MinProjInfoWidth, 27)
        Me.txtMarginalRateElectricity.Name = "txtMarginalRateElectricity"
        Me.txtMarginalRateElectricity.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginalRateElectricity.TabIndex = 27
        Me.txtMarginalRateElectricity.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtMarginalRateElectricity, "Marginal cost of electricity (excludes monthly fixed charges)")
        '
        'lblFixedRateElectricity
        '
        Me.lblFixedRateElectricity.AutoSize = True
        Me.lblFixedRateElectricity.Location = New System.Drawing.Point(159, 8)
        Me.lblFixedRateElectricity.Name = "lblFixedRateElectricity"
        Me.lblFixedRateElectricity.Size = New System.Drawing.Size(32, 13)
        Me.lblFixedRateElectricity.TabIndex = 30
        Me.lblFixedRateElectricity.Text = "Fixed"
        Me.lblFixedRateElectricity.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtFixedRateElectricity
        '
        Me.txtFixedRateElectricity.Location = New System.Drawing.Point(MinProjInfoWidth, 5)
        Me.txtFixedRateElectricity.Name = "txtFixedRateElectricity"
        Me.txtFixedRateElectricity.Size = New System.Drawing.Size(50, 20)
        Me.txtFixedRateElectricity.TabIndex = 28
        Me.txtFixedRateElectricity.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtFixedRateElectricity, "Monthly fixed charge for electricity")
        '
        'gbEnergyFactorsElectricity
        '
        Me.gbEnergyFactorsElectricity.Controls.Add(Me.cmbEFElectricityCO2eFile)
        Me.gbEnergyFactorsElectricity.Controls.Add(Me.rbEFElectricityCO2eFile)
        Me.gbEnergyFactorsElectricity.Controls.Add(Me.rbEFElectricityCO2eFactor)
        Me.gbEnergyFactorsElectricity.Controls.Add(Me.lblEFElectricityCO2eFactorUnits)
        Me.gbEnergyFactorsElectricity.Controls.Add(Me.lblEFElectricitySiteRatio)
        Me.gbEnergyFactorsElectricity.Controls.Add(Me.txtEFElectricityCO2eFactor)
        Me.gbEnergyFactorsElectricity.Controls.Add(Me.txtEFElectricitySiteRatio)
        Me.gbEnergyFactorsElectricity.Location = New System.Drawing.Point(356, 153)
        Me.gbEnergyFactorsElectricity.Name = "gbEnergyFactorsElectricity"
        Me.gbEnergyFactorsElectricity.Size = New System.Drawing.Size(314, 97)
        Me.gbEnergyFactorsElectricity.TabIndex = 7
        Me.gbEnergyFactorsElectricity.TabStop = False
        Me.gbEnergyFactorsElectricity.Text = "Energy Factors"
        '
        'lblEFElectricityCO2eFactorUnits
        '
        Me.lblEFElectricityCO2eFactorUnits.AutoSize = True
        Me.lblEFElectricityCO2eFactorUnits.Location = New System.Drawing.Point(259, 43)
        Me.lblEFElectricityCO2eFactorUnits.Name = "lblEFElectricityCO2eFactorUnits"
        Me.lblEFElectricityCO2eFactorUnits.Size = New System.Drawing.Size(46, 13)
        Me.lblEFElectricityCO2eFactorUnits.TabIndex = 13
        Me.lblEFElectricityCO2eFactorUnits.Text = "lb/MWh"
        '
        'lblEFElectricitySiteRatio
        '
        Me.lblEFElectricitySiteRatio.AutoSize = True
        Me.lblEFElectricitySiteRatio.Location = New System.Drawing.Point(15, 21)
        Me.lblEFElectricitySiteRatio.Name = "lblEFElectricitySiteRatio"
        Me.lblEFElectricitySiteRatio.Size = New System.Drawing.Size(92, 13)
        Me.lblEFElectricitySiteRatio.TabIndex = 9
        Me.lblEFElectricitySiteRatio.Text = "Source/Site Ratio"
        '
        'txtEFElectricityCO2eFactor
        '
        Me.txtEFElectricityCO2eFactor.Location = New System.Drawing.Point(203, 39)
        Me.txtEFElectricityCO2eFactor.Name = "txtEFElectricityCO2eFactor"
        Me.txtEFElectricityCO2eFactor.Size = New System.Drawing.Size(50, 20)
        Me.txtEFElectricityCO2eFactor.TabIndex = 11
        Me.txtEFElectricityCO2eFactor.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtEFElectricityCO2eFactor, "Lbs of CO2e emitted per MWh of electricity consumed")
        '
        'txtEFElectricitySiteRatio
        '
        Me.txtEFElectricitySiteRatio.Location = New System.Drawing.Point(203, 17)
        Me.txtEFElectricitySiteRatio.Name = "txtEFElectricitySiteRatio"
        Me.txtEFElectricitySiteRatio.Size = New System.Drawing.Size(50, 20)
        Me.txtEFElectricitySiteRatio.TabIndex = 10
        Me.txtEFElectricitySiteRatio.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtEFElectricitySiteRatio, "Ratio of total energy consumed to that delivered to the residential customer for " &
        "electrity")
        '
        'tpNaturalGas
        '
        Me.tpNaturalGas.BackColor = System.Drawing.SystemColors.Control
        Me.tpNaturalGas.Controls.Add(Me.gpRatesNatGas)
        Me.tpNaturalGas.Controls.Add(Me.gbEnergyFactorsNatGas)
        Me.tpNaturalGas.Location = New System.Drawing.Point(4, 22)
        Me.tpNaturalGas.Name = "tpNaturalGas"
        Me.tpNaturalGas.Padding = New System.Windows.Forms.Padding(3)
        Me.tpNaturalGas.Size = New System.Drawing.Size(685, 256)
        Me.tpNaturalGas.TabIndex = 1
        Me.tpNaturalGas.Text = "Natural Gas"
        '
        'gpRatesNatGas
        '
        Me.gpRatesNatGas.Controls.Add(Me.lblGasLine)
        Me.gpRatesNatGas.Controls.Add(Me.lblAverageRateNatGasUnits)
        Me.gpRatesNatGas.Controls.Add(Me.lblFixedRateNatGasUnits)
        Me.gpRatesNatGas.Controls.Add(Me.lblMarginalRateNatGasUnits)
        Me.gpRatesNatGas.Controls.Add(Me.lblAverageRateNatGas)
        Me.gpRatesNatGas.Controls.Add(Me.lblFixedRateNatGas)
        Me.gpRatesNatGas.Controls.Add(Me.lblMarginalRateNatGas)
        Me.gpRatesNatGas.Controls.Add(Me.txtAverageRateNatGas)
        Me.gpRatesNatGas.Controls.Add(Me.txtFixedRateNatGas)
        Me.gpRatesNatGas.Controls.Add(Me.txtMarginalRateNatGas)
        Me.gpRatesNatGas.Controls.Add(Me.lblFuelEscalationNatGasUnits)
        Me.gpRatesNatGas.Controls.Add(Me.lblFuelEscalationNatGas)
        Me.gpRatesNatGas.Controls.Add(Me.txtlFuelEscalationNatGas)
        Me.gpRatesNatGas.Controls.Add(Me.rbNationalAverageRatesNatGas)
        Me.gpRatesNatGas.Controls.Add(Me.rbStateAverageRateNatGas)
        Me.gpRatesNatGas.Controls.Add(Me.rbUserSpecifiedRateNatGas)
        Me.gpRatesNatGas.Location = New System.Drawing.Point(9, 6)
        Me.gpRatesNatGas.Name = "gpRatesNatGas"
        Me.gpRatesNatGas.Size = New System.Drawing.Size(341, 128)
        Me.gpRatesNatGas.TabIndex = 5
        Me.gpRatesNatGas.TabStop = False
        Me.gpRatesNatGas.Text = "Utility Rates"
        '
        'lblGasLine
        '
        Me.lblGasLine.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblGasLine.Location = New System.Drawing.Point(147, 25)
        Me.lblGasLine.Name = "lblGasLine"
        Me.lblGasLine.Size = New System.Drawing.Size(1, 55)
        Me.lblGasLine.TabIndex = 37
        Me.lblGasLine.Text = "Label8"
        '
        'lblAverageRateNatGasUnits
        '
        Me.lblAverageRateNatGasUnits.AutoSize = True
        Me.lblAverageRateNatGasUnits.Location = New System.Drawing.Point(282, 67)
        Me.lblAverageRateNatGasUnits.Name = "lblAverageRateNatGasUnits"
        Me.lblAverageRateNatGasUnits.Size = New System.Drawing.Size(44, 13)
        Me.lblAverageRateNatGasUnits.TabIndex = 26
        Me.lblAverageRateNatGasUnits.Text = "$/therm"
        '
        'lblFixedRateNatGasUnits
        '
        Me.lblFixedRateNatGasUnits.AutoSize = True
        Me.lblFixedRateNatGasUnits.Location = New System.Drawing.Point(282, 23)
        Me.lblFixedRateNatGasUnits.Name = "lblFixedRateNatGasUnits"
        Me.lblFixedRateNatGasUnits.Size = New System.Drawing.Size(47, 13)
        Me.lblFixedRateNatGasUnits.TabIndex = 25
        Me.lblFixedRateNatGasUnits.Text = "$/month"
        '
        'lblMarginalRateNatGasUnits
        '
        Me.lblMarginalRateNatGasUnits.AutoSize = True
        Me.lblMarginalRateNatGasUnits.Location = New System.Drawing.Point(282, 45)
        Me.lblMarginalRateNatGasUnits.Name = "lblMarginalRateNatGasUnits"
        Me.lblMarginalRateNatGasUnits.Size = New System.Drawing.Size(44, 13)
        Me.lblMarginalRateNatGasUnits.TabIndex = 24
        Me.lblMarginalRateNatGasUnits.Text = "$/therm"
        '
        'lblAverageRateNatGas
        '
        Me.lblAverageRateNatGas.AutoSize = True
        Me.lblAverageRateNatGas.Location = New System.Drawing.Point(173, 67)
        Me.lblAverageRateNatGas.Name = "lblAverageRateNatGas"
        Me.lblAverageRateNatGas.Size = New System.Drawing.Size(47, 13)
        Me.lblAverageRateNatGas.TabIndex = 23
        Me.lblAverageRateNatGas.Text = "Average"
        Me.lblAverageRateNatGas.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblFixedRateNatGas
        '
        Me.lblFixedRateNatGas.AutoSize = True
        Me.lblFixedRateNatGas.Location = New System.Drawing.Point(188, 23)
        Me.lblFixedRateNatGas.Name = "lblFixedRateNatGas"
        Me.lblFixedRateNatGas.Size = New System.Drawing.Size(32, 13)
        Me.lblFixedRateNatGas.TabIndex = 22
        Me.lblFixedRateNatGas.Text = "Fixed"
        Me.lblFixedRateNatGas.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblMarginalRateNatGas
        '
        Me.lblMarginalRateNatGas.AutoSize = True
        Me.lblMarginalRateNatGas.Location = New System.Drawing.Point(173, 45)
        Me.lblMarginalRateNatGas.Name = "lblMarginalRateNatGas"
        Me.lblMarginalRateNatGas.Size = New System.Drawing.Size(47, 13)
        Me.lblMarginalRateNatGas.TabIndex = 21
        Me.lblMarginalRateNatGas.Text = "Marginal"
        Me.lblMarginalRateNatGas.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtAverageRateNatGas
        '
        Me.txtAverageRateNatGas.Enabled = False
        Me.txtAverageRateNatGas.Location = New System.Drawing.Point(226, 64)
        Me.txtAverageRateNatGas.Name = "txtAverageRateNatGas"
        Me.txtAverageRateNatGas.Size = New System.Drawing.Size(50, 20)
        Me.txtAverageRateNatGas.TabIndex = 5
        Me.txtAverageRateNatGas.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtAverageRateNatGas, "Average cost of natural gas (includes monthly fixed charges)")
        '
        'txtFixedRateNatGas
        '
        Me.txtFixedRateNatGas.Location = New System.Drawing.Point(226, 20)
        Me.txtFixedRateNatGas.Name = "txtFixedRateNatGas"
        Me.txtFixedRateNatGas.Size = New System.Drawing.Size(50, 20)
        Me.txtFixedRateNatGas.TabIndex = 4
        Me.txtFixedRateNatGas.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtFixedRateNatGas, "Monthly fixed charge for natural gas")
        '
        'txtMarginalRateNatGas
        '
        Me.txtMarginalRateNatGas.Enabled = False
        Me.txtMarginalRateNatGas.Location = New System.Drawing.Point(226, 42)
        Me.txtMarginalRateNatGas.Name = "txtMarginalRateNatGas"
        Me.txtMarginalRateNatGas.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginalRateNatGas.TabIndex = 3
        Me.txtMarginalRateNatGas.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtMarginalRateNatGas, "Marginal cost of natural gas (excludes monthly fixed charges)")
        '
        'lblFuelEscalationNatGasUnits
        '
        Me.lblFuelEscalationNatGasUnits.AutoSize = True
        Me.lblFuelEscalationNatGasUnits.Location = New System.Drawing.Point(282, 102)
        Me.lblFuelEscalationNatGasUnits.Name = "lblFuelEscalationNatGasUnits"
        Me.lblFuelEscalationNatGasUnits.Size = New System.Drawing.Size(40, 13)
        Me.lblFuelEscalationNatGasUnits.TabIndex = 15
        Me.lblFuelEscalationNatGasUnits.Text = "%/year"
        '
        'lblFuelEscalationNatGas
        '
        Me.lblFuelEscalationNatGas.AutoSize = True
        Me.lblFuelEscalationNatGas.Location = New System.Drawing.Point(15, 102)
        Me.lblFuelEscalationNatGas.Name = "lblFuelEscalationNatGas"
        Me.lblFuelEscalationNatGas.Size = New System.Drawing.Size(110, 13)
        Me.lblFuelEscalationNatGas.TabIndex = 14
        Me.lblFuelEscalationNatGas.Text = "Fuel Escalation (Real)"
        '
        'txtlFuelEscalationNatGas
        '
        Me.txtlFuelEscalationNatGas.Location = New System.Drawing.Point(226, 99)
        Me.txtlFuelEscalationNatGas.Name = "txtlFuelEscalationNatGas"
        Me.txtlFuelEscalationNatGas.Size = New System.Drawing.Size(50, 20)
        Me.txtlFuelEscalationNatGas.TabIndex = 6
        Me.txtlFuelEscalationNatGas.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtlFuelEscalationNatGas, "Real fuel escalation rate for natural gas (excludes inflation)")
        '
        'rbNationalAverageRatesNatGas
        '
        Me.rbNationalAverageRatesNatGas.AutoSize = True
        Me.rbNationalAverageRatesNatGas.Location = New System.Drawing.Point(16, 64)
        Me.rbNationalAverageRatesNatGas.Name = "rbNationalAverageRatesNatGas"
        Me.rbNationalAverageRatesNatGas.Size = New System.Drawing.Size(107, 17)
        Me.rbNationalAverageRatesNatGas.TabIndex = 2
        Me.rbNationalAverageRatesNatGas.Text = "National Average"
        Me.rbNationalAverageRatesNatGas.UseVisualStyleBackColor = True
        '
        'rbStateAverageRateNatGas
        '
        Me.rbStateAverageRateNatGas.AutoSize = True
        Me.rbStateAverageRateNatGas.Location = New System.Drawing.Point(16, 42)
        Me.rbStateAverageRateNatGas.Name = "rbStateAverageRateNatGas"
        Me.rbStateAverageRateNatGas.Size = New System.Drawing.Size(93, 17)
        Me.rbStateAverageRateNatGas.TabIndex = 1
        Me.rbStateAverageRateNatGas.Text = "State Average"
        Me.rbStateAverageRateNatGas.UseVisualStyleBackColor = True
        '
        'rbUserSpecifiedRateNatGas
        '
        Me.rbUserSpecifiedRateNatGas.AutoSize = True
        Me.rbUserSpecifiedRateNatGas.Checked = True
        Me.rbUserSpecifiedRateNatGas.Location = New System.Drawing.Point(16, 20)
        Me.rbUserSpecifiedRateNatGas.Name = "rbUserSpecifiedRateNatGas"
        Me.rbUserSpecifiedRateNatGas.Size = New System.Drawing.Size(94, 17)
        Me.rbUserSpecifiedRateNatGas.TabIndex = 0
        Me.rbUserSpecifiedRateNatGas.TabStop = True
        Me.rbUserSpecifiedRateNatGas.Text = "User Specified"
        Me.rbUserSpecifiedRateNatGas.UseVisualStyleBackColor = True
        '
        'gbEnergyFactorsNatGas
        '
        Me.gbEnergyFactorsNatGas.Controls.Add(Me.lblEFNatGasCO2eFactorUnits)
        Me.gbEnergyFactorsNatGas.Controls.Add(Me.lblEFNatGasCO2eFactor)
        Me.gbEnergyFactorsNatGas.Controls.Add(Me.lblEFNatGasSiteRatio)
        Me.gbEnergyFactorsNatGas.Controls.Add(Me.txtEFNatGasCO2eFactor)
        Me.gbEnergyFactorsNatGas.Controls.Add(Me.txtEFNatGasSiteRatio)
        Me.gbEnergyFactorsNatGas.Location = New System.Drawing.Point(356, 6)
        Me.gbEnergyFactorsNatGas.Name = "gbEnergyFactorsNatGas"
        Me.gbEnergyFactorsNatGas.Size = New System.Drawing.Size(323, 73)
        Me.gbEnergyFactorsNatGas.TabIndex = 7
        Me.gbEnergyFactorsNatGas.TabStop = False
        Me.gbEnergyFactorsNatGas.Text = "Energy Factors"
        '
        'lblEFNatGasCO2eFactorUnits
        '
        Me.lblEFNatGasCO2eFactorUnits.AutoSize = True
        Me.lblEFNatGasCO2eFactorUnits.Location = New System.Drawing.Point(259, 43)
        Me.lblEFNatGasCO2eFactorUnits.Name = "lblEFNatGasCO2eFactorUnits"
        Me.lblEFNatGasCO2eFactorUnits.Size = New System.Drawing.Size(45, 13)
        Me.lblEFNatGasCO2eFactorUnits.TabIndex = 13
        Me.lblEFNatGasCO2eFactorUnits.Text = "lb/MBtu"
        '
        'lblEFNatGasCO2eFactor
        '
        Me.lblEFNatGasCO2eFactor.AutoSize = True
        Me.lblEFNatGasCO2eFactor.Location = New System.Drawing.Point(15, 43)
        Me.lblEFNatGasCO2eFactor.Name = "lblEFNatGasCO2eFactor"
        Me.lblEFNatGasCO2eFactor.Size = New System.Drawing.Size(67, 13)
        Me.lblEFNatGasCO2eFactor.TabIndex = 10
        Me.lblEFNatGasCO2eFactor.Text = "CO2e Factor"
        '
        'lblEFNatGasSiteRatio
        '
        Me.lblEFNatGasSiteRatio.AutoSize = True
        Me.lblEFNatGasSiteRatio.Location = New System.Drawing.Point(15, 21)
        Me.lblEFNatGasSiteRatio.Name = "lblEFNatGasSiteRatio"
        Me.lblEFNatGasSiteRatio.Size = New System.Drawing.Size(92, 13)
        Me.lblEFNatGasSiteRatio.TabIndex = 9
        Me.lblEFNatGasSiteRatio.Text = "Source/Site Ratio"
        '
        'txtEFNatGasCO2eFactor
        '
        Me.txtEFNatGasCO2eFactor.Location = New System.Drawing.Point(203, 39)
        Me.txtEFNatGasCO2eFactor.Name = "txtEFNatGasCO2eFactor"
        Me.txtEFNatGasCO2eFactor.Size = New System.Drawing.Size(50, 20)
        Me.txtEFNatGasCO2eFactor.TabIndex = 8
        Me.txtEFNatGasCO2eFactor.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtEFNatGasCO2eFactor, "Lbs of CO2e emitted per MBtu of natural gas consumed")
        '
        'txtEFNatGasSiteRatio
        '
        Me.txtEFNatGasSiteRatio.Location = New System.Drawing.Point(203, 17)
        Me.txtEFNatGasSiteRatio.Name = "txtEFNatGasSiteRatio"
        Me.txtEFNatGasSiteRatio.Size = New System.Drawing.Size(50, 20)
        Me.txtEFNatGasSiteRatio.TabIndex = 7
        Me.txtEFNatGasSiteRatio.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtEFNatGasSiteRatio, "Ratio of total energy consumed to that delivered to the residential customer for " &
        "natural gas")
        '
        'tpOil
        '
        Me.tpOil.BackColor = System.Drawing.SystemColors.Control
        Me.tpOil.Controls.Add(Me.gpRatesOil)
        Me.tpOil.Controls.Add(Me.gbEnergyFactorsOil)
        Me.tpOil.Location = New System.Drawing.Point(4, 22)
        Me.tpOil.Name = "tpOil"
        Me.tpOil.Size = New System.Drawing.Size(685, 256)
        Me.tpOil.TabIndex = 2
        Me.tpOil.Text = "Oil"
        '
        'gpRatesOil
        '
        Me.gpRatesOil.Controls.Add(Me.lblOilLine)
        Me.gpRatesOil.Controls.Add(Me.lblMarginalRateOilUnits)
        Me.gpRatesOil.Controls.Add(Me.lblMarginalRateOil)
        Me.gpRatesOil.Controls.Add(Me.txtMarginalRateOil)
        Me.gpRatesOil.Controls.Add(Me.Label23lblFuelEscalationOilUnits)
        Me.gpRatesOil.Controls.Add(Me.lblFuelEscalationOil)
        Me.gpRatesOil.Controls.Add(Me.txtlFuelEscalationOil)
        Me.gpRatesOil.Controls.Add(Me.rbNationalAverageRatesOil)
        Me.gpRatesOil.Controls.Add(Me.rbStateAverageRateOil)
        Me.gpRatesOil.Controls.Add(Me.rbUserSpecifiedRateOil)
        Me.gpRatesOil.Location = New System.Drawing.Point(9, 6)
        Me.gpRatesOil.Name = "gpRatesOil"
        Me.gpRatesOil.Size = New System.Drawing.Size(341, 128)
        Me.gpRatesOil.TabIndex = 5
        Me.gpRatesOil.TabStop = False
        Me.gpRatesOil.Text = "Utility Rates"
        '
        'lblOilLine
        '
        Me.lblOilLine.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblOilLine.Location = New System.Drawing.Point(147, 25)
        Me.lblOilLine.Name = "lblOilLine"
        Me.lblOilLine.Size = New System.Drawing.Size(1, 55)
        Me.lblOilLine.TabIndex = 38
        Me.lblOilLine.Text = "Label9"
        '
        'lblMarginalRateOilUnits
        '
        Me.lblMarginalRateOilUnits.AutoSize = True
        Me.lblMarginalRateOilUnits.Location = New System.Drawing.Point(282, 23)
        Me.lblMarginalRateOilUnits.Name = "lblMarginalRateOilUnits"
        Me.lblMarginalRateOilUnits.Size = New System.Drawing.Size(32, 13)
        Me.lblMarginalRateOilUnits.TabIndex = 24
        Me.lblMarginalRateOilUnits.Text = "$/gal"
        '
        'lblMarginalRateOil
        '
        Me.lblMarginalRateOil.AutoSize = True
        Me.lblMarginalRateOil.Location = New System.Drawing.Point(173, 23)
        Me.lblMarginalRateOil.Name = "lblMarginalRateOil"
        Me.lblMarginalRateOil.Size = New System.Drawing.Size(47, 13)
        Me.lblMarginalRateOil.TabIndex = 21
        Me.lblMarginalRateOil.Text = "Marginal"
        Me.lblMarginalRateOil.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtMarginalRateOil
        '
        Me.txtMarginalRateOil.Enabled = False
        Me.txtMarginalRateOil.Location = New System.Drawing.Point(226, 20)
        Me.txtMarginalRateOil.Name = "txtMarginalRateOil"
        Me.txtMarginalRateOil.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginalRateOil.TabIndex = 3
        Me.txtMarginalRateOil.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtMarginalRateOil, "Marginal cost of oil (excludes monthly fixed charges)")
        '
        'Label23lblFuelEscalationOilUnits
        '
        Me.Label23lblFuelEscalationOilUnits.AutoSize = True
        Me.Label23lblFuelEscalationOilUnits.Location = New System.Drawing.Point(282, 102)
        Me.Label23lblFuelEscalationOilUnits.Name = "Label23lblFuelEscalationOilUnits"
        Me.Label23lblFuelEscalationOilUnits.Size = New System.Drawing.Size(40, 13)
        Me.Label23lblFuelEscalationOilUnits.TabIndex = 15
        Me.Label23lblFuelEscalationOilUnits.Text = "%/year"
        '
        'lblFuelEscalationOil
        '
        Me.lblFuelEscalationOil.AutoSize = True
        Me.lblFuelEscalationOil.Location = New System.Drawing.Point(15, 102)
        Me.lblFuelEscalationOil.Name = "lblFuelEscalationOil"
        Me.lblFuelEscalationOil.Size = New System.Drawing.Size(110, 13)
        Me.lblFuelEscalationOil.TabIndex = 14
        Me.lblFuelEscalationOil.Text = "Fuel Escalation (Real)"
        '
        'txtlFuelEscalationOil
        '
        Me.txtlFuelEscalationOil.Location = New System.Drawing.Point(226, 99)
        Me.txtlFuelEscalationOil.Name = "txtlFuelEscalationOil"
        Me.txtlFuelEscalationOil.Size = New System.Drawing.Size(50, 20)
        Me.txtlFuelEscalationOil.TabIndex = 4
        Me.txtlFuelEscalationOil.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtlFuelEscalationOil, "Real fuel escalation rate for oil (excludes inflation)")
        '
        'rbNationalAverageRatesOil
        '
        Me.rbNationalAverageRatesOil.AutoSize = True
        Me.rbNationalAverageRatesOil.Location = New System.Drawing.Point(16, 64)
        Me.rbNationalAverageRatesOil.Name = "rbNationalAverageRatesOil"
        Me.rbNationalAverageRatesOil.Size = New System.Drawing.Size(107, 17)
        Me.rbNationalAverageRatesOil.TabIndex = 2
        Me.rbNationalAverageRatesOil.Text = "National Average"
        Me.rbNationalAverageRatesOil.UseVisualStyleBackColor = True
        '
        'rbStateAverageRateOil
        '
        Me.rbStateAverageRateOil.AutoSize = True
        Me.rbStateAverageRateOil.Location = New System.Drawing.Point(16, 42)
        Me.rbStateAverageRateOil.Name = "rbStateAverageRateOil"
        Me.rbStateAverageRateOil.Size = New System.Drawing.Size(93, 17)
        Me.rbStateAverageRateOil.TabIndex = 1
        Me.rbStateAverageRateOil.Text = "State Average"
        Me.rbStateAverageRateOil.UseVisualStyleBackColor = True
        '
        'rbUserSpecifiedRateOil
        '
        Me.rbUserSpecifiedRateOil.AutoSize = True
        Me.rbUserSpecifiedRateOil.Checked = True
        Me.rbUserSpecifiedRateOil.Location = New System.Drawing.Point(16, 20)
        Me.rbUserSpecifiedRateOil.Name = "rbUserSpecifiedRateOil"
        Me.rbUserSpecifiedRateOil.Size = New System.Drawing.Size(94, 17)
        Me.rbUserSpecifiedRateOil.TabIndex = 0
        Me.rbUserSpecifiedRateOil.TabStop = True
        Me.rbUserSpecifiedRateOil.Text = "User Specified"
        Me.rbUserSpecifiedRateOil.UseVisualStyleBackColor = True
        '
        'gbEnergyFactorsOil
        '
        Me.gbEnergyFactorsOil.Controls.Add(Me.lblEFOilCO2eFactorUnits)
        Me.gbEnergyFactorsOil.Controls.Add(Me.lblEFOilCO2eFactor)
        Me.gbEnergyFactorsOil.Controls.Add(Me.lblEFOilSiteRatio)
        Me.gbEnergyFactorsOil.Controls.Add(Me.txtEFOilCO2eFactor)
        Me.gbEnergyFactorsOil.Controls.Add(Me.txtEFOilSiteRatio)
        Me.gbEnergyFactorsOil.Location = New System.Drawing.Point(356, 6)
        Me.gbEnergyFactorsOil.Name = "gbEnergyFactorsOil"
        Me.gbEnergyFactorsOil.Size = New System.Drawing.Size(323, 73)
        Me.gbEnergyFactorsOil.TabIndex = 7
        Me.gbEnergyFactorsOil.TabStop = False
        Me.gbEnergyFactorsOil.Text = "Energy Factors"
        '
        'lblEFOilCO2eFactorUnits
        '
        Me.lblEFOilCO2eFactorUnits.AutoSize = True
        Me.lblEFOilCO2eFactorUnits.Location = New System.Drawing.Point(259, 43)
        Me.lblEFOilCO2eFactorUnits.Name = "lblEFOilCO2eFactorUnits"
        Me.lblEFOilCO2eFactorUnits.Size = New System.Drawing.Size(45, 13)
        Me.lblEFOilCO2eFactorUnits.TabIndex = 13
        Me.lblEFOilCO2eFactorUnits.Text = "lb/MBtu"
        '
        'lblEFOilCO2eFactor
        '
        Me.lblEFOilCO2eFactor.AutoSize = True
        Me.lblEFOilCO2eFactor.Location = New System.Drawing.Point(15, 43)
        Me.lblEFOilCO2eFactor.Name = "lblEFOilCO2eFactor"
        Me.lblEFOilCO2eFactor.Size = New System.Drawing.Size(67, 13)
        Me.lblEFOilCO2eFactor.TabIndex = 10
        Me.lblEFOilCO2eFactor.Text = "CO2e Factor"
        '
        'lblEFOilSiteRatio
        '
        Me.lblEFOilSiteRatio.AutoSize = True
        Me.lblEFOilSiteRatio.Location = New System.Drawing.Point(15, 21)
        Me.lblEFOilSiteRatio.Name = "lblEFOilSiteRatio"
        Me.lblEFOilSiteRatio.Size = New System.Drawing.Size(92, 13)
        Me.lblEFOilSiteRatio.TabIndex = 9
        Me.lblEFOilSiteRatio.Text = "Source/Site Ratio"
        '
        'txtEFOilCO2eFactor
        '
        Me.txtEFOilCO2eFactor.Location = New System.Drawing.Point(203, 39)
        Me.txtEFOilCO2eFactor.Name = "txtEFOilCO2eFactor"
        Me.txtEFOilCO2eFactor.Size = New System.Drawing.Size(50, 20)
        Me.txtEFOilCO2eFactor.TabIndex = 6
        Me.txtEFOilCO2eFactor.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtEFOilCO2eFactor, "Lbs of CO2e emitted per MBtu of oil consumed")
        '
        'txtEFOilSiteRatio
        '
        Me.txtEFOilSiteRatio.Location = New System.Drawing.Point(203, 17)
        Me.txtEFOilSiteRatio.Name = "txtEFOilSiteRatio"
        Me.txtEFOilSiteRatio.Size = New System.Drawing.Size(50, 20)
        Me.txtEFOilSiteRatio.TabIndex = 5
        Me.txtEFOilSiteRatio.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtEFOilSiteRatio, "Ratio of total energy consumed to that delivered to the residential customer for " &
        "oil")
        '
        'tpPropane
        '
        Me.tpPropane.BackColor = System.Drawing.SystemColors.Control
        Me.tpPropane.Controls.Add(Me.gpRatesPropane)
        Me.tpPropane.Controls.Add(Me.gbEnergyFactorsPropane)
        Me.tpPropane.Location = New System.Drawing.Point(4, 22)
        Me.tpPropane.Name = "tpPropane"
        Me.tpPropane.Size = New System.Drawing.Size(685, 256)
        Me.tpPropane.TabIndex = 3
        Me.tpPropane.Text = "Propane"
        '
        'gpRatesPropane
        '
        Me.gpRatesPropane.Controls.Add(Me.lblPropaneLine)
        Me.gpRatesPropane.Controls.Add(Me.lblMarginalRatePropaneUnits)
        Me.gpRatesPropane.Controls.Add(Me.lblMarginalRatePropane)
        Me.gpRatesPropane.Controls.Add(Me.txtMarginalRatePropane)
        Me.gpRatesPropane.Controls.Add(Me.lblFuelEscalationPropaneUnits)
        Me.gpRatesPropane.Controls.Add(Me.lblFuelEscalationPropane)
        Me.gpRatesPropane.Controls.Add(Me.txtlFuelEscalationPropane)
        Me.gpRatesPropane.Controls.Add(Me.rbNationalAverageRatesPropane)
        Me.gpRatesPropane.Controls.Add(Me.rbStateAverageRatePropane)
        Me.gpRatesPropane.Controls.Add(Me.rbUserSpecifiedRatePropane)
        Me.gpRatesPropane.Location = New System.Drawing.Point(9, 6)
        Me.gpRatesPropane.Name = "gpRatesPropane"
        Me.gpRatesPropane.Size = New System.Drawing.Size(341, 128)
        Me.gpRatesPropane.TabIndex = 5
        Me.gpRatesPropane.TabStop = False
        Me.gpRatesPropane.Text = "Utility Rates"
        '
        'lblPropaneLine
        '
        Me.lblPropaneLine.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblPropaneLine.Location = New System.Drawing.Point(147, 25)
        Me.lblPropaneLine.Name = "lblPropaneLine"
        Me.lblPropaneLine.Size = New System.Drawing.Size(1, 55)
        Me.lblPropaneLine.TabIndex = 38
        Me.lblPropaneLine.Text = "Label10"
        '
        'lblMarginalRatePropaneUnits
        '
        Me.lblMarginalRatePropaneUnits.AutoSize = True
        Me.lblMarginalRatePropaneUnits.Location = New System.Drawing.Point(282, 23)
        Me.lblMarginalRatePropaneUnits.Name = "lblMarginalRatePropaneUnits"
        Me.lblMarginalRatePropaneUnits.Size = New System.Drawing.Size(32, 13)
        Me.lblMarginalRatePropaneUnits.TabIndex = 24
        Me.lblMarginalRatePropaneUnits.Text = "$/gal"
        '
        'lblMarginalRatePropane
        '
        Me.lblMarginalRatePropane.AutoSize = True
        Me.lblMarginalRatePropane.Location = New System.Drawing.Point(173, 23)
        Me.lblMarginalRatePropane.Name = "lblMarginalRatePropane"
        Me.lblMarginalRatePropane.Size = New System.Drawing.Size(47, 13)
        Me.lblMarginalRatePropane.TabIndex = 21
        Me.lblMarginalRatePropane.Text = "Marginal"
        Me.lblMarginalRatePropane.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtMarginalRatePropane
        '
        Me.txtMarginalRatePropane.Enabled = False
        Me.txtMarginalRatePropane.Location = New System.Drawing.Point(226, 20)
        Me.txtMarginalRatePropane.Name = "txtMarginalRatePropane"
        Me.txtMarginalRatePropane.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginalRatePropane.TabIndex = 3
        Me.txtMarginalRatePropane.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtMarginalRatePropane, "Marginal cost of propane (excludes monthly fixed charges)")
        '
        'lblFuelEscalationPropaneUnits
        '
        Me.lblFuelEscalationPropaneUnits.AutoSize = True
        Me.lblFuelEscalationPropaneUnits.Location = New System.Drawing.Point(282, 102)
        Me.lblFuelEscalationPropaneUnits.Name = "lblFuelEscalationPropaneUnits"
        Me.lblFuelEscalationPropaneUnits.Size = New System.Drawing.Size(40, 13)
        Me.lblFuelEscalationPropaneUnits.TabIndex = 15
        Me.lblFuelEscalationPropaneUnits.Text = "%/year"
        '
        'lblFuelEscalationPropane
        '
        Me.lblFuelEscalationPropane.AutoSize = True
        Me.lblFuelEscalationPropane.Location = New System.Drawing.Point(15, 102)
        Me.lblFuelEscalationPropane.Name = "lblFuelEscalationPropane"
        Me.lblFuelEscalationPropane.Size = New System.Drawing.Size(110, 13)
        Me.lblFuelEscalationPropane.TabIndex = 14
        Me.lblFuelEscalationPropane.Text = "Fuel Escalation (Real)"
        '
        'txtlFuelEscalationPropane
        '
        Me.txtlFuelEscalationPropane.Location = New System.Drawing.Point(226, 99)
        Me.txtlFuelEscalationPropane.Name = "txtlFuelEscalationPropane"
        Me.txtlFuelEscalationPropane.Size = New System.Drawing.Size(50, 20)
        Me.txtlFuelEscalationPropane.TabIndex = 4
        Me.txtlFuelEscalationPropane.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtlFuelEscalationPropane, "Real fuel escalation rate for propane (excludes inflation)")
        '
        'rbNationalAverageRatesPropane
        '
        Me.rbNationalAverageRatesPropane.AutoSize = True
        Me.rbNationalAverageRatesPropane.Location = New System.Drawing.Point(16, 64)
        Me.rbNationalAverageRatesPropane.Name = "rbNationalAverageRatesPropane"
        Me.rbNationalAverageRatesPropane.Size = New System.Drawing.Size(107, 17)
        Me.rbNationalAverageRatesPropane.TabIndex = 2
        Me.rbNationalAverageRatesPropane.Text = "National Average"
        Me.rbNationalAverageRatesPropane.UseVisualStyleBackColor = True
        '
        'rbStateAverageRatePropane
        '
        Me.rbStateAverageRatePropane.AutoSize = True
        Me.rbStateAverageRatePropane.Location = New System.Drawing.Point(16, 42)
        Me.rbStateAverageRatePropane.Name = "rbStateAverageRatePropane"
        Me.rbStateAverageRatePropane.Size = New System.Drawing.Size(93, 17)
        Me.rbStateAverageRatePropane.TabIndex = 1
        Me.rbStateAverageRatePropane.Text = "State Average"
        Me.rbStateAverageRatePropane.UseVisualStyleBackColor = True
        '
        'rbUserSpecifiedRatePropane
        '
        Me.rbUserSpecifiedRatePropane.AutoSize = True
        Me.rbUserSpecifiedRatePropane.Checked = True
        Me.rbUserSpecifiedRatePropane.Location = New System.Drawing.Point(16, 20)
        Me.rbUserSpecifiedRatePropane.Name = "rbUserSpecifiedRatePropane"
        Me.rbUserSpecifiedRatePropane.Size = New System.Drawing.Size(94, 17)
        Me.rbUserSpecifiedRatePropane.TabIndex = 0
        Me.rbUserSpecifiedRatePropane.TabStop = True
        Me.rbUserSpecifiedRatePropane.Text = "User Specified"
        Me.rbUserSpecifiedRatePropane.UseVisualStyleBackColor = True
        '
        'gbEnergyFactorsPropane
        '
        Me.gbEnergyFactorsPropane.Controls.Add(Me.lblEFPropaneCO2eFactorUnits)
        Me.gbEnergyFactorsPropane.Controls.Add(Me.lblEFPropaneCO2eFactor)
        Me.gbEnergyFactorsPropane.Controls.Add(Me.lblEFPropaneSiteRatio)
        Me.gbEnergyFactorsPropane.Controls.Add(Me.txtEFPropaneCO2eFactor)
        Me.gbEnergyFactorsPropane.Controls.Add(Me.txtEFPropaneSiteRatio)
        Me.gbEnergyFactorsPropane.Location = New System.Drawing.Point(356, 6)
        Me.gbEnergyFactorsPropane.Name = "gbEnergyFactorsPropane"
        Me.gbEnergyFactorsPropane.Size = New System.Drawing.Size(323, 73)
        Me.gbEnergyFactorsPropane.TabIndex = 6
        Me.gbEnergyFactorsPropane.TabStop = False
        Me.gbEnergyFactorsPropane.Text = "Energy Factors"
        '
        'lblEFPropaneCO2eFactorUnits
        '
        Me.lblEFPropaneCO2eFactorUnits.AutoSize = True
        Me.lblEFPropaneCO2eFactorUnits.Location = New System.Drawing.Point(259, 43)
        Me.lblEFPropaneCO2eFactorUnits.Name = "lblEFPropaneCO2eFactorUnits"
        Me.lblEFPropaneCO2eFactorUnits.Size = New System.Drawing.Size(45, 13)
        Me.lblEFPropaneCO2eFactorUnits.TabIndex = 13
        Me.lblEFPropaneCO2eFactorUnits.Text = "lb/MBtu"
        '
        'lblEFPropaneCO2eFactor
        '
        Me.lblEFPropaneCO2eFactor.AutoSize = True
        Me.lblEFPropaneCO2eFactor.Location = New System.Drawing.Point(15, 43)
        Me.lblEFPropaneCO2eFactor.Name = "lblEFPropaneCO2eFactor"
        Me.lblEFPropaneCO2eFactor.Size = New System.Drawing.Size(67, 13)
        Me.lblEFPropaneCO2eFactor.TabIndex = 10
        Me.lblEFPropaneCO2eFactor.Text = "CO2e Factor"
        '
        'lblEFPropaneSiteRatio
        '
        Me.lblEFPropaneSiteRatio.AutoSize = True
        Me.lblEFPropaneSiteRatio.Location = New System.Drawing.Point(15, 21)
        Me.lblEFPropaneSiteRatio.Name = "lblEFPropaneSiteRatio"
        Me.lblEFPropaneSiteRatio.Size = New System.Drawing.Size(92, 13)
        Me.lblEFPropaneSiteRatio.TabIndex = 9
        Me.lblEFPropaneSiteRatio.Text = "Source/Site Ratio"
        '
        'txtEFPropaneCO2eFactor
        '
        Me.txtEFPropaneCO2eFactor.Location = New System.Drawing.Point(203, 39)
        Me.txtEFPropaneCO2eFactor.Name = "txtEFPropaneCO2eFactor"
        Me.txtEFPropaneCO2eFactor.Size = New System.Drawing.Size(50, 20)
        Me.txtEFPropaneCO2eFactor.TabIndex = 6
        Me.txtEFPropaneCO2eFactor.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtEFPropaneCO2eFactor, "Lbs of CO2e emitted per MBtu of propane consumed")
        '
        'txtEFPropaneSiteRatio
        '
        Me.txtEFPropaneSiteRatio.Location = New System.Drawing.Point(203, 17)
        Me.txtEFPropaneSiteRatio.Name = "txtEFPropaneSiteRatio"
        Me.txtEFPropaneSiteRatio.Size = New System.Drawing.Size(50, 20)
        Me.txtEFPropaneSiteRatio.TabIndex = 5
        Me.txtEFPropaneSiteRatio.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtEFPropaneSiteRatio, "Ratio of total energy consumed to that delivered to the residential customer for " &
        "propane")
        '
        'gbEconomics
        '
        Me.gbEconomics.Controls.Add(Me.txtPVLaborCostMultiplier)
        Me.gbEconomics.Controls.Add(Me.txtPVMaterialCostMultiplier)
        Me.gbEconomics.Controls.Add(Me.lblPVMaterialMultiplier)
        Me.gbEconomics.Controls.Add(Me.lblPVLaborMultiplier)
        Me.gbEconomics.Controls.Add(Me.lblEfficiencyLaborMultiplier)
        Me.gbEconomics.Controls.Add(Me.txtEfficiencyLaborCostMultiplier)
        Me.gbEconomics.Controls.Add(Me.lblEfficiencyMaterialMultiplier)
        Me.gbEconomics.Controls.Add(Me.txtEfficiencyMaterialCostMultiplier)
        Me.gbEconomics.Controls.Add(Me.lblDiscountRateUnits)
        Me.gbEconomics.Controls.Add(Me.lblInflationRateUnits)
        Me.gbEconomics.Controls.Add(Me.lblProjectPeriodUnits)
        Me.gbEconomics.Controls.Add(Me.txtDiscountRate)
        Me.gbEconomics.Controls.Add(Me.txtInflationRate)
        Me.gbEconomics.Controls.Add(Me.txtProjectPeriod)
        Me.gbEconomics.Controls.Add(Me.lblDiscountRate)
        Me.gbEconomics.Controls.Add(Me.lblInflationRate)
        Me.gbEconomics.Controls.Add(Me.lblProjectPeriod)
        Me.gbEconomics.Location = New System.Drawing.Point(17, 105)
        Me.gbEconomics.Name = "gbEconomics"
        Me.gbEconomics.Size = New System.Drawing.Size(354, 178)
        Me.gbEconomics.TabIndex = 1
        Me.gbEconomics.TabStop = False
        Me.gbEconomics.Text = "Economics"
        '
        'txtPVLaborCostMultiplier
        '
        Me.txtPVLaborCostMultiplier.Location = New System.Drawing.Point(239, 151)
        Me.txtPVLaborCostMultiplier.Name = "txtPVLaborCostMultiplier"
        Me.txtPVLaborCostMultiplier.Size = New System.Drawing.Size(50, 20)
        Me.txtPVLaborCostMultiplier.TabIndex = 15
        Me.txtPVLaborCostMultiplier.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtPVLaborCostMultiplier, "Multiplier on all labor costs for PV.")
        '
        'txtPVMaterialCostMultiplier
        '
        Me.txtPVMaterialCostMultiplier.Location = New System.Drawing.Point(239, 129)
        Me.txtPVMaterialCostMultiplier.Name = "txtPVMaterialCostMultiplier"
        Me.txtPVMaterialCostMultiplier.Size = New System.Drawing.Size(50, 20)
        Me.txtPVMaterialCostMultiplier.TabIndex = 14
        Me.txtPVMaterialCostMultiplier.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtPVMaterialCostMultiplier, "Multiplier on all material costs for PV.")
        '
        'lblPVMaterialMultiplier
        '
        Me.lblPVMaterialMultiplier.AutoSize = True
        Me.lblPVMaterialMultiplier.Location = New System.Drawing.Point(15, 132)
        Me.lblPVMaterialMultiplier.Name = "lblPVMaterialMultiplier"
        Me.lblPVMaterialMultiplier.Size = New System.Drawing.Size(129, 13)
        Me.lblPVMaterialMultiplier.TabIndex = 13
        Me.lblPVMaterialMultiplier.Text = "PV Material Cost Multiplier"
        '
        'lblPVLaborMultiplier
        '
        Me.lblPVLaborMultiplier.AutoSize = True
        Me.lblPVLaborMultiplier.Location = New System.Drawing.Point(15, 154)
        Me.lblPVLaborMultiplier.Name = "lblPVLaborMultiplier"
        Me.lblPVLaborMultiplier.Size = New System.Drawing.Size(119, 13)
        Me.lblPVLaborMultiplier.TabIndex = 12
        Me.lblPVLaborMultiplier.Text = "PV Labor Cost Multiplier"
        '
        'lblEfficiencyLaborMultiplier
        '
        Me.lblEfficiencyLaborMultiplier.AutoSize = True
        Me.lblEfficiencyLaborMultiplier.Location = New System.Drawing.Point(15, 110)
        Me.lblEfficiencyLaborMultiplier.Name = "lblEfficiencyLaborMultiplier"
        Me.lblEfficiencyLaborMultiplier.Size = New System.Drawing.Size(151, 13)
        Me.lblEfficiencyLaborMultiplier.TabIndex = 11
        Me.lblEfficiencyLaborMultiplier.Text = "Efficiency Labor Cost Multiplier"
        '
        'txtEfficiencyLaborCostMultiplier
        '
        Me.txtEfficiencyLaborCostMultiplier.Location = New System.Drawing.Point(239, 107)
        Me.txtEfficiencyLaborCostMultiplier.Name = "txtEfficiencyLaborCostMultiplier"
        Me.txtEfficiencyLaborCostMultiplier.Size = New System.Drawing.Size(50, 20)
        Me.txtEfficiencyLaborCostMultiplier.TabIndex = 6
        Me.txtEfficiencyLaborCostMultiplier.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtEfficiencyLaborCostMultiplier, "Multiplier on all labor costs for efficiency options (including Solar DHW).")
        '
        'lblEfficiencyMaterialMultiplier
        '
        Me.lblEfficiencyMaterialMultiplier.AutoSize = True
        Me.lblEfficiencyMaterialMultiplier.Location = New System.Drawing.Point(15, 88)
        Me.lblEfficiencyMaterialMultiplier.Name = "lblEfficiencyMaterialMultiplier"
        Me.lblEfficiencyMaterialMultiplier.Size = New System.Drawing.Size(161, 13)
        Me.lblEfficiencyMaterialMultiplier.TabIndex = 10
        Me.lblEfficiencyMaterialMultiplier.Text = "Efficiency Material Cost Multiplier"
        '
        'txtEfficiencyMaterialCostMultiplier
        '
        Me.txtEfficiencyMaterialCostMultiplier.Location = New System.Drawing.Point(239, 85)
        Me.txtEfficiencyMaterialCostMultiplier.Name = "txtEfficiencyMaterialCostMultiplier"
        Me.txtEfficiencyMaterialCostMultiplier.Size = New System.Drawing.Size(50, 20)
        Me.txtEfficiencyMaterialCostMultiplier.TabIndex = 5
        Me.txtEfficiencyMaterialCostMultiplier.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtEfficiencyMaterialCostMultiplier, "Multiplier on all material costs for efficiency options (including Solar DHW).")
        '
        'lblDiscountRateUnits
        '
        Me.lblDiscountRateUnits.AutoSize = True
        Me.lblDiscountRateUnits.Location = New System.Drawing.Point(297, 66)
        Me.lblDiscountRateUnits.Name = "lblDiscountRateUnits"
        Me.lblDiscountRateUnits.Size = New System.Drawing.Size(15, 13)
        Me.lblDiscountRateUnits.TabIndex = 8
        Me.lblDiscountRateUnits.Text = "%"
        '
        'lblInflationRateUnits
        '
        Me.lblInflationRateUnits.AutoSize = True
        Me.lblInflationRateUnits.Location = New System.Drawing.Point(297, 44)
        Me.lblInflationRateUnits.Name = "lblInflationRateUnits"
        Me.lblInflationRateUnits.Size = New System.Drawing.Size(15, 13)
        Me.lblInflationRateUnits.TabIndex = 7
        Me.lblInflationRateUnits.Text = "%"
        '
        'lblProjectPeriodUnits
        '
        Me.lblProjectPeriodUnits.AutoSize = True
        Me.lblProjectPeriodUnits.Location = New System.Drawing.Point(297, 22)
        Me.lblProjectPeriodUnits.Name = "lblProjectPeriodUnits"
        Me.lblProjectPeriodUnits.Size = New System.Drawing.Size(32, 13)
        Me.lblProjectPeriodUnits.TabIndex = 6
        Me.lblProjectPeriodUnits.Text = "years"
        '
        'txtDiscountRate
        '
        Me.txtDiscountRate.Location = New System.Drawing.Point(239, 63)
        Me.txtDiscountRate.Name = "txtDiscountRate"
        Me.txtDiscountRate.Size = New System.Drawing.Size(50, 20)
        Me.txtDiscountRate.TabIndex = 4
        Me.txtDiscountRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtDiscountRate, "Real discount rate (excluding inflation)")
        '
        'txtInflationRate
        '
        Me.txtInflationRate.Location = New System.Drawing.Point(239, 41)
        Me.txtInflationRate.Name = "txtInflationRate"
        Me.txtInflationRate.Size = New System.Drawing.Size(50, 20)
        Me.txtInflationRate.TabIndex = 3
        Me.txtInflationRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtInflationRate, "Inflation rate")
        '
        'txtProjectPeriod
        '
        Me.txtProjectPeriod.Location = New System.Drawing.Point(239, 19)
        Me.txtProjectPeriod.Name = "txtProjectPeriod"
        Me.txtProjectPeriod.Size = New System.Drawing.Size(50, 20)
        Me.txtProjectPeriod.TabIndex = 2
        Me.txtProjectPeriod.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtProjectPeriod, "Analysis period for the project")
        '
        'lblDiscountRate
        '
        Me.lblDiscountRate.AutoSize = True
        Me.lblDiscountRate.Location = New System.Drawing.Point(15, 66)
        Me.lblDiscountRate.Name = "lblDiscountRate"
        Me.lblDiscountRate.Size = New System.Drawing.Size(106, 13)
        Me.lblDiscountRate.TabIndex = 2
        Me.lblDiscountRate.Text = "Discount Rate (Real)"
        '
        'lblInflationRate
        '
        Me.lblInflationRate.AutoSize = True
        Me.lblInflationRate.Location = New System.Drawing.Point(15, 44)
        Me.lblInflationRate.Name = "lblInflationRate"
        Me.lblInflationRate.Size = New System.Drawing.Size(70, 13)
        Me.lblInflationRate.TabIndex = 1
        Me.lblInflationRate.Text = "Inflation Rate"
        '
        'lblProjectPeriod
        '
        Me.lblProjectPeriod.AutoSize = True
        Me.lblProjectPeriod.Location = New System.Drawing.Point(15, 22)
        Me.lblProjectPeriod.Name = "lblProjectPeriod"
        Me.lblProjectPeriod.Size = New System.Drawing.Size(114, 13)
        Me.lblProjectPeriod.TabIndex = 0
        Me.lblProjectPeriod.Text = "Project Analysis Period"
        '
        'gbLoan
        '
        Me.gbLoan.Controls.Add(Me.lblDownPaymentUnits)
        Me.gbLoan.Controls.Add(Me.txtDownPayment)
        Me.gbLoan.Controls.Add(Me.lblDownPayment)
        Me.gbLoan.Controls.Add(Me.pnlRetrofitPaymentType)
        Me.gbLoan.Controls.Add(Me.lblMarginalTaxRateStateUnits)
        Me.gbLoan.Controls.Add(Me.txtMarginalIncomeTaxRateState)
        Me.gbLoan.Controls.Add(Me.lblMarginalTaxRateState)
        Me.gbLoan.Controls.Add(Me.lblMarginalTaxRateFederalUnits)
        Me.gbLoan.Controls.Add(Me.lblMortgageRateUnits)
        Me.gbLoan.Controls.Add(Me.lblMortgagePeriodUnits)
        Me.gbLoan.Controls.Add(Me.lblMarginalTaxRateFederal)
        Me.gbLoan.Controls.Add(Me.lblLoanRate)
        Me.gbLoan.Controls.Add(Me.lblLoanPeriod)
        Me.gbLoan.Controls.Add(Me.txtMarginalIncomeTaxRateFederal)
        Me.gbLoan.Controls.Add(Me.txtLoanInterestRate)
        Me.gbLoan.Controls.Add(Me.txtLoanPeriod)
        Me.gbLoan.Location = New System.Drawing.Point(377, 12)
        Me.gbLoan.Name = "gbLoan"
        Me.gbLoan.Size = New System.Drawing.Size(333, 155)
        Me.gbLoan.TabIndex = 3
        Me.gbLoan.TabStop = False
        Me.gbLoan.Text = "Mortgage"
        '
        'lblDownPaymentUnits
        '
        Me.lblDownPaymentUnits.AutoSize = True
        Me.lblDownPaymentUnits.Location = New System.Drawing.Point(261, 22)
        Me.lblDownPaymentUnits.Name = "lblDownPaymentUnits"
        Me.lblDownPaymentUnits.Size = New System.Drawing.Size(15, 13)
        Me.lblDownPaymentUnits.TabIndex = 20
        Me.lblDownPaymentUnits.Text = "%"
        '
        'txtDownPayment
        '
        Me.txtDownPayment.Location = New System.Drawing.Point(203, 19)
        Me.txtDownPayment.Name = "txtDownPayment"
        Me.txtDownPayment.Size = New System.Drawing.Size(50, 20)
        Me.txtDownPayment.TabIndex = 19
        Me.txtDownPayment.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtDownPayment, "Initial upfront cash payment, as a percentage of the total cost")
        '
        'lblDownPayment
        '
        Me.lblDownPayment.AutoSize = True
        Me.lblDownPayment.Location = New System.Drawing.Point(15, 22)
        Me.lblDownPayment.Name = "lblDownPayment"
        Me.lblDownPayment.Size = New System.Drawing.Size(79, 13)
        Me.lblDownPayment.TabIndex = 18
        Me.lblDownPayment.Text = "Down Payment"
        '
        'pnlRetrofitPaymentType
        '
        Me.pnlRetrofitPaymentType.Controls.Add(Me.rbRetrofitCash)
        Me.pnlRetrofitPaymentType.Controls.Add(Me.lblRetrofitPaymentType)
        Me.pnlRetrofitPaymentType.Controls.Add(Me.rbRetrofitTaxDeductibleLoan)
        Me.pnlRetrofitPaymentType.Controls.Add(Me.rbRetrofitLoan)
        Me.pnlRetrofitPaymentType.Location = New System.Drawing.Point(18, 126)
        Me.pnlRetrofitPaymentType.Name = "pnlRetrofitPaymentType"
        Me.pnlRetrofitPaymentType.Size = New System.Drawing.Size(309, 23)
        Me.pnlRetrofitPaymentType.TabIndex = 16
        Me.pnlRetrofitPaymentType.Visible = False
        '
        'rbRetrofitCash
        '
        Me.rbRetrofitCash.AutoSize = True
        Me.rbRetrofitCash.Location = New System.Drawing.Point(250, 3)
        Me.rbRetrofitCash.Name = "rbRetrofitCash"
        Me.rbRetrofitCash.Size = New System.Drawing.Size(49, 17)
        Me.rbRetrofitCash.TabIndex = 23
        Me.rbRetrofitCash.TabStop = True
        Me.rbRetrofitCash.Text = "Cash"
        Me.siteToolTip.SetToolTip(Me.rbRetrofitCash, "Cash payment")
        Me.rbRetrofitCash.UseVisualStyleBackColor = True
        '
        'lblRetrofitPaymentType
        '
        Me.lblRetrofitPaymentType.AutoSize = True
        Me.lblRetrofitPaymentType.Location = New System.Drawing.Point(-4, 5)
        Me.lblRetrofitPaymentType.Name = "lblRetrofitPaymentType"
        Me.lblRetrofitPaymentType.Size = New System.Drawing.Size(31, 13)
        Me.lblRetrofitPaymentType.TabIndex = 22
        Me.lblRetrofitPaymentType.Text = "Type"
        '
        'rbRetrofitTaxDeductibleLoan
        '
        Me.rbRetrofitTaxDeductibleLoan.AutoSize = True
        Me.rbRetrofitTaxDeductibleLoan.Location = New System.Drawing.Point(63, 3)
        Me.rbRetrofitTaxDeductibleLoan.Name = "rbRetrofitTaxDeductibleLoan"
        Me.rbRetrofitTaxDeductibleLoan.Size = New System.Drawing.Size(124, 17)
        Me.rbRetrofitTaxDeductibleLoan.TabIndex = 20
        Me.rbRetrofitTaxDeductibleLoan.TabStop = True
        Me.rbRetrofitTaxDeductibleLoan.Text = "Tax Deductible Loan"
        Me.siteToolTip.SetToolTip(Me.rbRetrofitTaxDeductibleLoan, "A home equity loan or home equity line of credit")
        Me.rbRetrofitTaxDeductibleLoan.UseVisualStyleBackColor = True
        '
        'rbRetrofitLoan
        '
        Me.rbRetrofitLoan.AutoSize = True
        Me.rbRetrofitLoan.Location = New System.Drawing.Point(195, 3)
        Me.rbRetrofitLoan.Name = "rbRetrofitLoan"
        Me.rbRetrofitLoan.Size = New System.Drawing.Size(49, 17)
        Me.rbRetrofitLoan.TabIndex = 19
        Me.rbRetrofitLoan.TabStop = True
        Me.rbRetrofitLoan.Text = "Loan"
        Me.siteToolTip.SetToolTip(Me.rbRetrofitLoan, "Non-tax deductible loan")
        Me.rbRetrofitLoan.UseVisualStyleBackColor = True
        '
        'lblMarginalTaxRateStateUnits
        '
        Me.lblMarginalTaxRateStateUnits.AutoSize = True
        Me.lblMarginalTaxRateStateUnits.Location = New System.Drawing.Point(261, 110)
        Me.lblMarginalTaxRateStateUnits.Name = "lblMarginalTaxRateStateUnits"
        Me.lblMarginalTaxRateStateUnits.Size = New System.Drawing.Size(15, 13)
        Me.lblMarginalTaxRateStateUnits.TabIndex = 17
        Me.lblMarginalTaxRateStateUnits.Text = "%"
        '
        'txtMarginalIncomeTaxRateState
        '
        Me.txtMarginalIncomeTaxRateState.Location = New System.Drawing.Point(203, 107)
        Me.txtMarginalIncomeTaxRateState.Name = "txtMarginalIncomeTaxRateState"
        Me.txtMarginalIncomeTaxRateState.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginalIncomeTaxRateState.TabIndex = 23
        Me.txtMarginalIncomeTaxRateState.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtMarginalIncomeTaxRateState, "State tax rate for the homeowner's highest level of income")
        '
        'lblMarginalTaxRateState
        '
        Me.lblMarginalTaxRateState.AutoSize = True
        Me.lblMarginalTaxRateState.Location = New System.Drawing.Point(15, 110)
        Me.lblMarginalTaxRateState.Name = "lblMarginalTaxRateState"
        Me.lblMarginalTaxRateState.Size = New System.Drawing.Size(163, 13)
        Me.lblMarginalTaxRateState.TabIndex = 15
        Me.lblMarginalTaxRateState.Text = "Marginal Income Tax Rate, State"
        '
        'lblMarginalTaxRateFederalUnits
        '
        Me.lblMarginalTaxRateFederalUnits.AutoSize = True
        Me.lblMarginalTaxRateFederalUnits.Location = New System.Drawing.Point(261, 88)
        Me.lblMarginalTaxRateFederalUnits.Name = "lblMarginalTaxRateFederalUnits"
        Me.lblMarginalTaxRateFederalUnits.Size = New System.Drawing.Size(15, 13)
        Me.lblMarginalTaxRateFederalUnits.TabIndex = 14
        Me.lblMarginalTaxRateFederalUnits.Text = "%"
        '
        'lblMortgageRateUnits
        '
        Me.lblMortgageRateUnits.AutoSize = True
        Me.lblMortgageRateUnits.Location = New System.Drawing.Point(261, 44)
        Me.lblMortgageRateUnits.Name = "lblMortgageRateUnits"
        Me.lblMortgageRateUnits.Size = New System.Drawing.Size(15, 13)
        Me.lblMortgageRateUnits.TabIndex = 13
        Me.lblMortgageRateUnits.Text = "%"
        '
        'lblMortgagePeriodUnits
        '
        Me.lblMortgagePeriodUnits.AutoSize = True
        Me.lblMortgagePeriodUnits.Location = New System.Drawing.Point(261, 66)
        Me.lblMortgagePeriodUnits.Name = "lblMortgagePeriodUnits"
        Me.lblMortgagePeriodUnits.Size = New System.Drawing.Size(32, 13)
        Me.lblMortgagePeriodUnits.TabIndex = 12
        Me.lblMortgagePeriodUnits.Text = "years"
        '
        'lblMarginalTaxRateFederal
        '
        Me.lblMarginalTaxRateFederal.AutoSize = True
        Me.lblMarginalTaxRateFederal.Location = New System.Drawing.Point(15, 88)
        Me.lblMarginalTaxRateFederal.Name = "lblMarginalTaxRateFederal"
        Me.lblMarginalTaxRateFederal.Size = New System.Drawing.Size(173, 13)
        Me.lblMarginalTaxRateFederal.TabIndex = 11
        Me.lblMarginalTaxRateFederal.Text = "Marginal Income Tax Rate, Federal"
        '
        'lblLoanRate
        '
        Me.lblLoanRate.AutoSize = True
        Me.lblLoanRate.Location = New System.Drawing.Point(15, 44)
        Me.lblLoanRate.Name = "lblLoanRate"
        Me.lblLoanRate.Size = New System.Drawing.Size(116, 13)
        Me.lblLoanRate.TabIndex = 10
        Me.lblLoanRate.Text = "Mortgage Interest Rate"
        '
        'lblLoanPeriod
        '
        Me.lblLoanPeriod.AutoSize = True
        Me.lblLoanPeriod.Location = New System.Drawing.Point(15, 66)
        Me.lblLoanPeriod.Name = "lblLoanPeriod"
        Me.lblLoanPeriod.Size = New System.Drawing.Size(85, 13)
        Me.lblLoanPeriod.TabIndex = 9
        Me.lblLoanPeriod.Text = "Mortgage Period"
        '
        'txtMarginalIncomeTaxRateFederal
        '
        Me.txtMarginalIncomeTaxRateFederal.Location = New System.Drawing.Point(203, 85)
        Me.txtMarginalIncomeTaxRateFederal.Name = "txtMarginalIncomeTaxRateFederal"
        Me.txtMarginalIncomeTaxRateFederal.Size = New System.Drawing.Size(50, 20)
        Me.txtMarginalIncomeTaxRateFederal.TabIndex = 22
        Me.txtMarginalIncomeTaxRateFederal.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtMarginalIncomeTaxRateFederal, "Federal tax rate for the homeowner's highest level of income")
        '
        'txtLoanInterestRate
        '
        Me.txtLoanInterestRate.Location = New System.Drawing.Point(203, 41)
        Me.txtLoanInterestRate.Name = "txtLoanInterestRate"
        Me.txtLoanInterestRate.Size = New System.Drawing.Size(50, 20)
        Me.txtLoanInterestRate.TabIndex = 20
        Me.txtLoanInterestRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtLoanInterestRate, "Loan interest rate")
        '
        'txtLoanPeriod
        '
        Me.txtLoanPeriod.Location = New System.Drawing.Point(203, 63)
        Me.txtLoanPeriod.Name = "txtLoanPeriod"
        Me.txtLoanPeriod.Size = New System.Drawing.Size(50, 20)
        Me.txtLoanPeriod.TabIndex = 21
        Me.txtLoanPeriod.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtLoanPeriod, "Term of the loan")
        '
        'gbBuilding
        '
        Me.gbBuilding.Controls.Add(Me.btnDownloadWeatherFile)
        Me.gbBuilding.Controls.Add(Me.btnVisualizeWeather)
        Me.gbBuilding.Controls.Add(Me.cmbEPWLocation)
        Me.gbBuilding.Controls.Add(Me.cmbTerrain)
        Me.gbBuilding.Controls.Add(Me.lblTerrain)
        Me.gbBuilding.Controls.Add(Me.lblEPWLocation)
        Me.gbBuilding.Controls.Add(Me.txtGroundConductivity)
        Me.gbBuilding.Controls.Add(Me.lblGroundConductivity)
        Me.gbBuilding.Controls.Add(Me.lblGroundConductivityUnits)
        Me.gbBuilding.Location = New System.Drawing.Point(17, 12)
        Me.gbBuilding.Name = "gbBuilding"
        Me.gbBuilding.Size = New System.Drawing.Size(354, 87)
        Me.gbBuilding.TabIndex = 0
        Me.gbBuilding.TabStop = False
        Me.gbBuilding.Text = "Building"
        '
        'btnDownloadWeatherFile
        '
        Me.btnDownloadWeatherFile.Image = My.Resources.Resources.download
        Me.btnDownloadWeatherFile.Location = New System.Drawing.Point(312, 15)
        Me.btnDownloadWeatherFile.Name = "btnDownloadWeatherFile"
        Me.btnDownloadWeatherFile.Size = New System.Drawing.Size(21, 21)
        Me.btnDownloadWeatherFile.TabIndex = 3
        Me.siteToolTip.SetToolTip(Me.btnDownloadWeatherFile, "Download weather file(s)")
        Me.btnDownloadWeatherFile.UseVisualStyleBackColor = True
        '
        'btnVisualizeWeather
        '
        Me.btnVisualizeWeather.Image = My.Resources.Resources.dview
        Me.btnVisualizeWeather.Location = New System.Drawing.Point(291, 15)
        Me.btnVisualizeWeather.Name = "btnVisualizeWeather"
        Me.btnVisualizeWeather.Size = New System.Drawing.Size(21, 21)
        Me.btnVisualizeWeather.TabIndex = 2
        Me.siteToolTip.SetToolTip(Me.btnVisualizeWeather, "Visualize weather data")
        Me.btnVisualizeWeather.UseVisualStyleBackColor = True
        '
        'txtGroundConductivity
        '
        Me.txtGroundConductivity.Location = New System.Drawing.Point(239, 61)
        Me.txtGroundConductivity.Name = "txtGroundConductivity"
        Me.txtGroundConductivity.Size = New System.Drawing.Size(50, 20)
        Me.txtGroundConductivity.TabIndex = 7
        Me.txtGroundConductivity.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.siteToolTip.SetToolTip(Me.txtGroundConductivity, "Used for foundation heat transfer and ground-source heat pump models")
        '
        'lblGroundConductivity
        '
        Me.lblGroundConductivity.AutoSize = True
        Me.lblGroundConductivity.Location = New System.Drawing.Point(15, 65)
        Me.lblGroundConductivity.Name = "lblGroundConductivity"
        Me.lblGroundConductivity.Size = New System.Drawing.Size(40, 13)
        Me.lblGroundConductivity.TabIndex = 1
        Me.lblGroundConductivity.Text = "Ground Conductivity"
        '
        'lblGroundConductivityUnits
        '
        Me.lblGroundConductivityUnits.AutoSize = True
        Me.lblGroundConductivityUnits.Location = New System.Drawing.Point(297, 65)
        Me.lblGroundConductivityUnits.Name = "lblGroundConductivityUnits"
        Me.lblGroundConductivityUnits.Size = New System.Drawing.Size(40, 13)
        Me.lblGroundConductivityUnits.TabIndex = 1
        Me.lblGroundConductivityUnits.Text = "Btu/hr-ft-F"
        '
        'cmbEPWLocation
        '
        Me.cmbEPWLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEPWLocation.DropDownWidth = 325
        Me.cmbEPWLocation.FormattingEnabled = True
        Me.cmbEPWLocation.Location = New System.Drawing.Point(97, 15)
        Me.cmbEPWLocation.Name = "cmbEPWLocation"
        Me.cmbEPWLocation.Size = New System.Drawing.Size(192, 21)
        Me.cmbEPWLocation.TabIndex = 0
        '
        'cmbTerrain
        '
        Me.cmbTerrain.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTerrain.FormattingEnabled = True
        Me.cmbTerrain.Items.AddRange(New Object() {"Rural", "Suburban", "Urban"})
        Me.cmbTerrain.Location = New System.Drawing.Point(220, 38)
        Me.cmbTerrain.Name = "cmbTerrain"
        Me.cmbTerrain.Size = New System.Drawing.Size(69, 21)
        Me.cmbTerrain.TabIndex = 1
        Me.siteToolTip.SetToolTip(Me.cmbTerrain, "Building's terrain environment")
        '
        'lblTerrain
        '
        Me.lblTerrain.AutoSize = True
        Me.lblTerrain.Location = New System.Drawing.Point(15, 42)
        Me.lblTerrain.Name = "lblTerrain"
        Me.lblTerrain.Size = New System.Drawing.Size(40, 13)
        Me.lblTerrain.TabIndex = 1
        Me.lblTerrain.Text = "Terrain"
        '
        'lblEPWLocation
        '
        Me.lblEPWLocation.AutoSize = True
        Me.lblEPWLocation.Location = New System.Drawing.Point(15, 19)
        Me.lblEPWLocation.Name = "lblEPWLocation"
        Me.lblEPWLocation.Size = New System.Drawing.Size(76, 13)
        Me.lblEPWLocation.TabIndex = 0
        Me.lblEPWLocation.Text = "EPW Location"
        '
        'tmrCalcValues
        '
        Me.tmrCalcValues.Interval = 2000
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblIncentives)
        Me.GroupBox1.Controls.Add(Me.btnPVincentives)
        Me.GroupBox1.Controls.Add(Me.btnEfficiencyIncentives)
        Me.GroupBox1.Location = New System.Drawing.Point(377, 173)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(333, 110)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Other"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "check.gif")
        '
        'lblIncentives
        '
        Me.lblIncentives.AutoSize = True
        Me.lblIncentives.Location = New System.Drawing.Point(15, 22)
        Me.lblIncentives.Name = "lblIncentives"
        Me.lblIncentives.Size = New System.Drawing.Size(56, 13)
        Me.lblIncentives.TabIndex = 1
        Me.lblIncentives.Text = "Incentives"
        '
        'btnPVincentives
        '
        Me.btnPVincentives.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPVincentives.ImageList = Me.ImageList1
        Me.btnPVincentives.Location = New System.Drawing.Point(117, 35)
        Me.btnPVincentives.Name = "btnPVincentives"
        Me.btnPVincentives.Size = New System.Drawing.Size(159, 23)
        Me.btnPVincentives.TabIndex = 0
        Me.btnPVincentives.Text = "PV"
        Me.btnPVincentives.UseVisualStyleBackColor = True
        '
        'btnEfficiencyIncentives
        '
        Me.btnEfficiencyIncentives.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEfficiencyIncentives.ImageList = Me.ImageList1
        Me.btnEfficiencyIncentives.Location = New System.Drawing.Point(117, 62)
        Me.btnEfficiencyIncentives.Name = "btnEfficiencyIncentives"
        Me.btnEfficiencyIncentives.Size = New System.Drawing.Size(159, 23)
        Me.btnEfficiencyIncentives.TabIndex = 0
        Me.btnEfficiencyIncentives.Text = "Efficiency (Whole-Building)"
        Me.btnEfficiencyIncentives.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEfficiencyIncentives.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmHelp})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(100, 26)
        '
        'tsmHelp
        '
        Me.tsmHelp.Name = "tsmHelp"
        Me.tsmHelp.Size = New System.Drawing.Size(99, 22)
        Me.tsmHelp.Text = "Help"
        '
        'lblBldgName
        '
        Me.lblBldgName.AutoSize = True
        Me.lblBldgName.Location = New System.Drawing.Point(15, 22)
        Me.lblBldgName.Name = "lblBldgName"
        Me.lblBldgName.Size = New System.Drawing.Size(75, 13)
        Me.lblBldgName.TabIndex = 2
        Me.lblBldgName.Text = "Building Name"
        '
        'lblBldgStreet
        '
        Me.lblBldgStreet.AutoSize = True
        Me.lblBldgStreet.Location = New System.Drawing.Point(15, 44)
        Me.lblBldgStreet.Name = "lblBldgStreet"
        Me.lblBldgStreet.Size = New System.Drawing.Size(76, 13)
        Me.lblBldgStreet.TabIndex = 3
        Me.lblBldgStreet.Text = "Street Address"
        '
        'lblBldgCity
        '
        Me.lblBldgCity.AutoSize = True
        Me.lblBldgCity.Location = New System.Drawing.Point(15, 66)
        Me.lblBldgCity.Name = "lblBldgCity"
        Me.lblBldgCity.Size = New System.Drawing.Size(24, 13)
        Me.lblBldgCity.TabIndex = 4
        Me.lblBldgCity.Text = "City"
        '
        'lblBldgState
        '
        Me.lblBldgState.AutoSize = True
        Me.lblBldgState.Location = New System.Drawing.Point(15, 88)
        Me.lblBldgState.Name = "lblBldgState"
        Me.lblBldgState.Size = New System.Drawing.Size(32, 13)
        Me.lblBldgState.TabIndex = 5
        Me.lblBldgState.Text = "State"
        '
        'lblBldgZip
        '
        Me.lblBldgZip.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBldgZip.AutoSize = True
        Me.lblBldgZip.Location = New System.Drawing.Point(15, 110)
        Me.lblBldgZip.Name = "lblBldgZip"
        Me.lblBldgZip.Size = New System.Drawing.Size(22, 13)
        Me.lblBldgZip.TabIndex = 6
        Me.lblBldgZip.Text = "Zip"
        '
        'lblBldgNotes
        '
        Me.lblBldgNotes.AutoSize = True
        Me.lblBldgNotes.Location = New System.Drawing.Point(15, 164)
        Me.lblBldgNotes.Name = "lblBldgNotes"
        Me.lblBldgNotes.Size = New System.Drawing.Size(38, 13)
        Me.lblBldgNotes.TabIndex = 9
        Me.lblBldgNotes.Text = "Notes:"
        '
        'txtBldgNotes
        '
        Me.txtBldgNotes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBldgNotes.Location = New System.Drawing.Point(18, 186)
        Me.txtBldgNotes.Multiline = True
        Me.txtBldgNotes.Name = "txtBldgNotes"
        Me.txtBldgNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtBldgNotes.Size = New System.Drawing.Size(327, 363)
        Me.txtBldgNotes.TabIndex = 7
        '
        'txtBldgName
        '
        Me.txtBldgName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBldgName.Location = New System.Drawing.Point(95, 19)
        Me.txtBldgName.Name = "txtBldgName"
        Me.txtBldgName.Size = New System.Drawing.Size(250, 20)
        Me.txtBldgName.TabIndex = 1
        '
        'txtBldgStreet
        '
        Me.txtBldgStreet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBldgStreet.Location = New System.Drawing.Point(95, 41)
        Me.txtBldgStreet.Name = "txtBldgStreet"
        Me.txtBldgStreet.Size = New System.Drawing.Size(250, 20)
        Me.txtBldgStreet.TabIndex = 2
        '
        'txtBldgCity
        '
        Me.txtBldgCity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBldgCity.Location = New System.Drawing.Point(95, 63)
        Me.txtBldgCity.Name = "txtBldgCity"
        Me.txtBldgCity.Size = New System.Drawing.Size(250, 20)
        Me.txtBldgCity.TabIndex = 3
        '
        'txtBldgState
        '
        Me.txtBldgState.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBldgState.Location = New System.Drawing.Point(95, 85)
        Me.txtBldgState.Name = "txtBldgState"
        Me.txtBldgState.Size = New System.Drawing.Size(250, 20)
        Me.txtBldgState.TabIndex = 4
        '
        'txtBldgZip
        '
        Me.txtBldgZip.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBldgZip.Location = New System.Drawing.Point(95, 107)
        Me.txtBldgZip.Name = "txtBldgZip"
        Me.txtBldgZip.Size = New System.Drawing.Size(250, 20)
        Me.txtBldgZip.TabIndex = 5
        '
        'gbProject
        '
        Me.gbProject.Controls.Add(Me.txtBldgZip)
        Me.gbProject.Controls.Add(Me.txtBldgCountry)
        Me.gbProject.Controls.Add(Me.txtBldgState)
        Me.gbProject.Controls.Add(Me.txtBldgCity)
        Me.gbProject.Controls.Add(Me.txtBldgStreet)
        Me.gbProject.Controls.Add(Me.txtBldgName)
        Me.gbProject.Controls.Add(Me.txtBldgNotes)
        Me.gbProject.Controls.Add(Me.lblBldgNotes)
        Me.gbProject.Controls.Add(Me.lblBldgZip)
        Me.gbProject.Controls.Add(Me.lblBldgCountry)
        Me.gbProject.Controls.Add(Me.lblBldgState)
        Me.gbProject.Controls.Add(Me.lblBldgCity)
        Me.gbProject.Controls.Add(Me.lblBldgStreet)
        Me.gbProject.Controls.Add(Me.lblBldgName)
        Me.gbProject.Location = New System.Drawing.Point(716, 12)
        Me.gbProject.Name = "gbProject"
        Me.gbProject.Size = New System.Drawing.Size(365, 555)
        Me.gbProject.TabIndex = 14
        Me.gbProject.TabStop = False
        Me.gbProject.Text = "Project Info"
        '
        'txtBldgCountry
        '
        Me.txtBldgCountry.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBldgCountry.Location = New System.Drawing.Point(95, 129)
        Me.txtBldgCountry.Name = "txtBldgCountry"
        Me.txtBldgCountry.Size = New System.Drawing.Size(250, 20)
        Me.txtBldgCountry.TabIndex = 6
        '
        'lblBldgCountry
        '
        Me.lblBldgCountry.AutoSize = True
        Me.lblBldgCountry.Location = New System.Drawing.Point(15, 132)
        Me.lblBldgCountry.Name = "lblBldgCountry"
        Me.lblBldgCountry.Size = New System.Drawing.Size(43, 13)
        Me.lblBldgCountry.TabIndex = 5
        Me.lblBldgCountry.Text = "Country"
        '
        'btnHideShow
        '
        Me.btnHideShow.Location = New System.Drawing.Point(1070, 12)
        Me.btnHideShow.Name = "btnHideShow"
        Me.btnHideShow.Size = New System.Drawing.Size(27, 23)
        Me.btnHideShow.TabIndex = 15
        Me.btnHideShow.Text = "<<"
        Me.btnHideShow.UseVisualStyleBackColor = True
        '
        'rbEFElectricityCO2eFactor
        '
        Me.rbEFElectricityCO2eFactor.AutoSize = True
        Me.rbEFElectricityCO2eFactor.Location = New System.Drawing.Point(16, 41)
        Me.rbEFElectricityCO2eFactor.Name = "rbEFElectricityCO2eFactor"
        Me.rbEFElectricityCO2eFactor.Size = New System.Drawing.Size(85, 17)
        Me.rbEFElectricityCO2eFactor.TabIndex = 14
        Me.rbEFElectricityCO2eFactor.TabStop = True
        Me.rbEFElectricityCO2eFactor.Text = "CO2e Factor"
        Me.rbEFElectricityCO2eFactor.UseVisualStyleBackColor = True
        '
        'rbEFElectricityCO2eFile
        '
        Me.rbEFElectricityCO2eFile.AutoSize = True
        Me.rbEFElectricityCO2eFile.Location = New System.Drawing.Point(16, 64)
        Me.rbEFElectricityCO2eFile.Name = "rbEFElectricityCO2eFile"
        Me.rbEFElectricityCO2eFile.Size = New System.Drawing.Size(85, 17)
        Me.rbEFElectricityCO2eFile.TabIndex = 14
        Me.rbEFElectricityCO2eFile.TabStop = True
        Me.rbEFElectricityCO2eFile.Text = "CO2e File"
        Me.rbEFElectricityCO2eFile.UseVisualStyleBackColor = True
        '
        'cmbEFElectricityCO2eFile
        '
        Me.cmbEFElectricityCO2eFile.FormattingEnabled = True
        Me.cmbEFElectricityCO2eFile.Location = New System.Drawing.Point(89, 63)
        Me.cmbEFElectricityCO2eFile.Name = "cmbEFElectricityCO2eFile"
        Me.cmbEFElectricityCO2eFile.Size = New System.Drawing.Size(219, 21)
        Me.cmbEFElectricityCO2eFile.TabIndex = 15
        Me.cmbEFElectricityCO2eFile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'SiteControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.btnHideShow)
        Me.Controls.Add(Me.gbProject)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.tcFuelTypes)
        Me.Controls.Add(Me.gbEconomics)
        Me.Controls.Add(Me.gbLoan)
        Me.Controls.Add(Me.gbBuilding)
        Me.Name = "SiteControl"
        Me.Size = New System.Drawing.Size(1107, 574)
        Me.tcFuelTypes.ResumeLayout(False)
        Me.tpElectricity.ResumeLayout(False)
        Me.gpSellback.ResumeLayout(False)
        Me.gpSellback.PerformLayout()
        Me.pnlFeedInTariff.ResumeLayout(False)
        Me.pnlFeedInTariff.PerformLayout()
        Me.pnlNetMetering.ResumeLayout(False)
        Me.pnlNetMetering.PerformLayout()
        Me.gpRatesElectricity.ResumeLayout(False)
        Me.gpRatesElectricity.PerformLayout()
        Me.pnlUtilityRateComplex.ResumeLayout(False)
        Me.pnlUtilityRateComplex.PerformLayout()
        Me.pnlUtilityRateSimple.ResumeLayout(False)
        Me.pnlUtilityRateSimple.PerformLayout()
        Me.gbEnergyFactorsElectricity.ResumeLayout(False)
        Me.gbEnergyFactorsElectricity.PerformLayout()
        Me.tpNaturalGas.ResumeLayout(False)
        Me.gpRatesNatGas.ResumeLayout(False)
        Me.gpRatesNatGas.PerformLayout()
        Me.gbEnergyFactorsNatGas.ResumeLayout(False)
        Me.gbEnergyFactorsNatGas.PerformLayout()
        Me.tpOil.ResumeLayout(False)
        Me.gpRatesOil.ResumeLayout(False)
        Me.gpRatesOil.PerformLayout()
        Me.gbEnergyFactorsOil.ResumeLayout(False)
        Me.gbEnergyFactorsOil.PerformLayout()
        Me.tpPropane.ResumeLayout(False)
        Me.gpRatesPropane.ResumeLayout(False)
        Me.gpRatesPropane.PerformLayout()
        Me.gbEnergyFactorsPropane.ResumeLayout(False)
        Me.gbEnergyFactorsPropane.PerformLayout()
        Me.gbEconomics.ResumeLayout(False)
        Me.gbEconomics.PerformLayout()
        Me.gbLoan.ResumeLayout(False)
        Me.gbLoan.PerformLayout()
        Me.pnlRetrofitPaymentType.ResumeLayout(False)
        Me.pnlRetrofitPaymentType.PerformLayout()
        Me.gbBuilding.ResumeLayout(False)
        Me.gbBuilding.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.gbProject.ResumeLayout(False)
        Me.gbProject.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
