' Loads the current case's energy settings into this control's inputs, and fills its drop-down
' lists from files on disk. MapEnergyData reads four fuels from _BEoptCase and writes their rates,
' emission factors, escalation rates and PV export settings into text boxes, radio buttons and
' panels. It detaches the change handlers first and reattaches them at the end, so its own
' assignments do not trigger them. The Populate methods fill the OpenEI rate, weather file and
' CO2e file lists. Each then picks an entry from the case, a configured default, or the first
' item. The OpenEI names are cached in the shared BEoptProject.allRates list, so the zip archive
' is read only while that list is empty.
Imports MELTEBEX.BEopt.ObjLibCS

Partial Class SiteControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns at once when the case has no fuels; otherwise it expects Electricity, Natural gas,
    ''' Oil and Propane entries, which it looks up by those exact names below.
    ''' </summary>
    Private Sub MapEnergyData()
        'NOTE: remove handlers here and add at end since this sub can be called by other subs
        If _BEoptCase.Fuels.Count = 0 Then Return
        'Fuel files
        RemoveHandler txtMarginalRateElectricity.Leave, AddressOf TxtMarginalRateElectricity_Leave
        RemoveHandler txtFixedRateElectricity.Leave, AddressOf TxtFixedRateElectricity_Leave
        RemoveHandler txtSellbackRateElectricity.Leave, AddressOf TxtSellbackRateElectricity_Leave
        RemoveHandler txtlFuelEscalationElectricity.Leave, AddressOf TxtlFuelEscalationElectricity_Leave
        RemoveHandler txtEFElectricitySiteRatio.Leave, AddressOf TxtEFElectricitySiteRatio_Leave
        RemoveHandler txtEFElectricityCO2eFactor.Leave, AddressOf TxtEFElectricityCO2eFactor_Leave
        RemoveHandler txtEFNatGasCO2eFactor.Leave, AddressOf TxtEFNatGasCO2eFactor_Leave
        RemoveHandler txtEFNatGasSiteRatio.Leave, AddressOf TxtEFNatGasSiteRatio_Leave
        RemoveHandler txtlFuelEscalationNatGas.Leave, AddressOf TxtlFuelEscalationNatGas_Leave
        RemoveHandler txtFixedRateNatGas.Leave, AddressOf TxtFixedRateNatGas_Leave
        RemoveHandler txtMarginalRateNatGas.Leave, AddressOf TxtMarginalRateNatGas_Leave
        RemoveHandler txtlFuelEscalationOil.Leave, AddressOf TxtlFuelEscalationOil_Leave
        RemoveHandler txtEFOilCO2eFactor.Leave, AddressOf TxtEFOilCO2eFactor_Leave
        RemoveHandler txtEFOilSiteRatio.Leave, AddressOf TxtEFOilSiteRatio_Leave
        RemoveHandler txtMarginalRateOil.Leave, AddressOf TxtMarginalRateOil_Leave
        RemoveHandler txtEFPropaneCO2eFactor.Leave, AddressOf TxtEFPropaneCO2eFactor_Leave
        RemoveHandler txtEFPropaneSiteRatio.Leave, AddressOf TxtEFPropaneSiteRatio_Leave
        RemoveHandler txtlFuelEscalationPropane.Leave, AddressOf TxtlFuelEscalationPropane_Leave
        RemoveHandler txtMarginalRatePropane.Leave, AddressOf TxtMarginalRatePropane_Leave
        RemoveHandler rbUtilityRateSimple.CheckedChanged, AddressOf TpUtilityRateTypeChanged
        RemoveHandler rbUtilityRateComplex.CheckedChanged, AddressOf TpUtilityRateTypeChanged
        RemoveHandler rbSimpleUserRateElec.CheckedChanged, AddressOf TpElectricityRateChanged
        RemoveHandler rbSimpleStateRateElec.CheckedChanged, AddressOf TpElectricityRateChanged
        RemoveHandler rbSimpleNationalRateElec.CheckedChanged, AddressOf TpElectricityRateChanged
        RemoveHandler rbComplexOpenEIRateElec.CheckedChanged, AddressOf TpElectricityRateChanged
        RemoveHandler rbComplexUserRateElec.CheckedChanged, AddressOf TpElectricityRateChanged
        RemoveHandler rbSellbackRetailCostElectricity.CheckedChanged, AddressOf TpElectricitySellbackChanged
        RemoveHandler rbSellbackUserSpecifiedElectricity.CheckedChanged, AddressOf TpElectricitySellbackChanged
        RemoveHandler rbUserSpecifiedRateNatGas.CheckedChanged, AddressOf TpNatGasRateChanged
        RemoveHandler rbStateAverageRateNatGas.CheckedChanged, AddressOf TpNatGasRateChanged
        RemoveHandler rbNationalAverageRatesNatGas.CheckedChanged, AddressOf TpNatGasRateChanged
        RemoveHandler rbUserSpecifiedRateOil.CheckedChanged, AddressOf TpOilRateChanged
        RemoveHandler rbStateAverageRateOil.CheckedChanged, AddressOf TpOilRateChanged
        RemoveHandler rbNationalAverageRatesOil.CheckedChanged, AddressOf TpOilRateChanged
        RemoveHandler rbUserSpecifiedRatePropane.CheckedChanged, AddressOf TpPropaneRateChanged
        RemoveHandler rbStateAverageRatePropane.CheckedChanged, AddressOf TpPropaneRateChanged
        RemoveHandler rbNationalAverageRatesPropane.CheckedChanged, AddressOf TpPropaneRateChanged
        'PV
        RemoveHandler rbNetMetering.CheckedChanged, AddressOf RbPVProductionTypeChanged
        RemoveHandler rbFeedInTariff.CheckedChanged, AddressOf RbPVProductionTypeChanged
        RemoveHandler rbEFElectricityCO2eFactor.CheckedChanged, AddressOf RbEFCO2eTypeChanged
        RemoveHandler rbEFElectricityCO2eFile.CheckedChanged, AddressOf RbEFCO2eTypeChanged
        RemoveHandler txtFeedInTariffValue.Leave, AddressOf TxtFeedInTariffValue_Leave
        RemoveHandler txtFeedInTariffEscalation.Leave, AddressOf TxtFeedInTariffEscalation_Leave
        RemoveHandler txtPVConnectionFee.Leave, AddressOf TxtPVConnectionFee_Leave
        RemoveHandler cmbPVConnectionFee.SelectedIndexChanged, AddressOf CmbPVConnectionFee_SelectedIndexChanged
        ' The names passed to GetFuel must match the fuel names stored in the case; the other
        ' methods in this file use the same "Electricity" string.
        Dim fuelElec As CaseFuel = CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity")
        Dim fuelNatGas As CaseFuel = CaseFuel.GetFuel(_BEoptCase.Fuels, "Natural gas")
        Dim fuelOil As CaseFuel = CaseFuel.GetFuel(_BEoptCase.Fuels, "Oil")
        Dim fuelLp As CaseFuel = CaseFuel.GetFuel(_BEoptCase.Fuels, "Propane")
        ' "N" formats with group separators and the decimal count of the NumberFormatInfo passed,
        ' and Trim strips padding. Rates use _nfi4, sellback and feed-in values _nfi5, site ratios
        ' _nfi3, CO2e factors _nfi1, and fixed charges _nfi2.
        txtAverageRateElectricity.Text = fuelElec.AvgRate.ToString("N", _nfi4).Trim
        txtAverageRateNatGas.Text = fuelNatGas.AvgRate.ToString("N", _nfi4).Trim
        txtSellbackRateElectricity.Text = fuelElec.SellbackRate.ToString("N", _nfi5).Trim
        txtMarginalRateElectricity.Text = fuelElec.MarginalRate.ToString("N", _nfi4).Trim
        txtMarginalRateNatGas.Text = fuelNatGas.MarginalRate.ToString("N", _nfi4).Trim
        txtMarginalRateOil.Text = fuelOil.MarginalRate.ToString("N", _nfi4).Trim
        txtMarginalRatePropane.Text = fuelLp.MarginalRate.ToString("N", _nfi4).Trim
        txtEFElectricitySiteRatio.Text = fuelElec.SourceToSiteRatio.ToString("N", _nfi3).Trim
        txtEFNatGasSiteRatio.Text = fuelNatGas.SourceToSiteRatio.ToString("N", _nfi3).Trim
        txtEFOilSiteRatio.Text = fuelOil.SourceToSiteRatio.ToString("N", _nfi3).Trim
        txtEFPropaneSiteRatio.Text = fuelLp.SourceToSiteRatio.ToString("N", _nfi3).Trim
        txtEFElectricityCO2eFactor.Text = fuelElec.CO2eFactor.ToString("N", _nfi1).Trim
        txtEFNatGasCO2eFactor.Text = fuelNatGas.CO2eFactor.ToString("N", _nfi1).Trim
        txtEFOilCO2eFactor.Text = fuelOil.CO2eFactor.ToString("N", _nfi1).Trim
        txtEFPropaneCO2eFactor.Text = fuelLp.CO2eFactor.ToString("N", _nfi1).Trim
        txtFixedRateElectricity.Text = fuelElec.MonthlyFixedCharge.ToString("N", _nfi2).Trim
        txtFixedRateNatGas.Text = fuelNatGas.MonthlyFixedCharge.ToString("N", _nfi2).Trim
        ' "P" multiplies by 100 and adds the percent symbol, with _nfi2's percent settings. For
        ' example, a RealEscalationRate of 0.025 is displayed as 2.5 percent.
        txtlFuelEscalationElectricity.Text = fuelElec.RealEscalationRate.ToString("P", _nfi2).Trim
        txtlFuelEscalationNatGas.Text = fuelNatGas.RealEscalationRate.ToString("P", _nfi2).Trim
        txtlFuelEscalationOil.Text = fuelOil.RealEscalationRate.ToString("P", _nfi2).Trim
        txtlFuelEscalationPropane.Text = fuelLp.RealEscalationRate.ToString("P", _nfi2).Trim
        txtFeedInTariffValue.Text = fuelElec.FeedInTariffHourlyValue.ToString("N", _nfi5).Trim
        txtFeedInTariffEscalation.Text = fuelElec.FeedInTariffEscalationRate.ToString("P", _nfi2).Trim
        ' The sign of PVConnectionFeePerkW selects the fee mode. Zero or more shows the per-kW
        ' value and selects combo index 1. A negative value shows the flat PVConnectionFee and
        ' selects index 0. The combo's SelectedIndexChanged handler is detached, so this choice
        ' does not run it.
        If fuelElec.PVConnectionFeePerkW >= 0 Then
            txtPVConnectionFee.Text = fuelElec.PVConnectionFeePerkW.ToString("N", _nfi2).Trim
            cmbPVConnectionFee.SelectedIndex = 1
        Else
            txtPVConnectionFee.Text = fuelElec.PVConnectionFee.ToString("N", _nfi2).Trim
            cmbPVConnectionFee.SelectedIndex = 0
        End If
        ' Only UserSpecified enables the sellback rate box; any other sellback type checks the
        ' retail-cost option and locks the box.
        If fuelElec.SellbackRateType = SellbackRateTypes.UserSpecified Then
            rbSellbackUserSpecifiedElectricity.Checked = True
            rbSellbackRetailCostElectricity.Checked = False
            txtSellbackRateElectricity.Enabled = True
        Else
            rbSellbackUserSpecifiedElectricity.Checked = False
            rbSellbackRetailCostElectricity.Checked = True
            txtSellbackRateElectricity.Enabled = False
        End If
        ' FeedInTariff shows the feed-in panel; every other production type falls to net metering,
        ' so exactly one panel is visible.
        If fuelElec.PVProductionType = PVProductionTypes.FeedInTariff Then
            rbFeedInTariff.Checked = True
            rbNetMetering.Checked = False
            pnlFeedInTariff.Visible = True
            pnlNetMetering.Visible = False
        Else
            rbFeedInTariff.Checked = False
            rbNetMetering.Checked = True
            pnlFeedInTariff.Visible = False
            pnlNetMetering.Visible = True
        End If
        ' A static factor enables the typed factor box and its units label. Any other CO2e type
        ' enables the emissions file combo filled by PopulateCO2eElectricityFiles instead.
        If fuelElec.CO2eType = CO2eTypes.StaticFactor Then
            rbEFElectricityCO2eFactor.Checked = True
            txtEFElectricityCO2eFactor.Enabled = True
            lblEFElectricityCO2eFactorUnits.Enabled = True
            cmbEFElectricityCO2eFile.Enabled = False
        Else
            rbEFElectricityCO2eFile.Checked = True
            txtEFElectricityCO2eFactor.Enabled = False
            lblEFElectricityCO2eFactorUnits.Enabled = False
            cmbEFElectricityCO2eFile.Enabled = True
        End If

        ' All five electricity rate options are cleared first, so the Select Case leaves at most
        ' one checked. A rate type not listed below leaves all five unchecked. The two Complex
        ' branches do not change the Enabled state of the marginal and fixed rate boxes.
        rbComplexOpenEIRateElec.Checked = False
        rbComplexUserRateElec.Checked = False
        rbSimpleUserRateElec.Checked = False
        rbSimpleStateRateElec.Checked = False
        rbSimpleNationalRateElec.Checked = False
        Select Case fuelElec.MarginalRateType
            Case MarginalRateTypes.Complex_Actual
                rbComplexUserRateElec.Checked = True
                rbUtilityRateComplex.Checked = True
            Case MarginalRateTypes.Complex_OpenEI
                rbComplexOpenEIRateElec.Checked = True
                rbUtilityRateComplex.Checked = True
            Case MarginalRateTypes.Simple_StateAverage
                rbSimpleStateRateElec.Checked = True
                txtMarginalRateElectricity.Enabled = False
                txtFixedRateElectricity.Enabled = True
                rbUtilityRateSimple.Checked = True
            Case MarginalRateTypes.Simple_NationalAverage
                rbSimpleNationalRateElec.Checked = True
                txtMarginalRateElectricity.Enabled = False
                txtFixedRateElectricity.Enabled = True
                rbUtilityRateSimple.Checked = True
            Case MarginalRateTypes.Simple_UserSpecified
                rbSimpleUserRateElec.Checked = True
                txtMarginalRateElectricity.Enabled = True
                txtFixedRateElectricity.Enabled = True
                rbUtilityRateSimple.Checked = True
        End Select
        ' Runs after the rate radios hold their final state, while the CheckedChanged handlers are
        ' still detached.
        ToggleUtilityRateControls()

        ' Oil, natural gas and propane handle only the three Simple rate types. Any other type
        ' leaves all three options unchecked and the marginal rate box's Enabled state unchanged.
        ' Only the user-specified type makes the box editable.
        rbUserSpecifiedRateOil.Checked = False
        rbStateAverageRateOil.Checked = False
        rbNationalAverageRatesOil.Checked = False
        Select Case fuelOil.MarginalRateType
            Case MarginalRateTypes.Simple_StateAverage
                rbStateAverageRateOil.Checked = True
                txtMarginalRateOil.Enabled = False
            Case MarginalRateTypes.Simple_NationalAverage
                rbNationalAverageRatesOil.Checked = True
                txtMarginalRateOil.Enabled = False
            Case MarginalRateTypes.Simple_UserSpecified
                rbUserSpecifiedRateOil.Checked = True
                txtMarginalRateOil.Enabled = True
        End Select

        rbUserSpecifiedRateNatGas.Checked = False
        rbStateAverageRateNatGas.Checked = False
        rbNationalAverageRatesNatGas.Checked = False
        Select Case fuelNatGas.MarginalRateType
            Case MarginalRateTypes.Simple_StateAverage
                rbStateAverageRateNatGas.Checked = True
                txtMarginalRateNatGas.Enabled = False
            Case MarginalRateTypes.Simple_NationalAverage
                rbNationalAverageRatesNatGas.Checked = True
                txtMarginalRateNatGas.Enabled = False
            Case MarginalRateTypes.Simple_UserSpecified
                rbUserSpecifiedRateNatGas.Checked = True
                txtMarginalRateNatGas.Enabled = True
        End Select

        rbUserSpecifiedRatePropane.Checked = False
        rbStateAverageRatePropane.Checked = False
        rbNationalAverageRatesPropane.Checked = False
        Select Case fuelLp.MarginalRateType
            Case MarginalRateTypes.Simple_StateAverage
                rbStateAverageRatePropane.Checked = True
                txtMarginalRatePropane.Enabled = False
            Case MarginalRateTypes.Simple_NationalAverage
                rbNationalAverageRatesPropane.Checked = True
                txtMarginalRatePropane.Enabled = False
            Case MarginalRateTypes.Simple_UserSpecified
                rbUserSpecifiedRatePropane.Checked = True
                txtMarginalRatePropane.Enabled = True
        End Select

        ' Reattaches exactly the set removed at the top; a handler added here but not removed
        ' there would be subscribed again on every call.
        AddHandler txtMarginalRateElectricity.Leave, AddressOf TxtMarginalRateElectricity_Leave
        AddHandler txtFixedRateElectricity.Leave, AddressOf TxtFixedRateElectricity_Leave
        AddHandler txtSellbackRateElectricity.Leave, AddressOf TxtSellbackRateElectricity_Leave
        AddHandler txtlFuelEscalationElectricity.Leave, AddressOf TxtlFuelEscalationElectricity_Leave
        AddHandler txtEFElectricitySiteRatio.Leave, AddressOf TxtEFElectricitySiteRatio_Leave
        AddHandler txtEFElectricityCO2eFactor.Leave, AddressOf TxtEFElectricityCO2eFactor_Leave
        AddHandler txtEFNatGasCO2eFactor.Leave, AddressOf TxtEFNatGasCO2eFactor_Leave
        AddHandler txtEFNatGasSiteRatio.Leave, AddressOf TxtEFNatGasSiteRatio_Leave
        AddHandler txtlFuelEscalationNatGas.Leave, AddressOf TxtlFuelEscalationNatGas_Leave
        AddHandler txtFixedRateNatGas.Leave, AddressOf TxtFixedRateNatGas_Leave
        AddHandler txtMarginalRateNatGas.Leave, AddressOf TxtMarginalRateNatGas_Leave
        AddHandler txtlFuelEscalationOil.Leave, AddressOf TxtlFuelEscalationOil_Leave
        AddHandler txtEFOilCO2eFactor.Leave, AddressOf TxtEFOilCO2eFactor_Leave
        AddHandler txtEFOilSiteRatio.Leave, AddressOf TxtEFOilSiteRatio_Leave
        AddHandler txtMarginalRateOil.Leave, AddressOf TxtMarginalRateOil_Leave
        AddHandler txtEFPropaneCO2eFactor.Leave, AddressOf TxtEFPropaneCO2eFactor_Leave
        AddHandler txtEFPropaneSiteRatio.Leave, AddressOf TxtEFPropaneSiteRatio_Leave
        AddHandler txtlFuelEscalationPropane.Leave, AddressOf TxtlFuelEscalationPropane_Leave
        AddHandler txtMarginalRatePropane.Leave, AddressOf TxtMarginalRatePropane_Leave
        AddHandler rbUtilityRateSimple.CheckedChanged, AddressOf TpUtilityRateTypeChanged
        AddHandler rbUtilityRateComplex.CheckedChanged, AddressOf TpUtilityRateTypeChanged
        AddHandler rbSimpleUserRateElec.CheckedChanged, AddressOf TpElectricityRateChanged
        AddHandler rbSimpleStateRateElec.CheckedChanged, AddressOf TpElectricityRateChanged
        AddHandler rbSimpleNationalRateElec.CheckedChanged, AddressOf TpElectricityRateChanged
        AddHandler rbComplexOpenEIRateElec.CheckedChanged, AddressOf TpElectricityRateChanged
        AddHandler rbComplexUserRateElec.CheckedChanged, AddressOf TpElectricityRateChanged
        AddHandler rbSellbackRetailCostElectricity.CheckedChanged, AddressOf TpElectricitySellbackChanged
        AddHandler rbSellbackUserSpecifiedElectricity.CheckedChanged, AddressOf TpElectricitySellbackChanged
        AddHandler rbUserSpecifiedRateNatGas.CheckedChanged, AddressOf TpNatGasRateChanged
        AddHandler rbStateAverageRateNatGas.CheckedChanged, AddressOf TpNatGasRateChanged
        AddHandler rbNationalAverageRatesNatGas.CheckedChanged, AddressOf TpNatGasRateChanged
        AddHandler rbUserSpecifiedRateOil.CheckedChanged, AddressOf TpOilRateChanged
        AddHandler rbStateAverageRateOil.CheckedChanged, AddressOf TpOilRateChanged
        AddHandler rbNationalAverageRatesOil.CheckedChanged, AddressOf TpOilRateChanged
        AddHandler rbUserSpecifiedRatePropane.CheckedChanged, AddressOf TpPropaneRateChanged
        AddHandler rbStateAverageRatePropane.CheckedChanged, AddressOf TpPropaneRateChanged
        AddHandler rbNationalAverageRatesPropane.CheckedChanged, AddressOf TpPropaneRateChanged
        'PV
        AddHandler rbNetMetering.CheckedChanged, AddressOf RbPVProductionTypeChanged
        AddHandler rbFeedInTariff.CheckedChanged, AddressOf RbPVProductionTypeChanged
        AddHandler rbEFElectricityCO2eFactor.CheckedChanged, AddressOf RbEFCO2eTypeChanged
        AddHandler rbEFElectricityCO2eFile.CheckedChanged, AddressOf RbEFCO2eTypeChanged
        AddHandler txtFeedInTariffValue.Leave, AddressOf TxtFeedInTariffValue_Leave
        AddHandler txtFeedInTariffEscalation.Leave, AddressOf TxtFeedInTariffEscalation_Leave
        AddHandler txtPVConnectionFee.Leave, AddressOf TxtPVConnectionFee_Leave
        AddHandler cmbPVConnectionFee.SelectedIndexChanged, AddressOf CmbPVConnectionFee_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Fills the OpenEI combo from the shared rate-name cache. The cache is built once from the
    ''' zip's entry names with ".json" removed, then sorted. The electricity fuel's OpenEIfilename
    ''' picks the entry; if it matches nothing, the configured default is tried, then the first
    ''' item.
    ''' </summary>
    Public Sub PopulateOpenEIutilityRates()
        If BEoptProject.allRates.Count = 0 Then
            Using zip As System.IO.Compression.ZipArchive = System.IO.Compression.ZipFile.OpenRead(System.IO.Path.Combine(BEoptCommon.ApplicationInfo.StartupPath, BEoptCommon.Properties.Settings.Default.OpenEIRatesDirectory, "openei_rates.zip"))
                For Each entry As System.IO.Compression.ZipArchiveEntry In zip.Entries
                    ' Replace removes every ".json" occurrence in the entry name, not only a
                    ' trailing one, and the stored name is the entry's full path within the
                    ' archive.
                    BEoptProject.allRates.Add(entry.FullName.Replace(".json", ""))
                Next
            End Using
            ' OrderBy produces a new sorted list, which replaces the shared reference; later calls
            ' skip loading because Count is no longer zero.
            BEoptProject.allRates = BEoptProject.allRates.OrderBy(Function(x) x).ToList
        End If
        For Each s As String In BEoptProject.allRates
            cmbOpenEIutilityRate.Items.Add(s)
            ' The comparison restores the extension: an entry "abc.json" is stored as "abc" and
            ' matches a case file name of exactly "abc.json", with case-sensitive String equality.
            If s & ".json" = CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").OpenEIfilename Then
                cmbOpenEIutilityRate.SelectedItem = s
            End If
        Next
        cmbOpenEIutilityRate.SetDropDownWidth()
        If cmbOpenEIutilityRate.SelectedIndex = -1 Then
            ' The default is applied only when it is one of the listed names, so the selection
            ' always comes from the list.
            If cmbOpenEIutilityRate.Items.Contains(BEoptCommon.Properties.Settings.Default.defaultOpenEIutilityFile) Then
                cmbOpenEIutilityRate.Text = BEoptCommon.Properties.Settings.Default.defaultOpenEIutilityFile
            End If
        End If
        ' Last fallback: when neither the case's file nor the default matched and the list is not
        ' empty, the first rate is selected.
        If (cmbOpenEIutilityRate.SelectedIndex = -1) And (cmbOpenEIutilityRate.Items.Count > 0) Then
            cmbOpenEIutilityRate.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when the weather directory is missing, leaving the combo as it was. Only file
    ''' names are listed, so the case's weather file is shown by its name even if its full path is
    ''' in another directory.
    ''' </summary>
    Public Sub PopulateWeatherFileList()
        If System.IO.Directory.Exists(BEoptCommon.Properties.Settings.Default.EPWdir) Then
            Dim ofd As New System.IO.DirectoryInfo(BEoptCommon.Properties.Settings.Default.EPWdir)
            Dim files() As System.IO.FileInfo
            Dim file As System.IO.FileInfo
            files = ofd.GetFiles("*.epw")
            cmbEPWLocation.Items.Clear()
            For Each file In files
                cmbEPWLocation.Items.Add(file.Name)
            Next
            cmbEPWLocation.SetDropDownWidth()
            ' The choice order is the case's weather file when it exists on disk, then the
            ' configured default when it exists in the weather directory, then the first listed
            ' file.
            If System.IO.File.Exists(_BEoptCase.WeatherFileName) Then
                cmbEPWLocation.Text = System.IO.Path.GetFileName(_BEoptCase.WeatherFileName)
            ElseIf cmbEPWLocation.Items.Count > 0 Then
                If System.IO.File.Exists(System.IO.Path.Combine(BEoptCommon.Properties.Settings.Default.EPWdir, BEoptCommon.Properties.Settings.Default.DefaultWeatherFile)) Then
                    cmbEPWLocation.Text = BEoptCommon.Properties.Settings.Default.DefaultWeatherFile
                Else
                    cmbEPWLocation.SelectedIndex = 0
                End If
            End If
            ' The tooltip repeats the selected name so a long file name stays readable when the
            ' combo is narrower than the text.
            Me._tooltip.SetToolTip(Me.cmbEPWLocation, Me.cmbEPWLocation.Text)
        End If
    End Sub

    ''' <summary>
    ''' Path.Combine with a single-element array returns that one path. DirectoryInfo.GetFiles
    ''' throws if the emissions directory does not exist, since nothing here checks it first.
    ''' </summary>
    Public Sub PopulateCO2eElectricityFiles()
        Dim ofd As New System.IO.DirectoryInfo(System.IO.Path.Combine({BEoptCommon.Properties.Settings.Default.EmissionsDir}))
        Dim files() As System.IO.FileInfo
        Dim file As System.IO.FileInfo
        files = ofd.GetFiles("*.csv")
        cmbEFElectricityCO2eFile.Items.Clear()
        For Each file In files
            cmbEFElectricityCO2eFile.Items.Add(file.Name)
        Next
        cmbEFElectricityCO2eFile.SetDropDownWidth()
        ' When the case has no CO2e file set, the default Cambium CSV is chosen if it exists in
        ' the emissions directory; otherwise the first listed file is chosen.
        If _BEoptCase.CaseFuelElectricity.CO2eFile = String.Empty Then
            If cmbEFElectricityCO2eFile.Items.Count > 0 Then
                If System.IO.File.Exists(System.IO.Path.Combine(BEoptCommon.Properties.Settings.Default.EmissionsDir, BEoptCommon.Properties.Settings.Default.defaultCambiumCSV)) Then
                    cmbEFElectricityCO2eFile.Text = BEoptCommon.Properties.Settings.Default.defaultCambiumCSV
                Else
                    cmbEFElectricityCO2eFile.SelectedIndex = 0
                End If
            End If
        Else
            ' A set but missing file produces a warning and leaves the combo's selection
            ' unchanged, so the case value is not overwritten here.
            If System.IO.File.Exists(_BEoptCase.CaseFuelElectricity.CO2eFile) Then
                cmbEFElectricityCO2eFile.Text = System.IO.Path.GetFileName(_BEoptCase.CaseFuelElectricity.CO2eFile)
            Else
                MessageBox.Show("Cannot find Electricity CO2e File: " & _BEoptCase.CaseFuelElectricity.CO2eFile, "Electricity CO2e File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
        ' The tooltip shows the chosen file name, or whatever text the combo held if none was
        ' chosen above.
        Me._tooltip.SetToolTip(Me.cmbEFElectricityCO2eFile, Me.cmbEFElectricityCO2eFile.Text)
    End Sub

    ''' <summary>
    ''' Has the standard event-handler signature, so it can be attached to control events; it
    ''' ignores sender and e and always passes True to ApplicationTypeChanged.
    ''' </summary>
    Private Sub HandleApplicationTypeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.ApplicationTypeChanged(True)
    End Sub

End Class
