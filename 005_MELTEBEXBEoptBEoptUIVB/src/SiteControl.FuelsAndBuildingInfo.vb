' Handles the fuel-rate and building-information inputs of SiteControl by copying each edited
' value into _BEoptCase, either into the fuel that CaseFuel.GetFuel finds by name in
' _BEoptCase.Fuels or into a building field. Natural gas, oil and propane share one pattern: a
' Leave handler validates the text box, stores the parsed value on the fuel, and calls
' ReCalcAllRates when validation reports success. Radio-button handlers set the fuel's
' MarginalRateType and enable the rate box only for the user-specified choice. Every handler logs
' its sender through UIEventLogger first and sends any exception to ErrorDisplayForm, so no
' exception leaves the event.
Option Strict On
Option Explicit On

Imports MELTEBEX.BEopt.ObjLibCS
Imports MELTEBEX.BEopt.BEoptCommon

Partial Public Class SiteControl
    Inherits System.Windows.Forms.UserControl

#Region "Private variables"

#End Region

#Region "Controls"

#End Region

#Region "Form events"
    ''' <summary>
    ''' Runs on every keystroke in the natural-gas marginal rate box, so it only restarts a timer
    ''' instead of recalculating directly.
    ''' </summary>
    Private Sub TxtMarginalRateNatGas_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMarginalRateNatGas.TextChanged
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Automatic rate updates
            tmrCalcValues.Stop()
            tmrCalcValues.Start()

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same timer restart as the marginal-rate box, so edits to either natural-gas rate
    ''' box share one pending tick.
    ''' </summary>
    Private Sub TxtFixedRateNatGas_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFixedRateNatGas.TextChanged
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Automatic rate updates
            tmrCalcValues.Stop()
            tmrCalcValues.Start()

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Has no Handles clause, so it runs only once it has been attached with AddHandler, presumably
    ''' to all three natural-gas rate radio buttons.
    ''' </summary>
    Private Sub TpNatGasRateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Enable/disable custom rate textbox
            If rbUserSpecifiedRateNatGas.Checked Then
                ' The user-specified choice is the only one that enables the text box, so the rate
                ' entered there applies only under UserDefined.
                txtMarginalRateNatGas.Enabled = True
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Natural gas").MarginalRateType = MarginalRateTypes.UserDefined
            Else
                ' Any checked button other than national-average falls through to
                ' State_Or_Utility_Average, so a third button needs no explicit test.
                If rbNationalAverageRatesNatGas.Checked Then
                    CaseFuel.GetFuel(_BEoptCase.Fuels, "Natural gas").MarginalRateType = MarginalRateTypes.National_Default
                Else
                    CaseFuel.GetFuel(_BEoptCase.Fuels, "Natural gas").MarginalRateType = MarginalRateTypes.State_Or_Utility_Average
                End If
                txtMarginalRateNatGas.Enabled = False
            End If

            'Automatic Rate update
            ReCalcAllRates()

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Shared pattern for every fuel Leave handler below: skip while _Economics is unset, detach
    ''' this handler, validate and store the value, recalculate on success, then reattach.
    ''' </summary>
    Private Sub TxtMarginalRateNatGas_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Validate/update variable
            If _Economics Is Nothing Then Return
            ' Detaching keeps this handler from running again for a Leave raised while validation
            ' is still in progress.
            RemoveHandler txtMarginalRateNatGas.Leave, AddressOf TxtMarginalRateNatGas_Leave
            Try
            ' Item1 of the returned tuple decides whether to recalculate, and Item2 is the parsed
            ' value to store.
            Dim okay_recalcrates As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtMarginalRateNatGas, "Marginal rate", True, False)
            ' Item2 is written to the fuel whether or not Item1 is True. Only the recalculation
            ' below depends on Item1.
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Natural gas").MarginalRate = okay_recalcrates.Item2
            If okay_recalcrates.Item1 Then ReCalcAllRates()
            Finally
                ' Reattaching in Finally keeps the handler wired even if validation, storing or
                ' recalculation throws.
                AddHandler txtMarginalRateNatGas.Leave, AddressOf TxtMarginalRateNatGas_Leave
            End Try

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as the marginal rate, but stores the natural-gas monthly fixed charge.
    ''' </summary>
    Private Sub TxtFixedRateNatGas_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Validate/update variable
            If _Economics Is Nothing Then Return
            RemoveHandler txtFixedRateNatGas.Leave, AddressOf TxtFixedRateNatGas_Leave
            Try
            Dim okay_recalcrates As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtFixedRateNatGas, "Monthly fixed charge", True, False)
            ' The fixed charge is kept on the same fuel object that the marginal-rate handler
            ' updates, so ReCalcAllRates sees both values.
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Natural gas").MonthlyFixedCharge = okay_recalcrates.Item2
            If okay_recalcrates.Item1 Then ReCalcAllRates()
            Finally
                AddHandler txtFixedRateNatGas.Leave, AddressOf TxtFixedRateNatGas_Leave
            End Try

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Validates the natural-gas escalation rate through the percent validator instead of the float
    ''' validator.
    ''' </summary>
    Private Sub TxtlFuelEscalationNatGas_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Validate/update variable
            If _Economics Is Nothing Then Return
            RemoveHandler txtlFuelEscalationNatGas.Leave, AddressOf TxtlFuelEscalationNatGas_Leave
            Try
            ' Unlike the float validator, ValidatePercentInput also receives the fuel's current
            ' RealEscalationRate along with the text box.
            Dim okay_recalcrates As Tuple(Of Boolean, Single) = CommonMethods.ValidatePercentInput(CaseFuel.GetFuel(_BEoptCase.Fuels, "Natural gas").RealEscalationRate, txtlFuelEscalationNatGas, "Escalation rate", False, False, False)
            ' The tuple's Item2 replaces the escalation rate that was just passed into the
            ' validator.
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Natural gas").RealEscalationRate = okay_recalcrates.Item2
            If okay_recalcrates.Item1 Then ReCalcAllRates()
            Finally
                AddHandler txtlFuelEscalationNatGas.Leave, AddressOf TxtlFuelEscalationNatGas_Leave
            End Try

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the natural-gas source-to-site ratio using the same detach, validate and reattach
    ''' steps.
    ''' </summary>
    Private Sub TxtEFNatGasSiteRatio_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Validate/update variable
            If _Economics Is Nothing Then Return
            RemoveHandler txtEFNatGasSiteRatio.Leave, AddressOf TxtEFNatGasSiteRatio_Leave
            Try
            Dim okay_recalcrates As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtEFNatGasSiteRatio, "Source to site ratio", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Natural gas").SourceToSiteRatio = okay_recalcrates.Item2
            If okay_recalcrates.Item1 Then ReCalcAllRates()
            Finally
                AddHandler txtEFNatGasSiteRatio.Leave, AddressOf TxtEFNatGasSiteRatio_Leave
            End Try

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the natural-gas CO2e factor using the same detach, validate and reattach steps.
    ''' </summary>
    Private Sub TxtEFNatGasCO2eFactor_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Validate/update variable
            If _Economics Is Nothing Then Return
            RemoveHandler txtEFNatGasCO2eFactor.Leave, AddressOf TxtEFNatGasCO2eFactor_Leave
            Try
            Dim okay_recalcrates As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtEFNatGasCO2eFactor, "CO2e factor", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Natural gas").CO2eFactor = okay_recalcrates.Item2
            If okay_recalcrates.Item1 Then ReCalcAllRates()
            Finally
                AddHandler txtEFNatGasCO2eFactor.Leave, AddressOf TxtEFNatGasCO2eFactor_Leave
            End Try

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Oil counterpart of TpNatGasRateChanged. It also needs AddHandler because it has no Handles
    ''' clause.
    ''' </summary>
    Private Sub TpOilRateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Enable/disable custom rate textbox
            If rbUserSpecifiedRateOil.Checked Then
                txtMarginalRateOil.Enabled = True
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Oil").MarginalRateType = MarginalRateTypes.UserDefined
            Else
                If rbNationalAverageRatesOil.Checked Then
                    CaseFuel.GetFuel(_BEoptCase.Fuels, "Oil").MarginalRateType = MarginalRateTypes.National_Default
                Else
                    CaseFuel.GetFuel(_BEoptCase.Fuels, "Oil").MarginalRateType = MarginalRateTypes.State_Or_Utility_Average
                End If

                ' Here ReCalcAllRates runs only in the non-user branch. Choosing user-specified
                ' only enables the box, and the recalculation then comes from
                ' TxtMarginalRateOil_Leave once it validates.
                ReCalcAllRates()

                ' The box is disabled after recalculation, whereas the natural-gas handler
                ' disables it before recalculating.
                txtMarginalRateOil.Enabled = False
            End If

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Oil marginal rate Leave handler. It stores into the fuel looked up by the name "Oil".
    ''' </summary>
    Private Sub TxtMarginalRateOil_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Validate/update variable
            If _Economics Is Nothing Then Return
            RemoveHandler txtMarginalRateOil.Leave, AddressOf TxtMarginalRateOil_Leave
            Try
            Dim okay_recalcrates As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtMarginalRateOil, "Marginal rate", True, False)
            ' The lookup name must match the fuel's name in _BEoptCase.Fuels exactly, because it
            ' is the only link between this box and the fuel.
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Oil").MarginalRate = okay_recalcrates.Item2
            If okay_recalcrates.Item1 Then ReCalcAllRates()
            Finally
                AddHandler txtMarginalRateOil.Leave, AddressOf TxtMarginalRateOil_Leave
            End Try

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the oil source-to-site ratio using the same detach, validate and reattach steps.
    ''' </summary>
    Private Sub TxtEFOilSiteRatio_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Validate/update variable
            If _Economics Is Nothing Then Return
            RemoveHandler txtEFOilSiteRatio.Leave, AddressOf TxtEFOilSiteRatio_Leave
            Try
            Dim okay_recalcrates As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtEFOilSiteRatio, "Source to site ratio", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Oil").SourceToSiteRatio = okay_recalcrates.Item2
            If okay_recalcrates.Item1 Then ReCalcAllRates()
            Finally
                AddHandler txtEFOilSiteRatio.Leave, AddressOf TxtEFOilSiteRatio_Leave
            End Try

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the oil CO2e factor using the same detach, validate and reattach steps.
    ''' </summary>
    Private Sub TxtEFOilCO2eFactor_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Validate/update variable
            If _Economics Is Nothing Then Return
            RemoveHandler txtEFOilCO2eFactor.Leave, AddressOf TxtEFOilCO2eFactor_Leave
            Try
            Dim okay_recalcrates As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtEFOilCO2eFactor, "CO2e factor", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Oil").CO2eFactor = okay_recalcrates.Item2
            If okay_recalcrates.Item1 Then ReCalcAllRates()
            Finally
                AddHandler txtEFOilCO2eFactor.Leave, AddressOf TxtEFOilCO2eFactor_Leave
            End Try

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Oil escalation rate. Like natural gas, it passes the current RealEscalationRate into
    ''' ValidatePercentInput.
    ''' </summary>
    Private Sub TxtlFuelEscalationOil_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Validate/update variable
            If _Economics Is Nothing Then Return
            RemoveHandler txtlFuelEscalationOil.Leave, AddressOf TxtlFuelEscalationOil_Leave
            Try
            ' The three False flags match those in the natural-gas and propane escalation calls,
            ' so all fuels validate escalation the same way.
            Dim okay_recalcrates As Tuple(Of Boolean, Single) = CommonMethods.ValidatePercentInput(CaseFuel.GetFuel(_BEoptCase.Fuels, "Oil").RealEscalationRate, txtlFuelEscalationOil, "Escalation rate", False, False, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Oil").RealEscalationRate = okay_recalcrates.Item2
            If okay_recalcrates.Item1 Then ReCalcAllRates()
            Finally
                AddHandler txtlFuelEscalationOil.Leave, AddressOf TxtlFuelEscalationOil_Leave
            End Try

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Propane counterpart of the rate-type handlers. Like oil, it recalculates only for the
    ''' national or state/utility choices.
    ''' </summary>
    Private Sub TpPropaneRateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Enable/disable custom rate textbox
            If rbUserSpecifiedRatePropane.Checked Then
                txtMarginalRatePropane.Enabled = True
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Propane").MarginalRateType = MarginalRateTypes.UserDefined
            Else
                If rbNationalAverageRatesPropane.Checked Then
                    CaseFuel.GetFuel(_BEoptCase.Fuels, "Propane").MarginalRateType = MarginalRateTypes.National_Default
                Else
                    CaseFuel.GetFuel(_BEoptCase.Fuels, "Propane").MarginalRateType = MarginalRateTypes.State_Or_Utility_Average
                End If
                ' The MarginalRateType is set before ReCalcAllRates runs, so the recalculation
                ' uses the newly selected rate type.
                ReCalcAllRates()
                txtMarginalRatePropane.Enabled = False
            End If

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the propane marginal rate. The propane handlers include no monthly fixed-charge
    ''' handler, unlike natural gas.
    ''' </summary>
    Private Sub TxtMarginalRatePropane_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Validate/update variable
            If _Economics Is Nothing Then Return
            RemoveHandler txtMarginalRatePropane.Leave, AddressOf TxtMarginalRatePropane_Leave
            Try
            Dim okay_recalcrates As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtMarginalRatePropane, "Marginal rate", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Propane").MarginalRate = okay_recalcrates.Item2
            If okay_recalcrates.Item1 Then ReCalcAllRates()
            Finally
                AddHandler txtMarginalRatePropane.Leave, AddressOf TxtMarginalRatePropane_Leave
            End Try

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the propane escalation rate through the percent validator, using the current fuel
    ''' value as its first argument.
    ''' </summary>
    Private Sub TxtlFuelEscalationPropane_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Validate/update variable
            If _Economics Is Nothing Then Return
            RemoveHandler txtlFuelEscalationPropane.Leave, AddressOf TxtlFuelEscalationPropane_Leave
            Try
            Dim okay_recalcrates As Tuple(Of Boolean, Single) = CommonMethods.ValidatePercentInput(CaseFuel.GetFuel(_BEoptCase.Fuels, "Propane").RealEscalationRate, txtlFuelEscalationPropane, "Escalation rate", False, False, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Propane").RealEscalationRate = okay_recalcrates.Item2
            If okay_recalcrates.Item1 Then ReCalcAllRates()
            Finally
                AddHandler txtlFuelEscalationPropane.Leave, AddressOf TxtlFuelEscalationPropane_Leave
            End Try

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the propane source-to-site ratio using the same detach, validate and reattach steps.
    ''' </summary>
    Private Sub TxtEFPropaneSiteRatio_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Validate/update variable
            If _Economics Is Nothing Then Return
            RemoveHandler txtEFPropaneSiteRatio.Leave, AddressOf TxtEFPropaneSiteRatio_Leave
            Try
            Dim okay_recalcrates As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtEFPropaneSiteRatio, "Source to site ratio", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Propane").SourceToSiteRatio = okay_recalcrates.Item2
            If okay_recalcrates.Item1 Then ReCalcAllRates()
            Finally
                AddHandler txtEFPropaneSiteRatio.Leave, AddressOf TxtEFPropaneSiteRatio_Leave
            End Try

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the propane CO2e factor using the same detach, validate and reattach steps.
    ''' </summary>
    Private Sub TxtEFPropaneCO2eFactor_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Validate/update variable
            If _Economics Is Nothing Then Return
            RemoveHandler txtEFPropaneCO2eFactor.Leave, AddressOf TxtEFPropaneCO2eFactor_Leave
            Try
            Dim okay_recalcrates As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtEFPropaneCO2eFactor, "CO2e factor", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Propane").CO2eFactor = okay_recalcrates.Item2
            If okay_recalcrates.Item1 Then ReCalcAllRates()
            Finally
                AddHandler txtEFPropaneCO2eFactor.Leave, AddressOf TxtEFPropaneCO2eFactor_Leave
            End Try

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
#End Region

#Region "Building info"
    ''' <summary>
    ''' Building fields are copied verbatim on Leave with no validation or recalculation, so empty
    ''' or whitespace text is stored as is.
    ''' </summary>
    Private Sub TxtBldgName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBldgName.Leave
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' Nothing is checked for null here, so _BEoptCase must already be assigned when focus
            ' leaves the box.
            _BEoptCase.BuildingName = txtBldgName.Text

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the street text into _BEoptCase unchanged.
    ''' </summary>
    Private Sub TxtBldgStreet_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBldgStreet.Leave
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            _BEoptCase.BuildingStreet = txtBldgStreet.Text

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the city text into _BEoptCase unchanged.
    ''' </summary>
    Private Sub TxtBldgCity_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBldgCity.Leave
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            _BEoptCase.BuildingCity = txtBldgCity.Text

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the state as free text. It is not matched against any state list, and it does not
    ''' affect the fuel rates here.
    ''' </summary>
    Private Sub TxtBldgState_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBldgState.Leave
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            _BEoptCase.BuildingState = txtBldgState.Text

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the ZIP as a string, so leading zeros and non-numeric entries are kept as typed.
    ''' </summary>
    Private Sub TxtBldgZip_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBldgZip.Leave
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            _BEoptCase.BuildingZip = txtBldgZip.Text

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the country text into _BEoptCase unchanged.
    ''' </summary>
    Private Sub TxtBldgCountry_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBldgCountry.Leave
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            _BEoptCase.BuildingCountry = txtBldgCountry.Text

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Notes are copied as a single string, including any line breaks the text box allows.
    ''' </summary>
    Private Sub TxtBldgNotes_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBldgNotes.Leave
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            _BEoptCase.BuildingNotes = txtBldgNotes.Text

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' Takes no parameters, so a handler for a custom-rate update receives no sender or event data.
    ''' </summary>
    Public Delegate Sub CustomRateUpdatedEventHandler()
    ''' <summary>
    ''' Follows the standard sender and EventArgs signature, as does the delegate declared below it.
    ''' </summary>
    Public Delegate Sub EPWdownloadedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub ProjInfoVisibilityChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

End Class
