' Builds the site, economics and utility-rate settings control for one case and keeps its fields
' in step with the case's Economics object. The constructor prepares number formatters, fills the
' weather, emissions and rate lists with their change events detached, and recalculates fuel rates
' only for a new case. It then copies case data into the controls and subscribes to
' application-type changes. ReCalcAllRates builds a command line from each fuel's rate settings,
' runs an external script, and writes the parsed average and marginal rates back to the case. It
' reruns the script only when those inputs differ from the ones it last sent.
Option Explicit On
Option Strict On

Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.Properties
Imports MELTEBEX.BEopt.ObjLibCS

Partial Public Class SiteControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' One tooltip instance serves the hide/show button; ToggleProjInfoControls replaces its text
    ''' on every toggle.
    ''' </summary>
    Dim _tooltip As New System.Windows.Forms.ToolTip

    ''' <summary>
    ''' The caller's font is applied before InitializeComponent, so the designer-built children are
    ''' created under that font.
    ''' </summary>
    Public Sub New(ByRef aCase As ObjLibCS.BEoptCase, parentFont As Font)
        MyBase.New()
        Me.Font = parentFont

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Any exception is shown to the user and swallowed, so the control can come back only
        ' partly filled.
        Try
            'Set up the special number formatters
            SetNumberFormat(_nfi0, 0)
            ' The formatters must exist before Economics is assigned below, because its setter
            ' runs MapEconomicsData, which formats with _nfi1 and _nfi3.
            SetNumberFormat(_nfi1, 1)
            SetNumberFormat(_nfi2, 2)
            SetNumberFormat(_nfi3, 3)
            SetNumberFormat(_nfi4, 4)
            SetNumberFormat(_nfi5, 5)

            _BEoptCase = aCase
            ' Assigning through the property rather than the field triggers the copy of economics
            ' values into the text boxes.
            Economics = aCase.Economics

            ' The handler is detached while the list is filled, so setting the initial selection
            ' does not run the change logic against a half-built control.
            RemoveHandler cmbEPWLocation.SelectedValueChanged, AddressOf CmbEPWLocation_SelectedValueChanged
            PopulateWeatherFileList()
            AddHandler cmbEPWLocation.SelectedValueChanged, AddressOf CmbEPWLocation_SelectedValueChanged

            ' The same detach, fill and reattach pattern keeps the emissions file selection from
            ' firing during population.
            RemoveHandler cmbEFElectricityCO2eFile.SelectedValueChanged, AddressOf CmbEFElectricityCO2eFile_SelectedValueChanged
            PopulateCO2eElectricityFiles()
            AddHandler cmbEFElectricityCO2eFile.SelectedValueChanged, AddressOf CmbEFElectricityCO2eFile_SelectedValueChanged

            'Ensure each fuel has the default marginal rate calculated
            MapEnergyData()
            ' Only a new case gets rates computed from the script here; an existing case keeps the
            ' rates already stored on its fuels.
            If _BEoptCase.IsNew Then
                ReCalcAllRates()
            End If

            'Project parameters
            txtBldgName.Text = aCase.BuildingName
            txtBldgStreet.Text = aCase.BuildingStreet
            txtBldgCity.Text = aCase.BuildingCity
            txtBldgState.Text = aCase.BuildingState
            txtBldgZip.Text = aCase.BuildingZip
            txtBldgCountry.Text = aCase.BuildingCountry
            txtBldgNotes.Text = aCase.BuildingNotes

            'Terrain
            cmbTerrain.SelectedItem = aCase.Terrain.ToString
            ' _nfi2 gives two decimals, for example 1.5 is shown as "1.50", and Trim removes any
            ' padding the culture adds.
            txtGroundConductivity.Text = aCase.GroundConductivity.ToString("N", _nfi2).Trim

            ' The rate lists are built from the case's fuels, so a case with no fuels leaves both
            ' combos unfilled.
            If _BEoptCase.Fuels.Count > 0 Then
                PopulateOpenEIutilityRates()

                'Custom Rates combo box
                PopulateCustomRatesCombo()
            End If

            UpdateButtonIcons()

            'Application Type
            ApplicationTypeChanged(False)
            ' Passing False before subscribing sets up the controls for the current type once;
            ' later type changes arrive through the event.
            AddHandler aCase.ApplicationTypeChanged, AddressOf HandleApplicationTypeChanged

            ' The saved preference is applied through the same toggle the button uses, so width,
            ' button text and tooltip stay consistent with it.
            If Settings.Default.HideSiteControlProjInfo Then
                ToggleProjInfoControls()
            End If

            ' Each alternate panel is placed exactly over its partner, so showing one and hiding
            ' the other swaps them in the same spot.
            pnlFeedInTariff.Left = pnlNetMetering.Left
            pnlFeedInTariff.Top = pnlNetMetering.Top
            pnlUtilityRateComplex.Left = pnlUtilityRateSimple.Left
            pnlUtilityRateComplex.Top = pnlUtilityRateSimple.Top

            ' The control is built hidden; making it visible is left to the caller.
            Me.Visible = False

        Catch ex As System.Exception
            ' ErrorDisplayForm reports the exception rather than rethrowing it, so construction
            ' never fails outward.
            ErrorDisplayForm.ShowError(ex)
        End Try

    End Sub

    Public Property ParentCase() As ObjLibCS.BEoptCase
        Get
            Return _BEoptCase
        End Get
        Set(ByVal Value As ObjLibCS.BEoptCase)
            ' Setting the case does not remap any fields; only the Economics setter refreshes the
            ' UI.
            _BEoptCase = Value
        End Set
    End Property

    Public Property Economics() As Economics
        Get
            Return _Economics
        End Get
        Set(ByVal Value As Economics)
            _Economics = Value
            ' Nothing is stored but not mapped, and in the designer no mapping runs, because the
            ' case-backed fields are not available there.
            If Not Value Is Nothing Then
                If Not Me.DesignMode Then
                    MapEconomicsData()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The button caption doubles as the visibility state: "&lt;&lt;" means the project group is
    ''' shown. Any other caption changes nothing, although the settings are still saved.
    ''' </summary>
    Public Sub ToggleProjInfoControls()
        If btnHideShow.Text = "<<" Then
            gbProject.Visible = False
            ' Hiding shrinks the control by exactly the group's width, and showing adds it back,
            ' so repeated toggles return to the original width.
            Me.Width = Me.Width - gbProject.Width
            btnHideShow.Text = ">>"
            _tooltip.SetToolTip(btnHideShow, "Show Project Info")
            Settings.Default.HideSiteControlProjInfo = True
        ElseIf btnHideShow.Text = ">>" Then
            Me.Width = Me.Width + gbProject.Width
            gbProject.Visible = True
            btnHideShow.Text = "<<"
            _tooltip.SetToolTip(btnHideShow, "Hide Project Info")
            Settings.Default.HideSiteControlProjInfo = False
        End If
        ' The preference is written to disk on every toggle, so the next control built starts in
        ' the same state.
        Settings.Default.Save()
    End Sub

    ''' <summary>
    ''' The control is sized from the parent's width and then centred in it. With the project group
    ''' shown, its width is clamped to MinProjInfoWidth..MaxProjInfoWidth.
    ''' </summary>
    Public Sub LayoutControls(ParentWidth As Integer)
        Dim leftChart As Integer = gbBuilding.Left

        If Settings.Default.HideSiteControlProjInfo Then
            ' Subtracting half the button's width makes the button straddle the right edge of the
            ' loan group.
            btnHideShow.Left = gbLoan.Right - CInt(btnHideShow.Width / 2)

            'Resize control
            Me.Width = gbLoan.Right + leftChart
        Else
            ' The space left for the project group is the parent width minus its left offset and a
            ' right margin equal to the building group's left offset. For example, 1200 - 600 - 10
            ' = 590, which is then clamped.
            Dim width As Integer = ParentWidth - gbProject.Left - leftChart
            If width > MaxProjInfoWidth Then
                gbProject.Width = MaxProjInfoWidth
            ElseIf width < MinProjInfoWidth Then
                gbProject.Width = MinProjInfoWidth
            Else
                gbProject.Width = width
            End If

            btnHideShow.Left = gbProject.Right - CInt(btnHideShow.Width / 2)

            'Resize control
            Me.Width = gbProject.Right + leftChart
        End If

        ' Centring: with a parent width of 1200 and a control width of 900, Left = 600 - 450 =
        ' 150. A control wider than its parent gets a negative Left.
        Me.Left = CInt((ParentWidth / 2) - (Me.Width / 2))
    End Sub

    Private Sub UpdateButtonIcons()
        ' This routine just indicates in the UI which items have been modified by the user
        Dim BlueAsterix As Integer = 0

        'Envelope
        btnEfficiencyIncentives.ImageIndex = -1

        ' A button gets the marker if at least one enabled incentive of its kind exists. The loop
        ' stops at the first match, and with no incentives the button stays blank.
        For Each incentive As Incentive In Me.Economics.Incentives
            If incentive.IsPV = False And incentive.Enabled Then
                btnEfficiencyIncentives.ImageIndex = BlueAsterix
                Exit For
            End If
        Next

        'PV
        btnPVincentives.ImageIndex = -1

        For Each incentive As Incentive In Me.Economics.Incentives
            If incentive.IsPV = True And incentive.Enabled Then
                btnPVincentives.ImageIndex = BlueAsterix
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The caller's variable is replaced with a copy of the current culture's number format, so
    ''' changing it leaves the culture itself untouched.
    ''' </summary>
    Public Shared Sub SetNumberFormat(ByRef nfi As System.Globalization.NumberFormatInfo, ByVal NumDigits As Integer)
        nfi = CType(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.Clone, System.Globalization.NumberFormatInfo)
        ' With the symbol blanked, "P" formatting still multiplies by 100 but prints no percent
        ' sign, so 0.035 with one digit becomes "3.5" once trimmed.
        nfi.PercentSymbol = String.Empty
        nfi.PercentDecimalDigits = NumDigits
        nfi.NumberDecimalDigits = NumDigits
    End Sub

    ''' <summary>
    ''' Embedded double quotes are dropped rather than escaped, and Nothing becomes an empty pair of
    ''' quotes. For example, ab"c becomes "abc".
    ''' </summary>
    Private Shared Function QuoteCmdArg(ByVal value As String) As String
        'Keep each value a single argument on the command line
        Return """" & If(value, String.Empty).Replace("""", String.Empty) & """"
    End Function

    ''' <summary>
    ''' Without a weather file on disk the state falls back to "US". Each fuel's state argument is
    ''' "US" for Custom, the weather state for State_Typical, and "XX" otherwise.
    ''' </summary>
    Private Sub ReCalcAllRates()
        Dim state As String
        If Not System.IO.File.Exists(_BEoptCase.WeatherFileName) Then
            state = "US" 'Use US value as default
        Else
            state = _BEoptCase.WeatherState
        End If

        Dim electric_fixed_charge As Single = _BEoptCase.CaseFuelElectricity.MonthlyFixedCharge 'dollars per month
        ' A rate of 0 is sent unless the fuel's type is Fixed, in which case the user's marginal
        ' rate is passed on.
        Dim electric_marginal_rate As Single = 0.0 'dollars per kWh
        If _BEoptCase.CaseFuelElectricity.MarginalRateType = MarginalRateTypes.Fixed Then
            electric_marginal_rate = _BEoptCase.CaseFuelElectricity.MarginalRate
        End If 'else then use default which calc average marginal rate
        Dim electric_state As String = "XX" 'call to the default value for calc average marginal rate based on marginal rate type
        If _BEoptCase.CaseFuelElectricity.MarginalRateType = MarginalRateTypes.Custom Then
            electric_state = "US"
        ElseIf _BEoptCase.CaseFuelElectricity.MarginalRateType = ObjLibCS.MarginalRateTypes.State_Typical Then
            electric_state = state
        End If

        Dim gas_fixed_charge As Single = _BEoptCase.CaseFuelNaturalGas.MonthlyFixedCharge 'dollars per month
        Dim gas_marginal_rate As Single = 0.0 'dollars per therm
        If _BEoptCase.CaseFuelNaturalGas.MarginalRateType = MarginalRateTypes.Fixed Then
            gas_marginal_rate = _BEoptCase.CaseFuelNaturalGas.MarginalRate
        End If 'else then use default which calc average marginal rate
        Dim gas_state As String = "XX" 'call to the default value for calc average marginal rate based on marginal rate type
        If _BEoptCase.CaseFuelNaturalGas.MarginalRateType = MarginalRateTypes.Custom Then
            gas_state = "US"
        ElseIf _BEoptCase.CaseFuelNaturalGas.MarginalRateType = ObjLibCS.MarginalRateTypes.State_Typical Then
            gas_state = state
        End If

        Dim oil_state As String = "XX" 'call to the default value for calc average marginal rate based on marginal rate type
        If _BEoptCase.CaseFuelOil.MarginalRateType = MarginalRateTypes.Custom Then
            oil_state = "US"
        ElseIf _BEoptCase.CaseFuelOil.MarginalRateType = ObjLibCS.MarginalRateTypes.State_Typical Then
            oil_state = state
        End If

        Dim propane_state As String = "XX" 'call to the default value for calc average marginal rate based on marginal rate type
        If _BEoptCase.CaseFuelPropane.MarginalRateType = MarginalRateTypes.Custom Then
            propane_state = "US"
        ElseIf _BEoptCase.CaseFuelPropane.MarginalRateType = ObjLibCS.MarginalRateTypes.State_Typical Then
            propane_state = state
        End If

        ' The script runs only when one of these eight inputs differs from the values stored after
        ' the last run. Oil and propane send only their state, so their charges play no part in
        ' this check.
        If electric_fixed_charge <> last_electric_fixed_charge OrElse electric_marginal_rate <> last_electric_marginal_rate OrElse Not electric_state = last_electric_state OrElse gas_fixed_charge <> last_gas_fixed_charge OrElse gas_marginal_rate <> last_gas_marginal_rate OrElse Not gas_state = last_gas_state OrElse Not oil_state = last_oil_state OrElse Not propane_state = last_propane_state Then
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            'Use the BEopt postprocessing measures
            Dim ScriptRunner As New ScriptRunner
            Dim openstudioExe As String = Settings.Default.OpenStudioExe
            Dim calcUtilityTariffRb As String = Settings.Default.CalcUtilityTariffRb
            ' The argument order is: electric state, fixed charge, marginal rate, gas state, fixed
            ' charge, marginal rate, oil state, propane state. The paths and state strings go
            ' through QuoteCmdArg, and the whole command is wrapped in one more pair of quotes.
            Dim cmd_str As String = "/C """ & QuoteCmdArg(openstudioExe) & " " & QuoteCmdArg(calcUtilityTariffRb) & " " & QuoteCmdArg(electric_state) & " " & electric_fixed_charge.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & electric_marginal_rate.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & QuoteCmdArg(gas_state) & " " & gas_fixed_charge.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & gas_marginal_rate.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & QuoteCmdArg(oil_state) & " " & QuoteCmdArg(propane_state) & """"

            Dim results As String = ScriptRunner.RunSingleOutputScript(ApplicationInfo.StartupPath, "cmd", cmd_str, True, False)
            ' The output is split on the platform newline; lines that match no fuel name below are
            ' ignored.
            Dim ResultLines() As String = results.Split(New String() {Environment.NewLine}, StringSplitOptions.None)

            For Each line As String In ResultLines
                ' A matched line must carry at least two space-separated numbers after the fuel
                ' name: the marginal rate first, then the average rate. For example, "electricity
                ' 0.13 0.12" gives marginal 0.13 and average 0.12.
                If line.StartsWith("electricity") Then
                    line = line.Replace("electricity", "").Trim
                    ' The split is on single spaces, so two spaces in a row would create an empty
                    ' entry and shift the positions of the values.
                    Dim values() As String = line.Split(New Char() {" "c})
                    ' Each value is written only when it differs from the stored one, so unchanged
                    ' rates cause no assignment.
                    If _BEoptCase.CaseFuelElectricity.AvgRate <> Single.Parse(values(1), System.Globalization.CultureInfo.InvariantCulture) Then
                        _BEoptCase.CaseFuelElectricity.AvgRate = Single.Parse(values(1), System.Globalization.CultureInfo.InvariantCulture)
                    End If
                    ' The script's marginal rate is stored only when the fuel's type is not the
                    ' enum's zero value; a zero-typed fuel keeps its own marginal rate.
                    If _BEoptCase.CaseFuelElectricity.MarginalRateType <> 0 AndAlso _BEoptCase.CaseFuelElectricity.MarginalRate <> Single.Parse(values(0), System.Globalization.CultureInfo.InvariantCulture) Then 'This allows us to differentiate between the EC's marginal rate and fixed ones
                        _BEoptCase.CaseFuelElectricity.MarginalRate = Single.Parse(values(0), System.Globalization.CultureInfo.InvariantCulture)
                    End If
                ElseIf line.StartsWith("natural gas") Then
                    ' Replace removes every occurrence of the fuel name, not just the prefix,
                    ' before the numbers are split.
                    line = line.Replace("natural gas", "").Trim
                    Dim values() As String = line.Split(New Char() {" "c})
                    If _BEoptCase.CaseFuelNaturalGas.AvgRate <> Single.Parse(values(1), System.Globalization.CultureInfo.InvariantCulture) Then
                        _BEoptCase.CaseFuelNaturalGas.AvgRate = Single.Parse(values(1), System.Globalization.CultureInfo.InvariantCulture)
                    End If
                    If _BEoptCase.CaseFuelNaturalGas.MarginalRateType <> 0 AndAlso _BEoptCase.CaseFuelNaturalGas.MarginalRate <> Single.Parse(values(0), System.Globalization.CultureInfo.InvariantCulture) Then
                        _BEoptCase.CaseFuelNaturalGas.MarginalRate = Single.Parse(values(0), System.Globalization.CultureInfo.InvariantCulture)
                    End If
                ElseIf line.StartsWith("fuel oil") Then
                    line = line.Replace("fuel oil", "").Trim
                    Dim values() As String = line.Split(New Char() {" "c})
                    If _BEoptCase.CaseFuelOil.AvgRate <> Single.Parse(values(1), System.Globalization.CultureInfo.InvariantCulture) Then
                        _BEoptCase.CaseFuelOil.AvgRate = Single.Parse(values(1), System.Globalization.CultureInfo.InvariantCulture)
                    End If
                    If _BEoptCase.CaseFuelOil.MarginalRateType <> 0 AndAlso _BEoptCase.CaseFuelOil.MarginalRate <> Single.Parse(values(0), System.Globalization.CultureInfo.InvariantCulture) Then
                        _BEoptCase.CaseFuelOil.MarginalRate = Single.Parse(values(0), System.Globalization.CultureInfo.InvariantCulture)
                    End If
                ElseIf line.StartsWith("propane") Then
                    line = line.Replace("propane", "").Trim
                    Dim values() As String = line.Split(New Char() {" "c})
                    If _BEoptCase.CaseFuelPropane.AvgRate <> Single.Parse(values(1), System.Globalization.CultureInfo.InvariantCulture) Then
                        _BEoptCase.CaseFuelPropane.AvgRate = Single.Parse(values(1), System.Globalization.CultureInfo.InvariantCulture)
                    End If
                    If _BEoptCase.CaseFuelPropane.MarginalRateType <> 0 AndAlso _BEoptCase.CaseFuelPropane.MarginalRate <> Single.Parse(values(0), System.Globalization.CultureInfo.InvariantCulture) Then
                        _BEoptCase.CaseFuelPropane.MarginalRate = Single.Parse(values(0), System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End If
            Next

            ' The sent inputs are recorded only after all output lines are parsed, so a run that
            ' throws part-way leaves the old values and the next call runs the script again.
            last_electric_fixed_charge = electric_fixed_charge
            last_electric_marginal_rate = electric_marginal_rate
            last_electric_state = electric_state
            last_gas_fixed_charge = gas_fixed_charge
            last_gas_marginal_rate = gas_marginal_rate
            last_gas_state = gas_state
            last_oil_state = oil_state
            last_propane_state = propane_state
            Cursor.Current = System.Windows.Forms.Cursors.Default
        End If

        ' The fuel values are redisplayed whether or not the script ran, so the screen always
        ' reflects the case after this call.
        MapEnergyData()
    End Sub

    Private Sub MapEconomicsData()

        ' Remove handlers to prevent circular firing of events
        RemoveHandler txtDiscountRate.Leave, AddressOf TxtDiscountRate_Leave
        ' Each pair of remove and add keeps exactly one subscription per event, even when this
        ' method runs many times.
        RemoveHandler txtInflationRate.Leave, AddressOf TxtInflationRate_Leave
        RemoveHandler txtMarginalIncomeTaxRateFederal.Leave, AddressOf TxtMarginalIncomeTaxRateFederal_Leave
        RemoveHandler txtMarginalIncomeTaxRateState.Leave, AddressOf TxtMarginalIncomeTaxRateState_Leave
        RemoveHandler txtLoanInterestRate.Leave, AddressOf TxtMortgageInterestRate_Leave
        RemoveHandler txtLoanPeriod.Leave, AddressOf TxtLoanPeriod_Leave
        RemoveHandler txtEfficiencyMaterialCostMultiplier.Leave, AddressOf TxtEfficiencyMaterialCostMultiplier_Leave
        RemoveHandler txtEfficiencyLaborCostMultiplier.Leave, AddressOf TxtEfficiencyLaborCostMultiplier_Leave
        RemoveHandler txtPVMaterialCostMultiplier.Leave, AddressOf TxtPVMaterialCostMultiplier_Leave
        RemoveHandler txtPVLaborCostMultiplier.Leave, AddressOf TxtPVLaborCostMultiplier_Leave
        RemoveHandler txtProjectPeriod.Leave, AddressOf TxtProjectPeriod_Leave
        RemoveHandler rbRetrofitCash.CheckedChanged, AddressOf RbRetrofitCash_CheckedChanged
        RemoveHandler rbRetrofitTaxDeductibleLoan.CheckedChanged, AddressOf RbRetrofitTaxDeductibleLoan_CheckedChanged
        RemoveHandler rbRetrofitLoan.CheckedChanged, AddressOf RbRetrofitLoan_CheckedChanged
        RemoveHandler txtDownPayment.Leave, AddressOf TxtDownPayment_Leave

        ' Rates are stored as fractions and shown as percentages with one decimal and no symbol,
        ' so 0.03 appears as "3.0".
        txtDiscountRate.Text = _Economics.RealDiscountRate.ToString("P", _nfi1).Trim
        txtInflationRate.Text = _Economics.InflationRate.ToString("P", _nfi1).Trim
        txtMarginalIncomeTaxRateFederal.Text = _Economics.FederalIncomeTaxRate.ToString("P", _nfi1).Trim
        txtMarginalIncomeTaxRateState.Text = _Economics.StateIncomeTaxRate.ToString("P", _nfi1).Trim
        txtLoanInterestRate.Text = _Economics.NomLoanInterestRate.ToString("P", _nfi1).Trim
        txtDownPayment.Text = _Economics.DownPayment.ToString("P", _nfi1).Trim
        ' Periods are whole numbers shown with the default format, while the cost multipliers use
        ' three decimals.
        txtLoanPeriod.Text = _Economics.LoanPd.ToString.Trim
        txtEfficiencyMaterialCostMultiplier.Text = _Economics.EfficiencyMaterialCostMultiplier.ToString("N", _nfi3).Trim
        txtEfficiencyLaborCostMultiplier.Text = _Economics.EfficiencyLaborCostMultiplier.ToString("N", _nfi3).Trim
        txtPVMaterialCostMultiplier.Text = _Economics.PVMaterialCostMultiplier.ToString("N", _nfi3).Trim
        txtPVLaborCostMultiplier.Text = _Economics.PVLaborCostMultiplier.ToString("N", _nfi3).Trim
        txtProjectPeriod.Text = _Economics.AnalysisPd.ToString.Trim
        ' At most one button ends up checked. If the payment type matches none of the three, all
        ' of them stay unchecked.
        rbRetrofitCash.Checked = _Economics.RetrofitPaymentType = EnumRetrofitPaymentType.Cash
        rbRetrofitTaxDeductibleLoan.Checked = _Economics.RetrofitPaymentType = EnumRetrofitPaymentType.TaxDeductibleLoan
        rbRetrofitLoan.Checked = _Economics.RetrofitPaymentType = EnumRetrofitPaymentType.Loan

        ' Reattaching only after every field is written means user edits start going back into
        ' Economics only once the screen matches it.
        AddHandler txtDiscountRate.Leave, AddressOf TxtDiscountRate_Leave
        AddHandler txtInflationRate.Leave, AddressOf TxtInflationRate_Leave
        AddHandler txtMarginalIncomeTaxRateFederal.Leave, AddressOf TxtMarginalIncomeTaxRateFederal_Leave
        AddHandler txtMarginalIncomeTaxRateState.Leave, AddressOf TxtMarginalIncomeTaxRateState_Leave
        AddHandler txtLoanInterestRate.Leave, AddressOf TxtMortgageInterestRate_Leave
        AddHandler txtLoanPeriod.Leave, AddressOf TxtLoanPeriod_Leave
        AddHandler txtEfficiencyMaterialCostMultiplier.Leave, AddressOf TxtEfficiencyMaterialCostMultiplier_Leave
        AddHandler txtEfficiencyLaborCostMultiplier.Leave, AddressOf TxtEfficiencyLaborCostMultiplier_Leave
        AddHandler txtPVMaterialCostMultiplier.Leave, AddressOf TxtPVMaterialCostMultiplier_Leave
        AddHandler txtPVLaborCostMultiplier.Leave, AddressOf TxtPVLaborCostMultiplier_Leave
        AddHandler txtProjectPeriod.Leave, AddressOf TxtProjectPeriod_Leave
        AddHandler rbRetrofitCash.CheckedChanged, AddressOf RbRetrofitCash_CheckedChanged
        AddHandler rbRetrofitTaxDeductibleLoan.CheckedChanged, AddressOf RbRetrofitTaxDeductibleLoan_CheckedChanged
        AddHandler rbRetrofitLoan.CheckedChanged, AddressOf RbRetrofitLoan_CheckedChanged
        AddHandler txtDownPayment.Leave, AddressOf TxtDownPayment_Leave
    End Sub

End Class
