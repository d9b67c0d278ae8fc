' Keeps the site control's loan, tax and down-payment fields in step with the case's application
' type and retrofit payment type, and copies validated text, combo and button input into
' `_Economics` and `_BEoptCase`. `ApplicationTypeChanged` changes captions and layout and then
' calls `UpdateLoanControls`. Each radio handler sets `RetrofitPaymentType` before calling
' `UpdateLoanControls`, so that method always reads the current choice. The Leave handlers detach
' themselves while they validate and reattach afterwards. Every handler logs the sender first and
' sends any exception to the shared error display instead of letting it escape.
Imports System.IO

Partial Public Class SiteControl
    Inherits UserControl

    ' CUSTOM METHODS

    Private Sub ApplicationTypeChanged(Optional ByVal defaultLoanPeriod As Boolean = True)
        ' `delta` is the height of the retrofit payment panel, and every other control in `gbLoan`
        ' moves by exactly this much. For example, a 40-pixel panel moves the other controls up 40
        ' when switching to new construction and down 40 when switching back.
        Dim delta As Integer = pnlRetrofitPaymentType.Height

        ' The `gbLoan` caption doubles as a record of the current layout. The caption tests below
        ' let each branch shift controls only when the layout really changes, so repeated calls
        ' with the same type cannot pile up offsets.
        If _BEoptCase.ApplicationType = MELTEBEX.BEopt.ObjLibCS.BEoptCase.ApplicationTypeEnum.NewBuilding Then
            'New Construction
            If gbLoan.Text <> "Mortgage" Then
                gbLoan.Text = "Mortgage"
                lblLoanPeriod.Text = "Mortgage Period"
                ' When `defaultLoanPeriod` is False, the stored `LoanPd` is kept and only shown in
                ' the text box; when it is True, it is replaced by the new-construction default.
                If defaultLoanPeriod Then _Economics.LoanPd = ObjLibCS.Economics.NewConstructionLoanPd
                txtLoanPeriod.Text = _Economics.LoanPd.ToString
                lblLoanRate.Text = "Mortgage Interest Rate"
                lblDownPayment.Text = "Down Payment" 'Simplify

                ' The panel is hidden first, then everything else moves up by `delta` to close the
                ' gap. The panel itself is skipped so its own position is not changed.
                pnlRetrofitPaymentType.Hide()
                For Each cnt As Control In gbLoan.Controls
                    If Not cnt.Equals(pnlRetrofitPaymentType) Then
                        cnt.Top -= delta
                    End If
                Next

                ' This is the mirror of the retrofit branch's -10/+10 changes, so switching back
                ' and forth returns both group boxes to their original sizes. `gbEconomics` moves
                ' down and shrinks by the same 10, so its bottom edge stays put.
                gbBuilding.Height += 10
                gbEconomics.Top += 10
                gbEconomics.Height -= 10
            End If
        Else
            'Retrofit

            If gbLoan.Text <> "Payment" Then
                ' This undoes the new-construction adjustment. `Top` drops by 10 while `Height`
                ' grows by 10, keeping the bottom of `gbEconomics` fixed.
                gbBuilding.Height -= 10
                gbEconomics.Top -= 10
                gbEconomics.Height += 10

                gbLoan.Text = "Payment"
                lblLoanPeriod.Text = "Loan Period"
                ' This follows the same rule as the mortgage branch: False keeps the current
                ' `LoanPd`, and True applies the retrofit default.
                If defaultLoanPeriod Then _Economics.LoanPd = ObjLibCS.Economics.RetrofitLoanPd
                txtLoanPeriod.Text = _Economics.LoanPd.ToString
                lblLoanRate.Text = "Loan Interest Rate"
                lblDownPayment.Text = "Cash Payment" 'Simplify

                ' The other controls move down by `delta` before the panel is shown, opening room
                ' for it inside `gbLoan`.
                For Each cnt As Control In gbLoan.Controls
                    If Not cnt.Equals(pnlRetrofitPaymentType) Then
                        cnt.Top += delta
                    End If
                Next

                pnlRetrofitPaymentType.Show()
                ' The panel is excluded from the shifting loops, so its position is set directly
                ' to a fixed offset inside `gbLoan`.
                pnlRetrofitPaymentType.Top = 17
            End If
        End If

        'Default to 6.5% for retrofits
        If ObjLibCS.BEoptProject.isNewProject AndAlso _BEoptCase.ApplicationType = MELTEBEX.BEopt.ObjLibCS.BEoptCase.ApplicationTypeEnum.Retrofit Then
            ' This check sits outside the caption-guarded blocks, so it runs on every call. While
            ' the project is flagged as new and the case is a retrofit, the rate is reset to 0.065
            ' and shown as a percent using the `_nfi1` format settings.
            _Economics.NomLoanInterestRate = 0.065F
            txtLoanInterestRate.Text = _Economics.NomLoanInterestRate.ToString("P", _nfi1).Trim
        End If

        ' This runs last so that enabling and read-only states match the new type and layout.
        UpdateLoanControls()
    End Sub

    Private Sub UpdateLoanControls()

        Dim EnableNewLoan As Boolean
        ' New construction always enables the loan controls. A retrofit enables them for every
        ' payment type except `AllCash`.
        If _BEoptCase.ApplicationType = MELTEBEX.BEopt.ObjLibCS.BEoptCase.ApplicationTypeEnum.NewBuilding Then
            EnableNewLoan = True
        Else
            EnableNewLoan = (_Economics.RetrofitPaymentType <> ObjLibCS.EnumRetrofitPaymentType.AllCash)
        End If

        ' The payment-type panel is skipped, so it stays enabled even when `AllCash` disables
        ' every other control in `gbLoan`.
        For Each cnt As Control In gbLoan.Controls
            If Not cnt.Equals(pnlRetrofitPaymentType) Then cnt.Enabled = EnableNewLoan
        Next

        If _BEoptCase.ApplicationType = MELTEBEX.BEopt.ObjLibCS.BEoptCase.ApplicationTypeEnum.Retrofit Then

            'Income Tax
            If _Economics.RetrofitPaymentType = ObjLibCS.EnumRetrofitPaymentType.NewLoan Then
                ' Only the `NewLoan` case changes the tax-rate controls in this method, and it
                ' only turns them off.
                lblMarginalTaxRateFederal.Enabled = False
                lblMarginalTaxRateState.Enabled = False
                lblMarginalTaxRateFederalUnits.Enabled = False
                lblMarginalTaxRateStateUnits.Enabled = False
                txtMarginalIncomeTaxRateFederal.Enabled = False
                txtMarginalIncomeTaxRateState.Enabled = False
            ElseIf _Economics.RetrofitPaymentType = ObjLibCS.EnumRetrofitPaymentType.AllCash Then
                ' These controls are enabled after the loop above, so for `AllCash` this setting
                ' overrides whatever the loop assigned to them.
                txtDownPayment.Enabled = True
                lblDownPayment.Enabled = True
                lblDownPaymentUnits.Enabled = True
            End If

            'Down Payment
            If _Economics.RetrofitPaymentType = ObjLibCS.EnumRetrofitPaymentType.AllCash Then
                ' For `AllCash`, the box shows "100" and is locked, but `_Economics.DownPayment`
                ' itself is not changed here. Other payment types show the stored value formatted
                ' as a percent, so 0.2 appears as 20 percent with the symbol and decimals set by
                ' `_nfi1`.
                txtDownPayment.Text = "100"
                txtDownPayment.ReadOnly = True
            Else
                txtDownPayment.Text = _Economics.DownPayment.ToString("P", _nfi1).Trim
                txtDownPayment.ReadOnly = False
            End If
        Else
            ' For new construction, the down payment is always editable.
            txtDownPayment.ReadOnly = False
        End If
    End Sub

    ' EVENT HANDLERS

    Private Sub SiteControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' The handler is removed before `ParentCase` is cleared, because `RemoveHandler` needs the
        ' case object. After this, the case no longer calls into a disposed control.
        RemoveHandler ParentCase.ApplicationTypeChanged, AddressOf HandleApplicationTypeChanged
        Economics = Nothing
        ParentCase = Nothing
    End Sub

    Private Sub SiteDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' Every handler in this file starts by logging its sender in the same way.
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            ' Each list is filled only while it is empty, so running Load again does not add
            ' duplicate entries.
            If cmbEFElectricityCO2eFile.Items.Count = 0 Then
                PopulateCO2eElectricityFiles()
            End If

            'Populate Weather File List
            If cmbEPWLocation.Items.Count = 0 Then
                PopulateWeatherFileList()
            End If

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The original `sender` and `e` are passed on unchanged, so the parent control sees the button
    ''' itself as the source.
    ''' </summary>
    Private Sub BtnHideShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHideShow.Click
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            'Pass the event on to the parent control
            RaiseEvent ProjInfoVisibilityChanged(sender, e)

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TsmHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmHelp.Click
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            ' The argument is a help page anchor for the site input section.
            BEoptCommon.CommonMethods.GoToHelp("inputs.html#site-input-screen")

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub BtnEfficiencyIncentives_Click(sender As Object, e As EventArgs) Handles btnEfficiencyIncentives.Click
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            ' The same dialog class serves both kinds of incentives; False here selects the
            ' efficiency variant. It receives the shared `_BEoptCase` and `_Economics`.
            ' `ShowDialog` blocks until the dialog closes, so `UpdateButtonIcons` runs against
            ' whatever the dialog left behind.
            Dim FiSiteControlIncentives As New UICS.SiteControlIncentives(_BEoptCase, _Economics, False, Me.Font)
            FiSiteControlIncentives.ShowDialog()

            UpdateButtonIcons()

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub BtnPVincentives_Click(sender As Object, e As EventArgs) Handles btnPVincentives.Click
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            ' True selects the PV variant of the same incentives dialog.
            Dim FiSiteControlPVIncentives As New UICS.SiteControlIncentives(_BEoptCase, _Economics, True, Me.Font)
            FiSiteControlPVIncentives.ShowDialog()

            UpdateButtonIcons()

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' There is no `Handles` clause, so this runs only when attached with `AddHandler`. The same
    ''' applies to the other two payment-type handlers and to the Leave handlers from
    ''' `TxtDiscountRate_Leave` onward.
    ''' </summary>
    Private Sub RbRetrofitLoan_CheckedChanged(sender As Object, e As EventArgs)
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            ' The payment type must be stored before `UpdateLoanControls` runs, because that
            ' method reads it.
            _Economics.RetrofitPaymentType = ObjLibCS.EnumRetrofitPaymentType.NewLoan
            UpdateLoanControls()
        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub RbRetrofitTaxDeductibleLoan_CheckedChanged(sender As Object, e As EventArgs)
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            ' Tax-deductible loans fall through both retrofit checks in `UpdateLoanControls`, so
            ' only the general enable loop and the editable down-payment branch apply to them.
            _Economics.RetrofitPaymentType = ObjLibCS.EnumRetrofitPaymentType.TaxDeductibleLoan
            UpdateLoanControls()
        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub RbRetrofitCash_CheckedChanged(sender As Object, e As EventArgs)
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            ' With `AllCash`, `UpdateLoanControls` disables the loan fields and locks the down
            ' payment at "100".
            _Economics.RetrofitPaymentType = ObjLibCS.EnumRetrofitPaymentType.AllCash
            UpdateLoanControls()
        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub CmbOpenEIutilityRate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOpenEIutilityRate.SelectedIndexChanged
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            ' Update the CaseFuel OpenEIfilename property
            Dim selectedText As String = cmbOpenEIutilityRate.Text
            ' The electricity entry is looked up by name in the case's fuel list. Its file name is
            ' the displayed text with ".json" appended, so "RateA" becomes "RateA.json".
            Dim CaseFuel As ObjLibCS.CaseFuel = ObjLibCS.CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity")
            CaseFuel.OpenEIfilename = selectedText + ".json"

            ' The tooltip repeats the full text, which may be cut off in a narrow combo box.
            _tooltip.SetToolTip(cmbOpenEIutilityRate, selectedText)
        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub CmbEFElectricityCO2eFile_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbEFElectricityCO2eFile.SelectedValueChanged
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            'Update case file location
            Dim electricityCO2eFileLocation As String = Path.Combine(BEoptCommon.Properties.Settings.Default.EmissionsDir, cmbEFElectricityCO2eFile.Text)
            If cmbEFElectricityCO2eFile.SelectedIndex >= 0 Then
                _BEoptCase.CaseFuelElectricity.CO2eFile = electricityCO2eFileLocation
            End If

            _tooltip.SetToolTip(cmbEFElectricityCO2eFile, cmbEFElectricityCO2eFile.Text)
        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub CmbEPWLocation_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbEPWLocation.SelectedValueChanged
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            ' This forces an immediate repaint before the path update and the possibly lengthy
            ' `ReCalcAllRates` below.
            Me.Refresh()

            'Update case weather file location
            Dim weatherFileLocation As String = Path.Combine(BEoptCommon.Properties.Settings.Default.EPWdir, cmbEPWLocation.Text)
            ' Only a real list selection changes the weather file and triggers the rate
            ' recalculation. Text with no selected item leaves the case unchanged.
            If cmbEPWLocation.SelectedIndex >= 0 Then
                _BEoptCase.WeatherFileName = weatherFileLocation
                ReCalcAllRates()
            End If

            _tooltip.SetToolTip(cmbEPWLocation, cmbEPWLocation.Text)

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub CmbTerrain_SelectedValueChanged(sender As Object, e As EventArgs) Handles cmbTerrain.SelectedValueChanged
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            ' The item text must match an enum member name exactly. Otherwise `Enum.Parse` throws,
            ' the catch below shows the error, and `Terrain` keeps its old value.
            _BEoptCase.Terrain = CType([Enum].Parse(GetType(ObjLibCS.BEoptCase.TerrainTypeEnum), cmbTerrain.SelectedItem.ToString()), ObjLibCS.BEoptCase.TerrainTypeEnum)
        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtGroundConductivity_Leave(sender As Object, e As EventArgs) Handles txtGroundConductivity.Leave
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            'Suppress LeaveEvent
            RemoveHandler txtGroundConductivity.Leave, AddressOf TxtGroundConductivity_Leave

            ' Ground conductivity is stored only when validation succeeds. The handlers below, by
            ' contrast, always write `Item2` back and use success only to decide whether to
            ' reformat the text.
            Dim ValidationSuccess As Tuple(Of Boolean, Single) = BEoptCommon.CommonMethods.ValidateTextInputFloat(txtGroundConductivity, "Ground Conductivity", False, True)
            If ValidationSuccess.Item1 Then
                _BEoptCase.GroundConductivity = ValidationSuccess.Item2
            End If

            'Restore LeaveEvent
            AddHandler txtGroundConductivity.Leave, AddressOf TxtGroundConductivity_Leave

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtDiscountRate_Leave(sender As Object, e As EventArgs)
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            ' This returns before the handler is detached, so the handler stays attached when
            ' there is no economics object to update.
            If _Economics Is Nothing Then Return

            'Suppress LeaveEvent
            RemoveHandler txtDiscountRate.Leave, AddressOf TxtDiscountRate_Leave

            ' The current rate is passed in alongside the text box. `Item2` is written back
            ' whatever the outcome, and only a successful result rewrites the box in `_nfi1`
            ' percent format, so a valid 0.03 is shown as 3 percent.
            Dim ValidationSuccess As Tuple(Of Boolean, Single) = BEoptCommon.CommonMethods.ValidatePercentInput(_Economics.RealDiscountRate, txtDiscountRate, "Discount rate", True, False, False)
            _Economics.RealDiscountRate = ValidationSuccess.Item2
            If ValidationSuccess.Item1 Then txtDiscountRate.Text = _Economics.RealDiscountRate.ToString("P", _nfi1).Trim

            'Restore LeaveEvent
            AddHandler txtDiscountRate.Leave, AddressOf TxtDiscountRate_Leave

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtInflationRate_Leave(sender As Object, e As EventArgs)
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Return

            'Suppress LeaveEvent
            RemoveHandler txtInflationRate.Leave, AddressOf TxtInflationRate_Leave

            ' This uses the same pattern as the discount rate: `Item2` is stored unconditionally,
            ' and the text is reformatted only on success.
            Dim ValidationSuccess As Tuple(Of Boolean, Single) = BEoptCommon.CommonMethods.ValidatePercentInput(_Economics.InflationRate, txtInflationRate, "Inflation rate", True, False, False)
            _Economics.InflationRate = ValidationSuccess.Item2
            If ValidationSuccess.Item1 Then txtInflationRate.Text = _Economics.InflationRate.ToString("P", _nfi1).Trim

            'Restore LeaveEvent
            AddHandler txtInflationRate.Leave, AddressOf TxtInflationRate_Leave

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtMarginalIncomeTaxRateFederal_Leave(sender As Object, e As EventArgs)
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Return

            'Suppress LeaveEvent
            RemoveHandler txtMarginalIncomeTaxRateFederal.Leave, AddressOf TxtMarginalIncomeTaxRateFederal_Leave

            ' Both tax-rate handlers pass True as the last argument, whereas the discount,
            ' inflation and loan-rate handlers pass False.
            Dim ValidationSuccess As Tuple(Of Boolean, Single) = BEoptCommon.CommonMethods.ValidatePercentInput(_Economics.FederalIncomeTaxRate, txtMarginalIncomeTaxRateFederal, "Federal marginal income tax rate", True, False, True)
            _Economics.FederalIncomeTaxRate = ValidationSuccess.Item2
            If ValidationSuccess.Item1 Then txtMarginalIncomeTaxRateFederal.Text = _Economics.FederalIncomeTaxRate.ToString("P", _nfi1).Trim

            'Restore LeaveEvent
            AddHandler txtMarginalIncomeTaxRateFederal.Leave, AddressOf TxtMarginalIncomeTaxRateFederal_Leave

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtMarginalIncomeTaxRateState_Leave(sender As Object, e As EventArgs)
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Return

            'Suppress LeaveEvent
            RemoveHandler txtMarginalIncomeTaxRateState.Leave, AddressOf TxtMarginalIncomeTaxRateState_Leave

            ' This is the state counterpart of the federal handler, with the same arguments and
            ' write-back order.
            Dim ValidationSuccess As Tuple(Of Boolean, Single) = BEoptCommon.CommonMethods.ValidatePercentInput(_Economics.StateIncomeTaxRate, txtMarginalIncomeTaxRateState, "State marginal income tax rate", True, False, True)
            _Economics.StateIncomeTaxRate = ValidationSuccess.Item2
            If ValidationSuccess.Item1 Then txtMarginalIncomeTaxRateState.Text = _Economics.StateIncomeTaxRate.ToString("P", _nfi1).Trim

            'Restore LeaveEvent
            AddHandler txtMarginalIncomeTaxRateState.Leave, AddressOf TxtMarginalIncomeTaxRateState_Leave

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtMortgageInterestRate_Leave(sender As Object, e As EventArgs)
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Return

            'Suppress LeaveEvent
            RemoveHandler txtLoanInterestRate.Leave, AddressOf TxtMortgageInterestRate_Leave

            ' One text box holds the interest rate for both captions, "Mortgage Interest Rate" and
            ' "Loan Interest Rate", and always writes to `NomLoanInterestRate`.
            Dim ValidationSuccess As Tuple(Of Boolean, Single) = BEoptCommon.CommonMethods.ValidatePercentInput(_Economics.NomLoanInterestRate, txtLoanInterestRate, "Loan interest rate", True, False, False)
            _Economics.NomLoanInterestRate = ValidationSuccess.Item2
            If ValidationSuccess.Item1 Then txtLoanInterestRate.Text = _Economics.NomLoanInterestRate.ToString("P", _nfi1).Trim

            'Restore LeaveEvent
            AddHandler txtLoanInterestRate.Leave, AddressOf TxtMortgageInterestRate_Leave

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtLoanPeriod_Leave(sender As Object, e As EventArgs)
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Return

            'Suppress LeaveEvent
            RemoveHandler txtLoanPeriod.Leave, AddressOf TxtLoanPeriod_Leave

            ' The loan period is validated as a `Short`. On success, the box is rewritten with the
            ' plain number and no culture-specific formatting.
            Dim ValidationSuccess As Tuple(Of Boolean, Short) = BEoptCommon.CommonMethods.ValidateTextInputShort(txtLoanPeriod, "Loan period", False, True)
            _Economics.LoanPd = ValidationSuccess.Item2
            If ValidationSuccess.Item1 Then txtLoanPeriod.Text = _Economics.LoanPd.ToString.Trim

            'Restore LeaveEvent
            AddHandler txtLoanPeriod.Leave, AddressOf TxtLoanPeriod_Leave

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtEfficiencyMaterialCostMultiplier_Leave(sender As Object, e As EventArgs)
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Return

            'Suppress LeaveEvent
            RemoveHandler txtEfficiencyMaterialCostMultiplier.Leave, AddressOf TxtEfficiencyMaterialCostMultiplier_Leave

            ' Multipliers are plain numbers rather than percents, so a successful entry is
            ' reformatted with "N" and `_nfi3` instead of "P" and `_nfi1`.
            Dim ValidationSuccess As Tuple(Of Boolean, Single) = BEoptCommon.CommonMethods.ValidateTextInputFloat(txtEfficiencyMaterialCostMultiplier, "Efficiency material cost multiplier", True, False)
            _Economics.EfficiencyMaterialCostMultiplier = ValidationSuccess.Item2
            If ValidationSuccess.Item1 Then txtEfficiencyMaterialCostMultiplier.Text = _Economics.EfficiencyMaterialCostMultiplier.ToString("N", _nfi3).Trim

            'Restore LeaveEvent
            AddHandler txtEfficiencyMaterialCostMultiplier.Leave, AddressOf TxtEfficiencyMaterialCostMultiplier_Leave

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtPVMaterialCostMultiplier_Leave(sender As Object, e As EventArgs)
        Try
            BEoptCommon.UIEventLogger.LogUIEvent("sender: " & BEoptCommon.CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Return

            'Suppress LeaveEvent
            RemoveHandler txtPVMaterialCostMultiplier.Leave, AddressOf TxtPVMaterialCostMultiplier_Leave

            ' This follows the same validation and formatting as the efficiency multiplier, but
            ' stores to `PVMaterialCostMultiplier`.
            Dim ValidationSuccess As Tuple(Of Boolean, Single) = BEoptCommon.CommonMethods.ValidateTextInputFloat(txtPVMaterialCostMultiplier, "PV material cost multiplier", True, False)
            _Economics.PVMaterialCostMultiplier = ValidationSuccess.Item2
            If ValidationSuccess.Item1 Then txtPVMaterialCostMultiplier.Text = _Economics.PVMaterialCostMultiplier.ToString("N", _nfi3).Trim

            'Restore LeaveEvent
            AddHandler txtPVMaterialCostMultiplier.Leave, AddressOf TxtPVMaterialCostMultiplier_Leave

        Catch ex As Exception
            BEoptCommon.ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

End Class
