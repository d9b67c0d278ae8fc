' Event handlers on the site control copy values typed into the economics, utility-rate and
' feed-in fields into the case's _Economics object and its "Electricity" and "Natural gas"
' CaseFuel records, and open dialogs and an external viewer for weather files and OpenEI rates.
' Most Leave handlers follow the same order: log the event, exit if _Economics is Nothing, detach
' themselves, validate through CommonMethods, store the result, then reformat the box or call
' ReCalcAllRates, and reattach. The timer tmrCalcValues waits for typing to stop: TextChanged
' restarts it, and Tick validates whichever of four rate boxes has focus. The weather and OpenEI
' buttons read their file names from _BEoptCase.
Imports NLog
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.ObjLibCS
Imports MELTEBEX.BEopt.UICS
Imports System.IO
Imports System.ComponentModel
Imports System.Globalization


Partial Public Class SiteControl
    Inherits UserControl



#Region "Site Form Data"

    ''' <summary>
    ''' Stores a down payment fraction in _Economics. The handler unhooks itself while validating,
    ''' so a second Leave raised during validation does not re-enter it.
    ''' </summary>
    Private Sub TxtDownPayment_Leave(sender As Object, e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Exit Sub
            RemoveHandler txtDownPayment.Leave, AddressOf TxtDownPayment_Leave

            ' The current DownPayment goes in as the first argument. Item2 is written back whether
            ' or not Item1 reports success; only the redisplay depends on Item1.
            Dim val As Tuple(Of Boolean, Single) = CommonMethods.ValidatePercentInput(_Economics.DownPayment, txtDownPayment, "Down payment", True, False, True)
            _Economics.DownPayment = val.Item2
            If val.Item1 Then
                ' The "P" format multiplies by 100. A stored 0.2 shows as 20 with the percent
                ' symbol, with the decimals and spacing set by _nfi1.
                txtDownPayment.Text = _Economics.DownPayment.ToString("P", _nfi1).Trim
            End If

            AddHandler txtDownPayment.Leave, AddressOf TxtDownPayment_Leave
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtEfficiencyLaborCostMultiplier_Leave(sender As Object, e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Exit Sub
            RemoveHandler txtEfficiencyLaborCostMultiplier.Leave, AddressOf TxtEfficiencyLaborCostMultiplier_Leave

            ' Unlike the percent fields, this takes only the text box and label. Item2 is assigned
            ' unconditionally and Item1 only decides the reformat with _nfi3.
            Dim val As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtEfficiencyLaborCostMultiplier, "Efficiency labor cost multiplier", True, False)
            _Economics.EfficiencyLaborCostMultiplier = val.Item2
            If val.Item1 Then
                txtEfficiencyLaborCostMultiplier.Text = _Economics.EfficiencyLaborCostMultiplier.ToString("N", _nfi3).Trim
            End If
            AddHandler txtEfficiencyLaborCostMultiplier.Leave, AddressOf TxtEfficiencyLaborCostMultiplier_Leave
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    Private Sub TxtPVLaborCostMultiplier_Leave(sender As Object, e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Exit Sub
            RemoveHandler txtPVLaborCostMultiplier.Leave, AddressOf TxtPVLaborCostMultiplier_Leave

            ' Follows the same steps as the efficiency multiplier, but writes
            ' PVLaborCostMultiplier.
            Dim val As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtPVLaborCostMultiplier, "PV labor cost multiplier", True, False)
            _Economics.PVLaborCostMultiplier = val.Item2
            If val.Item1 Then
                txtPVLaborCostMultiplier.Text = _Economics.PVLaborCostMultiplier.ToString("N", _nfi3).Trim
            End If
            AddHandler txtPVLaborCostMultiplier.Leave, AddressOf TxtPVLaborCostMultiplier_Leave
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtProjectPeriod_Leave(sender As Object, e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Exit Sub
            RemoveHandler txtProjectPeriod.Leave, AddressOf TxtProjectPeriod_Leave

            ' Here AnalysisPd changes only when Item1 is true, so an entry the validator rejects
            ' leaves the previous period in place. The box is not reformatted.
            Dim val As Tuple(Of Boolean, Short) = CommonMethods.ValidateTextInputShort(txtProjectPeriod, "Project period", False, True)
            If val.Item1 Then
                _Economics.AnalysisPd = val.Item2
            End If
            AddHandler txtProjectPeriod.Leave, AddressOf TxtProjectPeriod_Leave
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub BtnVisualizeWeather_Click(sender As Object, e As EventArgs) Handles btnVisualizeWeather.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' Starts the configured viewer executable from the application folder with the case's
            ' weather file. UseShellExecute is False, so FileName must be the full path of the
            ' executable, which is why it is combined with StartupPath.
            Dim psi As New ProcessStartInfo
            With psi
                .WorkingDirectory = Application.StartupPath
                .UseShellExecute = False
                .FileName = Path.Combine(Application.StartupPath, BEoptCommon.Properties.Settings.Default.DViewExe)
                Dim args As String = "/i 0 "
                ' The weather file name is wrapped in quotes so that a path containing spaces
                ' reaches the viewer as one argument after the fixed "/i 0 " prefix.
                args += """" + _BEoptCase.WeatherFileName + """"
                .Arguments = args
            End With
            Process.Start(psi)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub BtnDownloadWeatherFile_Click(sender As Object, e As EventArgs) Handles btnDownloadWeatherFile.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' If the EPW directory from settings does not exist, the button does nothing and no
            ' dialog opens.
            If Not Directory.Exists(BEoptCommon.Properties.Settings.Default.EPWdir) Then Exit Sub
            Dim frm As New EPWChooser(Me.Font)
            frm.ShowDialog(Me)
            ' LastDownloadedFiles is read from the EPWChooser type rather than from frm. The list
            ' is refreshed only when at least one file was downloaded.
            If EPWChooser.LastDownloadedFiles IsNot Nothing AndAlso EPWChooser.LastDownloadedFiles.Count > 0 Then
                PopulateWeatherFileList()
                ' A case that already has output keeps its selected weather file; only the list is
                ' refreshed. Otherwise the first downloaded file is selected, and the tooltip
                ' shows its full name.
                If Not _BEoptCase.HasOutput Then
                    cmbEPWLocation.Text = EPWChooser.LastDownloadedFiles(0)
                    _tooltip.SetToolTip(cmbEPWLocation, cmbEPWLocation.Text)
                End If
                RaiseEvent EPWdownloaded(sender, e)
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub BtnLookupZip_Click(sender As Object, e As EventArgs) Handles btnLookupZip.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' The chooser receives the utility rate combo box itself, the HasOutput flag and the
            ' project's rate list. Any change to the selection is left to the dialog.
            Dim frm As New UtilityRateChooser(Me.cmbOpenEIutilityRate, _BEoptCase.HasOutput, Me.Font, BEoptProject.allRates)
            frm.ShowDialog(Me)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub BtnVisualizeUtilityRate_Click(sender As Object, e As EventArgs) Handles btnViewOpenEIUtilityRate.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' The electricity fuel's OpenEI JSON is extracted from the case into the temp folder
            ' first, because OpenEIUtilityRate loads the rate from that file path.
            Dim filename As String = Path.Combine(ApplicationInfo.GetTempPath(""), CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").OpenEIfilename)
            _BEoptCase.ExtractJsonFile(filename)
            Dim currentRate As OpenEIUtilityRate = New OpenEIUtilityRate(filename)
            ' The Using block disposes the editor after the modal dialog closes. The editor gets
            ' an empty list of existing names.
            Using frm As New CustomRateEditor(currentRate, New List(Of String), Me.Font, False, False, True, False)
                frm.ShowDialog()
            End Using
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' When the Click event runs this handler through Handles, AutoSave keeps its default of False.
    ''' The name, paths and extraction are prepared before the Try block.
    ''' </summary>
    Private Sub BtnCopyOpenEIRate_Click(sender As Object, e As EventArgs, Optional ByRef AutoSave As Boolean = False) Handles btnCopyOpenEIRate.Click
        Dim newName As String
        Dim sPrevDir As String = Path.Combine(ApplicationInfo.GetTempInputDir(""), BEoptCommon.Properties.Settings.Default.DataDirectory, "CustomRates")
        Dim existingNames As IList(Of String)
        existingNames = GetRateNames()
        ' The new rate name starts from the OpenEI file's base name and is made distinct from the
        ' names returned by GetRateNames, so the copy does not clash with an existing custom rate.
        newName = CommonMethods.GetNewName(Path.GetFileNameWithoutExtension(CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").OpenEIfilename), existingNames)
        Dim newRateName As String = Path.Combine(sPrevDir, newName & ".json")
        Dim filename As String = Path.Combine(ApplicationInfo.GetTempPath(""), CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").OpenEIfilename)
        _BEoptCase.ExtractJsonFile(filename)

        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ' The extracted JSON is copied into the CustomRates folder under the new name. It is
            ' then loaded, and its first item gets a fresh GUID label and the new name so it is no
            ' longer tied to the source rate.
            CommonMethods.FileCopy(filename, newRateName, True, 0, 1000, Nothing, False)
            Dim newRate As OpenEIUtilityRate = New OpenEIUtilityRate(newRateName)
            newRate.Rate.items(0).label = Guid.NewGuid.ToString
            newRate.Rate.items(0).name = newName
            Dim newRateEditor As New CustomRateEditor(newRate, existingNames, Me.Font, False, False, False, AutoSave)
            ' The copied file is deleted before the editor opens, because the rate is already in
            ' memory. Only an OK result writes it back to disk.
            CommonMethods.FileDeleteIfExists(newRateName, 0, 1000, Nothing)
            If newRateEditor.ShowDialog() = DialogResult.OK Then
                ' The saved file name comes from the rate's name after editing, not from newName.
                ' Renaming in the editor therefore changes the file that is written.
                Dim customRateFilename As String = newRate.Rate.items(0).name & ".json"
                newRate.WriteToFile(Path.Combine(sPrevDir, customRateFilename))
                ' As with weather files, a case with output keeps its current custom rate file.
                ' The event and the radio button still update, so the new rate becomes available.
                If Not _BEoptCase.HasOutput Then
                    CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").CustomRateFilename = customRateFilename
                End If
                RaiseEvent CustomRateUpdated()
                rbComplexUserRateElec.Checked = True
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
            ' On failure the temporary copy is removed again, so no partial rate is left in
            ' CustomRates.
            CommonMethods.FileDeleteIfExists(newRateName, 0, 1000, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The timer is stopped first so each pause in typing triggers one validation. Only the box
    ''' that still has focus is processed; a box that lost focus is handled by its Leave handler
    ''' instead.
    ''' </summary>
    Private Sub TmrCalcValues_Tick(sender As Object, e As EventArgs) Handles tmrCalcValues.Tick
        tmrCalcValues.Stop()
        ' Each branch unhooks that box's Leave handler while validating and stores Item2 in the
        ' matching fuel field. It recalculates all rates only when Item1 reports success. Unlike
        ' the Leave handlers, this path does not check _Economics.
        If txtMarginalRateElectricity.Focused Then
            RemoveHandler txtMarginalRateElectricity.Leave, AddressOf TxtMarginalRateElectricity_Leave
            Dim val As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtMarginalRateElectricity, "Marginal rate", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MarginalRate = val.Item2
            If val.Item1 Then
                ReCalcAllRates()
            End If
            AddHandler txtMarginalRateElectricity.Leave, AddressOf TxtMarginalRateElectricity_Leave
        ElseIf txtFixedRateElectricity.Focused Then
            RemoveHandler txtFixedRateElectricity.Leave, AddressOf TxtFixedRateElectricity_Leave
            Dim val As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtFixedRateElectricity, "Monthly fixed charge", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MonthlyFixedCharge = val.Item2
            If val.Item1 Then
                ReCalcAllRates()
            End If
            AddHandler txtFixedRateElectricity.Leave, AddressOf TxtFixedRateElectricity_Leave
        ElseIf txtMarginalRateNatGas.Focused Then
            RemoveHandler txtMarginalRateNatGas.Leave, AddressOf TxtMarginalRateNatGas_Leave
            Dim val As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtMarginalRateNatGas, "Marginal rate", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Natural gas").MarginalRate = val.Item2
            If val.Item1 Then
                ReCalcAllRates()
            End If
            AddHandler txtMarginalRateNatGas.Leave, AddressOf TxtMarginalRateNatGas_Leave
        ElseIf txtFixedRateNatGas.Focused Then
            RemoveHandler txtFixedRateNatGas.Leave, AddressOf TxtFixedRateNatGas_Leave
            Dim val As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtFixedRateNatGas, "Monthly fixed charge", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Natural gas").MonthlyFixedCharge = val.Item2
            If val.Item1 Then
                ReCalcAllRates()
            End If
            AddHandler txtFixedRateNatGas.Leave, AddressOf TxtFixedRateNatGas_Leave
        End If
    End Sub

    ''' <summary>
    ''' Stopping and restarting the timer on each keystroke pushes the Tick back, so rates are
    ''' recalculated only after typing pauses for the timer's interval.
    ''' </summary>
    Private Sub TxtMarginalRateElectricity_TextChanged(sender As Object, e As EventArgs) Handles txtMarginalRateElectricity.TextChanged
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            tmrCalcValues.Stop()
            tmrCalcValues.Start()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    Private Sub TxtFixedRateElectricity_TextChanged(sender As Object, e As EventArgs) Handles txtFixedRateElectricity.TextChanged
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            tmrCalcValues.Stop()
            tmrCalcValues.Start()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Repeats the Tick branch for this box when focus leaves it. The same edit can therefore be
    ''' validated twice: once on Tick and again on Leave.
    ''' </summary>
    Private Sub TxtMarginalRateElectricity_Leave(sender As Object, e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Exit Sub
            RemoveHandler txtMarginalRateElectricity.Leave, AddressOf TxtMarginalRateElectricity_Leave

            Dim val As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtMarginalRateElectricity, "Marginal rate", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MarginalRate = val.Item2
            If val.Item1 Then
                ReCalcAllRates()
            End If

            AddHandler txtMarginalRateElectricity.Leave, AddressOf TxtMarginalRateElectricity_Leave
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the electricity monthly fixed charge the same way, and recalculates all rates if the
    ''' validator reports success.
    ''' </summary>
    Private Sub TxtFixedRateElectricity_Leave(sender As Object, e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Exit Sub
            RemoveHandler txtFixedRateElectricity.Leave, AddressOf TxtFixedRateElectricity_Leave

            Dim val As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtFixedRateElectricity, "Monthly fixed charge", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").MonthlyFixedCharge = val.Item2
            If val.Item1 Then
                ReCalcAllRates()
            End If

            AddHandler txtFixedRateElectricity.Leave, AddressOf TxtFixedRateElectricity_Leave
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtSellbackRateElectricity_Leave(sender As Object, e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Exit Sub
            RemoveHandler txtSellbackRateElectricity.Leave, AddressOf TxtSellbackRateElectricity_Leave

            ' The sellback rate follows the same steps as the marginal rate and also triggers
            ' ReCalcAllRates on success.
            Dim val As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtSellbackRateElectricity, "Sellback rate", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").SellbackRate = val.Item2
            If val.Item1 Then
                ReCalcAllRates()
            End If

            AddHandler txtSellbackRateElectricity.Leave, AddressOf TxtSellbackRateElectricity_Leave
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtFeedInTariffValue_Leave(sender As Object, e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Exit Sub
            RemoveHandler txtFeedInTariffValue.Leave, AddressOf TxtFeedInTariffValue_Leave

            ' The feed-in tariff hourly value does not trigger ReCalcAllRates. On success it is
            ' only redisplayed with the _nfi5 number format.
            Dim val As Tuple(Of Boolean, Single) = CommonMethods.ValidateTextInputFloat(txtFeedInTariffValue, "Feed-in Tariff Hourly Value", True, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").FeedInTariffHourlyValue = val.Item2
            If val.Item1 Then
                txtFeedInTariffValue.Text = CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").FeedInTariffHourlyValue.ToString("N", _nfi5).Trim
            End If

            AddHandler txtFeedInTariffValue.Leave, AddressOf TxtFeedInTariffValue_Leave
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtFeedInTariffEscalation_Leave(sender As Object, e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Exit Sub
            RemoveHandler txtFeedInTariffEscalation.Leave, AddressOf TxtFeedInTariffEscalation_Leave

            ' The existing escalation rate is passed in as the current value. The flag arguments
            ' differ from those used for the down payment, and the result is redisplayed as a
            ' percentage with _nfi2.
            Dim val As Tuple(Of Boolean, Single) = CommonMethods.ValidatePercentInput(CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").FeedInTariffEscalationRate, txtFeedInTariffEscalation, "Feed-in Tariff Escalation", False, False, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").FeedInTariffEscalationRate = val.Item2
            If val.Item1 Then
                txtFeedInTariffEscalation.Text = CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").FeedInTariffEscalationRate.ToString("P", _nfi2).Trim
            End If

            AddHandler txtFeedInTariffEscalation.Leave, AddressOf TxtFeedInTariffEscalation_Leave
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TxtlFuelEscalationElectricity_Leave(sender As Object, e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Exit Sub
            RemoveHandler txtlFuelEscalationElectricity.Leave, AddressOf TxtlFuelEscalationElectricity_Leave

            ' Unlike the feed-in escalation, a successful electricity escalation entry
            ' recalculates all rates instead of reformatting the box.
            Dim val As Tuple(Of Boolean, Single) = CommonMethods.ValidatePercentInput(CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").RealEscalationRate, txtlFuelEscalationElectricity, "Escalation rate", False, False, False)
            CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").RealEscalationRate = val.Item2
            If val.Item1 Then
                ReCalcAllRates()
            End If
            AddHandler txtlFuelEscalationElectricity.Leave, AddressOf TxtlFuelEscalationElectricity_Leave
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub CmbPVConnectionFee_SelectedIndexChanged(sender As Object, e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            If _Economics Is Nothing Then Exit Sub
            RemoveHandler cmbPVConnectionFee.SelectedIndexChanged, AddressOf CmbPVConnectionFee_SelectedIndexChanged
            ' The amount moves between the flat fee field and the per-kW field, and the field not
            ' in use is set to -1. For example, with PVConnectionFeePerkW 50, choosing "$" gives
            ' PVConnectionFee 50 and PVConnectionFeePerkW -1. The number is carried over
            ' unchanged, not converted.
            If cmbPVConnectionFee.Text = "$" Then
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").PVConnectionFee = CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").PVConnectionFeePerkW
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").PVConnectionFeePerkW = -1
            Else
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").PVConnectionFeePerkW = CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").PVConnectionFee
                CaseFuel.GetFuel(_BEoptCase.Fuels, "Electricity").PVConnectionFee = -1
            End If
            AddHandler cmbPVConnectionFee.SelectedIndexChanged, AddressOf CmbPVConnectionFee_SelectedIndexChanged
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
#End Region

End Class
