' Code-behind for the site control's utility-rate settings. It turns radio-button, combo and
' text-box input into fields of the case's "Electricity" fuel, then calls ReCalcAllRates and
' ToggleUtilityRateControls so the displayed rates and enabled panels match. Custom rates are JSON
' files in a CustomRates folder under the temporary input directory. They are added, edited and
' deleted through the CustomRateEditor dialog, and each change raises CustomRateUpdated.
' PopulateCustomRatesCombo and CmbCustomRate_SelectedIndexChanged keep the combo's text and the
' case's CustomRateFilename in step, as a name without and with ".json".
Imports System.IO
Imports MELTEBEX.BEopt.ObjLibCS
Imports System.Linq
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.ObjLibVB.VBCommonRoutines
Imports MELTEBEX.BEopt.UICS


Partial Public Class SiteControl
    Inherits UserControl

    Private Sub TxtPVConnectionFee_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' Before economics data is loaded there is nothing to save, so the event is ignored.
            If _Economics Is Nothing Then Exit Sub

            ' The Leave handler is detached while the value is validated and stored, so a second
            ' Leave on this box cannot run the handler again before the first run ends. It is
            ' attached again afterwards.
            RemoveHandler txtPVConnectionFee.Leave, AddressOf TxtPVConnectionFee_Leave

            ' The unit combo picks which of the two fee fields is used, and the unused one is set
            ' to -1. For example, typing 5 with "$" selected stores PVConnectionFee = 5 and
            ' PVConnectionFeePerkW = -1, while the other unit stores the reverse.
            If cmbPVConnectionFee.Text = "$" Then
                Dim tmp As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtPVConnectionFee, "PV monthly grid connection fee", True, False)
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").PVConnectionFee = tmp.Item2
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").PVConnectionFeePerkW = -1
            Else
                Dim tmp As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtPVConnectionFee, "PV monthly grid connection fee", True, False)
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").PVConnectionFee = -1
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").PVConnectionFeePerkW = tmp.Item2
            End If

            AddHandler txtPVConnectionFee.Leave, AddressOf TxtPVConnectionFee_Leave
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtEFElectricitySiteRatio_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Exit Sub

            RemoveHandler txtEFElectricitySiteRatio.Leave, AddressOf TxtEFElectricitySiteRatio_Leave

            ' The parsed value is stored whatever the first tuple item is. Rates are recalculated
            ' only when that item is True.
            Dim tmp As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtEFElectricitySiteRatio, "Source to site ratio", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").SourceToSiteRatio = tmp.Item2
            If tmp.Item1 Then ReCalcAllRates()

            AddHandler txtEFElectricitySiteRatio.Leave, AddressOf TxtEFElectricitySiteRatio_Leave
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtEFElectricityCO2eFactor_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Exit Sub

            RemoveHandler txtEFElectricityCO2eFactor.Leave, AddressOf TxtEFElectricityCO2eFactor_Leave

            ' Same pattern as the source-to-site ratio: store the parsed factor, then recalculate
            ' only if the first tuple item is True.
            Dim tmp As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtEFElectricityCO2eFactor, "CO2e factor", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CO2eFactor = tmp.Item2
            If tmp.Item1 Then ReCalcAllRates()

            AddHandler txtEFElectricityCO2eFactor.Leave, AddressOf TxtEFElectricityCO2eFactor_Leave
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Derives every control's visible or enabled state from the stored MarginalRateType alone, so
    ''' it can run after any change to the rate type or sellback type. ComplexOpenEI and ComplexUser
    ''' both count as complex. Within the complex panel, the OpenEI controls and the custom-rate
    ''' controls are each enabled only for their own type.
    ''' </summary>
    Private Sub ToggleUtilityRateControls()
        Dim utilityrateType As MarginalRateTypes = CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MarginalRateType
        Dim complexChecked As Boolean = (utilityrateType = MarginalRateTypes.ComplexOpenEI Or utilityrateType = MarginalRateTypes.ComplexUser)
        pnlUtilityRateComplex.Visible = complexChecked
        pnlUtilityRateSimple.Visible = Not complexChecked
        rbUtilityRateComplex.Checked = complexChecked
        rbUtilityRateSimple.Checked = Not complexChecked

        cmbOpenEIutilityRate.Enabled = (utilityrateType = MarginalRateTypes.ComplexOpenEI)
        btnLookupZip.Enabled = (utilityrateType = MarginalRateTypes.ComplexOpenEI)
        btnCopyOpenEIRate.Enabled = (utilityrateType = MarginalRateTypes.ComplexOpenEI)
        btnViewOpenEIUtilityRate.Enabled = (utilityrateType = MarginalRateTypes.ComplexOpenEI)

        cmbCustomRate.Enabled = (utilityrateType = MarginalRateTypes.ComplexUser)
        btnAddCustomRate.Enabled = (utilityrateType = MarginalRateTypes.ComplexUser)
        btnDeleteCustomRate.Enabled = (utilityrateType = MarginalRateTypes.ComplexUser)
        btnEditCustomRate.Enabled = (utilityrateType = MarginalRateTypes.ComplexUser)

        ' With a complex rate and retail-cost sellback, the sellback rate box and label are
        ' hidden. Any other combination shows them, though they may be disabled elsewhere.
        If ((utilityrateType = MarginalRateTypes.ComplexOpenEI Or utilityrateType = MarginalRateTypes.ComplexUser) And rbSellbackRetailCostElectricity.Checked) Then
            txtSellbackRateElectricity.Visible = False
            lblSellbackRateElectricity.Visible = False
        Else
            txtSellbackRateElectricity.Visible = True
            lblSellbackRateElectricity.Visible = True
        End If
    End Sub

    Private Sub TpUtilityRateTypeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' Switching to complex defaults to the OpenEI rate. Switching to simple defaults to
            ' the user-entered constant rate.
            If rbUtilityRateComplex.Checked Then
                rbComplexOpenEIRateElec.Checked = True
            Else
                rbSimpleUserRateElec.Checked = True
                ' With a constant sellback type under a simple rate, the sellback rate follows the
                ' marginal rate. It is copied over and rates are recalculated.
                If CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").SellbackRateType = SellbackRateTypes.Constant Then
                    CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").SellbackRate = CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MarginalRate
                    ReCalcAllRates()
                End If
            End If

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TpElectricityRateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'UnRegister Other Radio Buttons
            Dim searchInputList As List(Of RadioButton) = New List(Of RadioButton) From {rbComplexOpenEIRateElec, rbComplexUserRateElec, rbSimpleNationalRateElec, rbSimpleStateRateElec, rbSimpleUserRateElec}
            Dim delegateCheckedRadioButton As RadioButton = CType(sender, RadioButton)
            ' The handler runs both for the button being unchecked and the one being checked. Only
            ' the newly checked button's run does any work.
            If Not delegateCheckedRadioButton.Checked Then Exit Sub

            For Each radioButton As RadioButton In searchInputList
                If Not radioButton.Equals(delegateCheckedRadioButton) Then
                    radioButton.Checked = False
                End If
            Next

            'Take care of Low Level Code
            If rbComplexOpenEIRateElec.Checked Then
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MarginalRateType = MarginalRateTypes.ComplexOpenEI
                ToggleUtilityRateControls()
            Else
                If rbComplexUserRateElec.Checked Then
                    CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MarginalRateType = MarginalRateTypes.ComplexUser
                    ToggleUtilityRateControls()
                Else
                    If rbSimpleUserRateElec.Checked Then
                        txtMarginalRateElectricity.Enabled = True
                        CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MarginalRateType = MarginalRateTypes.Simple_Constant_
                    Else
                        If rbSimpleNationalRateElec.Checked = True Then
                            CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MarginalRateType = MarginalRateTypes.Simple_National
                        Else
                            'Must be SimIRRate Electricity State Rate
                            CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MarginalRateType = MarginalRateTypes.Simple_State
                        End If
                        ' National and state rates come from data, not from the text box, so the
                        ' box is disabled for both.
                        txtMarginalRateElectricity.Enabled = False
                    End If

                    ReCalcAllRates()
                    ToggleUtilityRateControls()

                End If
            End If

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TpElectricitySellbackChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' The user-specified sellback option maps to the TOU sellback type and enables the
            ' sellback rate box.
            If rbSellbackUserSpecifiedElectricity.Checked Then
                txtSellbackRateElectricity.Enabled = True
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").SellbackRateType = SellbackRateTypes.TOU
            Else
                ' Under a simple marginal rate, constant sellback copies the current marginal rate
                ' as the sellback rate. Under complex rates the stored sellback rate is left
                ' unchanged.
                If CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MarginalRateType <> MarginalRateTypes.ComplexUser AndAlso CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MarginalRateType <> MarginalRateTypes.ComplexOpenEI Then
                    CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").SellbackRate = CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MarginalRate
                End If
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").SellbackRateType = SellbackRateTypes.Constant
                ReCalcAllRates()
                txtSellbackRateElectricity.Enabled = False
            End If

            ' Runs for both branches so the sellback box's visibility reflects the new sellback
            ' choice.
            ToggleUtilityRateControls()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub RbPVProductionTypeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' Feed-in tariff and net metering are exclusive. Each shows its own panel and sets
            ' PVProductionType to match.
            If rbFeedInTariff.Checked Then
                pnlFeedInTariff.Visible = True
                pnlNetMetering.Visible = False
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").PVProductionType = PVProductionTypes.FeedInTariff
            Else
                pnlFeedInTariff.Visible = False
                pnlNetMetering.Visible = True
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").PVProductionType = PVProductionTypes.NetMetering
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub RbEFCO2eTypeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' A constant CO2e factor uses the text box. The time-series option uses the file combo
            ' instead, and the unused input is disabled.
            If rbEFElectricityCO2eFactor.Checked Then
                lblEFElectricityCO2eFactorUnits.Enabled = True
                txtEFElectricityCO2eFactor.Enabled = True
                cmbEFElectricityCO2eFile.Enabled = False
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CO2eType = CO2eTypes.Constant
            Else
                lblEFElectricityCO2eFactorUnits.Enabled = False
                txtEFElectricityCO2eFactor.Enabled = False
                cmbEFElectricityCO2eFile.Enabled = True
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CO2eType = CO2eTypes.TimeSeries
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub BtnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddCustomRate.Click
        ' These four statements run before the Try, so an exception from them is not passed to
        ' ErrorDisplayForm here. The new name is built from the current rate's file name and
        ' checked against the existing rate names.
        Dim customRatesDirectory As String = IO.Path.Combine(MELTEBEX.BEopt.BEoptCommon.ApplicationInfo.GetTempInputDir(""), MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.DataDirectory, "CustomRates")
        Dim rateNames As IList(Of String) = GetRateNames()
        Dim rateName As String = CommonMethods.GetNewName(IO.Path.GetFileNameWithoutExtension(CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename), rateNames)
        Dim filePath As String = IO.Path.Combine(customRatesDirectory, rateName & ".json")
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            'Copy current rate into temporary custom rates directory
            CommonMethods.FileCopy(IO.Path.Combine(customRatesDirectory, CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename), filePath, True, 0, 1000, Nothing, False)
            Dim myRate As New OpenEIUtilityRate(filePath)
            myRate.Rate.items(0).label = Guid.NewGuid().ToString()
            myRate.Rate.items(0).name = rateName
            Using f As New UICS.CustomRateEditor(myRate, rateNames, Font, False, False, False, False)
            ' The copied file is removed once the rate is loaded and the editor is created. If the
            ' dialog is cancelled, nothing is left on disk.
            CommonMethods.FileDeleteIfExists(filePath, 0, 1000, Nothing)
            If f.ShowDialog() = DialogResult.OK Then
                ' The file is written under whatever name the rate carries after editing, which
                ' may differ from rateName.
                Dim rateFilename As String = myRate.Rate.items(0).name & ".json"
                myRate.WriteToFile(IO.Path.Combine(customRatesDirectory, rateFilename))
                ' A case that already has output keeps its rate file name. The new rate is only
                ' saved to disk and listed.
                If Not _BEoptCase.HasOutput Then
                    CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename = rateFilename
                End If
                RaiseEvent CustomRateUpdated()
            End If
            End Using
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
            ' Removes the copied file if any step after the copy failed, so a half-made rate is
            ' not left in the list.
            CommonMethods.FileDeleteIfExists(filePath, 0, 1000, Nothing)
        End Try
    End Sub

    Private Sub BtnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditCustomRate.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' isSample and hasOutput are passed to the editor. hasOutput is True when any project
            ' case with output, this one included, uses the same rate file name.
            Dim isSample As Boolean = False
            Dim hasOutput As Boolean = False
            If IsSampleCustomUtilityRate(CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename) Then
                isSample = True
            End If
            For Each c As BEoptCase In BEoptProject.Cases
                If c.HasOutput Then
                    If CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename = CaseFuel.GetFuel(c.Fuels, "Electricity").CustomRateFilename Then
                        hasOutput = True
                        Exit For
                    End If
                End If
            Next
            Dim customRatesDirectory As String = IO.Path.Combine(MELTEBEX.BEopt.BEoptCommon.ApplicationInfo.GetTempInputDir(""), MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.DataDirectory, "CustomRates")
            Dim rate As New OpenEIUtilityRate(IO.Path.Combine(customRatesDirectory, CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename))
            ' An empty name list is passed, unlike BtnAdd_Click, which passes the existing rate
            ' names.
            Using f As New UICS.CustomRateEditor(rate, New List(Of String), Font, isSample, hasOutput, False, False)
            If f.ShowDialog() = DialogResult.OK Then
                ' The old file is deleted before the new one is written. If the name is unchanged,
                ' both paths are the same, and deleting afterwards would remove the rate just
                ' saved.
                CommonMethods.FileDeleteIfExists(IO.Path.Combine(customRatesDirectory, CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename), 0, 1000, Nothing)
                Dim rateFilename As String = rate.Rate.items(0).name & ".json"
                rate.WriteToFile(IO.Path.Combine(customRatesDirectory, rateFilename))
                ' Points the case at the possibly renamed file.
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename = rateFilename
                RaiseEvent CustomRateUpdated()
            End If
            End Using
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub BtnDeleteCustomRate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteCustomRate.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' The path is computed before the checks, but the file is deleted only after the
            ' sample check, the check for cases with output and the user's confirmation have all
            ' passed.
            Dim path As String = System.IO.Path.Combine(System.IO.Path.Combine(MELTEBEX.BEopt.BEoptCommon.ApplicationInfo.GetTempInputDir(""), MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.DataDirectory, "CustomRates"), CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename)
            ' A rate counts as a sample when a file with the same name exists in the installed
            ' OpenEI rates folder. Such rates are refused.
            If IsSampleCustomUtilityRate(CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename) Then
                MessageBox.Show("Sample rates cannot be deleted.", "Delete Custom Rate", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                For Each c As BEoptCase In BEoptProject.Cases
                    If c.HasOutput Then
                        If CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename = CaseFuel.GetFuel(c.Fuels, "Electricity").CustomRateFilename Then
                            MessageBox.Show("This rate is being used by a case with output and cannot be deleted.", "Delete Custom Rate", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    End If
                Next
            End If
            If Windows.Forms.MessageBox.Show("Are you sure you want to delete this utility rate?", "Delete Custom Rate", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then Exit Sub
            CommonMethods.FileDeleteIfExists(path, 0, 1000, Nothing)
            ' Listeners are told so they can refresh the rate list after the file is removed.
            RaiseEvent CustomRateUpdated()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the combo from the JSON files on disk, then picks a selection in priority order.
    ''' First is the case's own rate, if its file exists and is listed. Next is an entry containing
    ''' "Sample Tiered Rate". Last is the first entry.
    ''' </summary>
    Public Sub PopulateCustomRatesCombo()
        Dim customRatesDirectory As String = IO.Path.Combine(ApplicationInfo.GetTempInputDir(""), MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.DataDirectory, "CustomRates")
        cmbCustomRate.Items.Clear()
        For Each r As String In GetRateNames()
            cmbCustomRate.Items.Add(r)
        Next
        If CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename IsNot Nothing Then
            Dim rateFile As String = IO.Path.Combine(customRatesDirectory, CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename)
            If File.Exists(rateFile) Then
                Dim rateName As String = Path.GetFileNameWithoutExtension(rateFile)
                If cmbCustomRate.Items.Contains(rateName) Then
                    ' Setting SelectedItem raises SelectedIndexChanged, whose handler writes the
                    ' selected name plus ".json" back to the case. A fallback selection therefore
                    ' also changes the case's CustomRateFilename.
                    cmbCustomRate.SelectedItem = rateName
                End If
            End If
        End If
        If cmbCustomRate.SelectedItem Is Nothing Then
            ' The loop does not stop at the first match, so if several entries contain the sample
            ' text, the last one listed is selected.
            For Each r As String In cmbCustomRate.Items
                If r.Contains("Sample Tiered Rate") Then
                    cmbCustomRate.SelectedItem = r
                End If
            Next
        End If
        If cmbCustomRate.SelectedItem Is Nothing AndAlso cmbCustomRate.Items.Count > 0 Then cmbCustomRate.SelectedIndex = 0
        ' Edit and delete are enabled only when at least one rate file exists.
        btnDeleteCustomRate.Enabled = (cmbCustomRate.Items.Count > 0)
        btnEditCustomRate.Enabled = (cmbCustomRate.Items.Count > 0)
        cmbCustomRate.SetDropDownWidth()
        _tooltip.SetToolTip(cmbCustomRate, cmbCustomRate.Text)

    End Sub
    ''' <summary>
    ''' Returns file names without extension for every "*.json" in the temp CustomRates folder, in
    ''' the order Directory.GetFiles returns them. If the folder is missing, Directory.GetFiles
    ''' throws.
    ''' </summary>
    Private Function GetRateNames() As IList(Of String)
        Dim customRatesDirectory As String = IO.Path.Combine(ApplicationInfo.GetTempInputDir(""), MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.DataDirectory, "CustomRates")
        Dim customRates As String() = System.IO.Directory.GetFiles(customRatesDirectory, "*.json")
        Dim rateNames As IList(Of String) = New List(Of String)
        For Each rateFilename As String In customRates
            rateNames.Add(IO.Path.GetFileNameWithoutExtension(rateFilename))
        Next
        Return rateNames
    End Function

    Private Sub CmbCustomRate_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCustomRate.SelectedIndexChanged
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' Inverse of GetRateNames: the combo text "My Rate" is stored as "My Rate.json".
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename = cmbCustomRate.Text & ".json"
            _tooltip.SetToolTip(cmbCustomRate, cmbCustomRate.Text)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the file name part of each path is compared, case-insensitively through ToUpper. For
    ''' example, "C:\x\Sample.JSON" matches an installed "sample.json". The installed OpenEI rates
    ''' folder is searched, not the temp CustomRates folder.
    ''' </summary>
    Private Function IsSampleCustomUtilityRate(ByVal filename As String) As Boolean
        For Each utilityRate As String In System.IO.Directory.GetFiles(System.IO.Path.Combine(MELTEBEX.BEopt.BEoptCommon.ApplicationInfo.StartupPath, MELTEBEX.BEopt.BEoptCommon.Properties.Settings.Default.OpenEIRatesDirectory), "*.json")
            If IO.Path.GetFileName(utilityRate).ToUpper = IO.Path.GetFileName(filename).ToUpper Then Return True
        Next
        Return False
    End Function

End Class
