' Builds and manages one row of run-dialog controls for a single case: a run checkbox, name and
' type labels, optimization X, Y and stop-at combo boxes, a timeseries-output checkbox and a
' timestep list. The constructor records the case, refreshes its small-parametric flag, then fills
' and selects every control from the case's saved settings through ConfigCtrlLayout. Afterwards,
' toggling the run checkbox enables or disables the row's controls and asks the owning RunDialog
' to refresh its run button. Changing the X metric rebuilds the stop-at list. Rows whose geometry
' has errors are locked unchecked and their name is marked red with an asterisk.
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.CommonEnums
Imports MELTEBEX.BEopt.ObjLibCS

Public Class RunDlgRow

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on RunChkBx_CheckedChanged is wired as soon as the
    ''' field is created, before the constructor body runs.
    ''' </summary>
    Private WithEvents RunChkBx As CheckBox = New CheckBox

    Private ReadOnly _runDlg As RunDialog

    Private ReadOnly _caseNameLbl As New Label

    Private ReadOnly _typeLbl As New Label
    Private ReadOnly _stopAtCmbBox As New BEoptComboBox
    Private ReadOnly _optimizeXCmbBox As New BEoptComboBox
    Private ReadOnly _optimizeYCmbBox As New BEoptComboBox
    Private ReadOnly _timeseriesOutputChkBx As New CheckBox
    Private ReadOnly _timestepCmbBox As New BEoptComboBox
    Private _case As BEoptCase
    Private _caseTabNum As Integer
    Private ReadOnly _analysisMode As AnalysisMode
    ''' <summary>
    ''' Fixed at construction from the case's GeometryErrorID being above zero; later changes to the
    ''' case do not update it.
    ''' </summary>
    Private ReadOnly _hasGeoErrors As Boolean

    ''' <summary>
    ''' Mirrors the run checkbox state onto every other control in the row, then lets the dialog
    ''' recompute its run button. When the case has geometry errors the name label's enabled state
    ''' is left untouched.
    ''' </summary>
    Private Sub RunChkBx_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RunChkBx.CheckedChanged
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            Dim RowChecked As Boolean = CType(sender, CheckBox).Checked
            If Not _hasGeoErrors Then
                _caseNameLbl.Enabled = RowChecked
            End If
            _typeLbl.Enabled = RowChecked
            _stopAtCmbBox.Enabled = RowChecked
            _optimizeXCmbBox.Enabled = RowChecked
            _optimizeYCmbBox.Enabled = RowChecked
            _timeseriesOutputChkBx.Enabled = RowChecked
            _timestepCmbBox.Enabled = RowChecked

            _runDlg.SetRunBtnState()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try

    End Sub
    ''' <summary>
    ''' The timeseries checkbox is offered only for BaseSingle analysis mode or cases flagged as
    ''' small parametric.
    ''' </summary>
    Public Function DViewCheckboxAvailable() As Boolean
        Return ACase.AnalysisMode.Index = AnalysisModeEnum.BaseSingle OrElse ACase.SmallParametric
    End Function
    ''' <summary>
    ''' Order matters: _runDlg and ACase must be set before ConfigCtrlLayout, because setting the
    ''' run checkbox there fires the CheckedChanged handler, which calls back into the dialog. Any
    ''' exception is shown rather than rethrown, so a row can come back only partly configured.
    ''' </summary>
    Public Sub New(ByRef someCase As BEoptCase, ByVal someCaseTabNum As Integer, ByVal dlg As RunDialog)
        Try
            _runDlg = dlg
            ACase = someCase
            CaseTabNum = someCaseTabNum
            _analysisMode = ACase.AnalysisMode
            _hasGeoErrors = ACase.DwgGeo.GeometryErrorID > 0

            ' Refreshed before layout because DViewCheckboxAvailable reads SmallParametric.
            ACase.UpdateSmallParametric()

            ConfigCtrlLayout()
            ' Attached only after layout, so the initial X selection does not trigger a stop-at
            ' rebuild.
            AddHandler _optimizeXCmbBox.SelectedIndexChanged, AddressOf ReconfigStopAtCtrl
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try

    End Sub
    Private Sub ConfigCtrlLayout()
        ' The X metric seeds the stop-at list below, and the Y metric seeds the Y selection.
        Dim xmetric As OutputCostEnergyMetric = OutputCostEnergyMetric.GetMetricFromEnum(ACase.OptimizationXmetric)
        Dim ymetric As OutputCostEnergyMetric = OutputCostEnergyMetric.GetMetricFromEnum(ACase.OptimizationYmetric)
        ' Setting Checked here already runs RunChkBx_CheckedChanged and therefore the dialog's
        ' SetRunBtnState.
        RunChkBx.Checked = True
        RunChkBx.CheckAlign = ContentAlignment.MiddleRight

        _caseNameLbl.TextAlign = ContentAlignment.MiddleLeft
        _caseNameLbl.UseCompatibleTextRendering = True
        _caseNameLbl.Text = ACase.Name
        _caseNameLbl.AutoEllipsis = True
        _caseNameLbl.Margin = New Padding(3)

        _typeLbl.Margin = New Padding(3)
        _typeLbl.TextAlign = ContentAlignment.MiddleCenter
        _typeLbl.Text = ACase.AnalysisMode.Name

        _timeseriesOutputChkBx.Checked = ACase.DViewSelected
        _timeseriesOutputChkBx.CheckAlign = ContentAlignment.MiddleCenter

        _timestepCmbBox.DropDownStyle = ComboBoxStyle.DropDownList
        _timestepCmbBox.Items.Clear()
        _timestepCmbBox.Items.Add("60 min")
        _timestepCmbBox.Items.Add("30 min")
        _timestepCmbBox.Items.Add("20 min")
        _timestepCmbBox.Items.Add("15 min")
        _timestepCmbBox.Items.Add("12 min")
        _timestepCmbBox.Items.Add("10 min")
        _timestepCmbBox.Items.Add("6 min")
        _timestepCmbBox.Items.Add("5 min")
        _timestepCmbBox.Items.Add("4 min")
        _timestepCmbBox.Items.Add("3 min")
        _timestepCmbBox.Items.Add("2 min")
        _timestepCmbBox.Items.Add("1 min")
        ' Selects the entry whose text equals the case timestep plus " min". For example, a
        ' timestep of 15 gives "15 min", which is index 3. A value not in the list leaves the
        ' index at -1, so the next line falls back to "60 min".
        For i As Integer = 0 To _timestepCmbBox.Items.Count - 1
            If _timestepCmbBox.Items(i).ToString = ACase.Timestep.ToString + " min" Then _timestepCmbBox.SelectedIndex = i
        Next
        If _timestepCmbBox.SelectedIndex = -1 Then _timestepCmbBox.SelectedIndex = 0

        _optimizeXCmbBox.Dock = DockStyle.Fill
        _optimizeXCmbBox.DropDownStyle = ComboBoxStyle.DropDownList
        ConfigOptimizeX()
        _optimizeYCmbBox.Dock = DockStyle.Fill
        _optimizeYCmbBox.DropDownStyle = ComboBoxStyle.DropDownList
        ConfigOptimizeY()
        ' Y selection falls back from the saved Y metric to NPV and then to the first item.
        ' FindString matches by prefix and returns the first item that starts with the text.
        If _optimizeYCmbBox.Items.Contains(BEoptCase.CostEnergyMetricOptimizationName(ymetric)) Then
            _optimizeYCmbBox.SelectedIndex = _optimizeYCmbBox.FindString(BEoptCase.CostEnergyMetricOptimizationName(ymetric))
        Else
            If _optimizeYCmbBox.Items.Contains(BEoptCase.CostEnergyMetricOptimizationName(OutputCostEnergyMetric.GetMetricFromEnum(EnumCostEnergyMetric.NPV))) Then
                _optimizeYCmbBox.SelectedIndex = _optimizeYCmbBox.FindString(BEoptCase.CostEnergyMetricOptimizationName(OutputCostEnergyMetric.GetMetricFromEnum(EnumCostEnergyMetric.NPV)))
            Else
                _optimizeYCmbBox.SelectedIndex = 0
            End If
        End If

        _stopAtCmbBox.Dock = DockStyle.Fill
        ' DropDown, unlike the other lists, lets the user type a stop value that is not in the
        ' list.
        _stopAtCmbBox.DropDownStyle = ComboBoxStyle.DropDown

        ' Built from the case's saved X metric rather than from the combo's current text.
        ConfigStopAtCtrl(BEoptCase.CostEnergyMetricOptimizationName(xmetric))

        ' Stop-at fallback order: the saved constraint if it is listed; otherwise any non-empty
        ' saved text, typed into the box as free text; otherwise the default stop-at string for
        ' the selected X metric; otherwise the first item.
        If _stopAtCmbBox.Items.Contains(ACase.OptimizationStopContraint) Then
            _stopAtCmbBox.SelectedIndex = _stopAtCmbBox.FindString(ACase.OptimizationStopContraint)
        Else
            If Not String.IsNullOrEmpty(ACase.OptimizationStopContraint) Then
                _stopAtCmbBox.Text = ACase.OptimizationStopContraint
            Else
                If _stopAtCmbBox.Items.Contains(AnalysisModeOptimization.OptimizationStopAtString(_optimizeXCmbBox.Text)) Then
                    _stopAtCmbBox.SelectedIndex = _stopAtCmbBox.FindString(AnalysisModeOptimization.OptimizationStopAtString(_optimizeXCmbBox.Text))
                Else
                    _stopAtCmbBox.SelectedIndex = 0
                End If
            End If
        End If
        ' Only Optimization mode shows the three optimization controls. They are hidden, not
        ' removed, so they can still be read.
        If Not _analysisMode.Index = AnalysisModeEnum.Optimization Then
            _stopAtCmbBox.Hide()
            _optimizeXCmbBox.Hide()
            _optimizeYCmbBox.Hide()
        End If

        'Not available for some cases
        If Not DViewCheckboxAvailable() Then
            _timeseriesOutputChkBx.Hide()
        End If

        'Modify row layout if has geo errors
        If _hasGeoErrors Then
            RunChkBx.Enabled = False
            RunChkBx.Checked = False
            _typeLbl.Enabled = False
            _stopAtCmbBox.Enabled = False
            _optimizeXCmbBox.Enabled = False
            _optimizeYCmbBox.Enabled = False
            _timeseriesOutputChkBx.Enabled = False
            _timestepCmbBox.Enabled = False

            _caseNameLbl.ForeColor = Color.Red
            _caseNameLbl.Text += "*"
        End If
    End Sub
    ''' <summary>
    ''' Despite its name, ymetric holds the case's X metric. The previous selection is kept if it is
    ''' still listed; otherwise the saved X metric is tried, then Cost, then the first item. On the
    ''' first call nothing is selected yet, so selXmetric is Nothing.
    ''' </summary>
    Private Sub ConfigOptimizeX()
        Dim ymetric As OutputCostEnergyMetric = OutputCostEnergyMetric.GetMetricFromEnum(ACase.OptimizationXmetric)
        Dim selXmetric As Object = _optimizeXCmbBox.SelectedItem
        _optimizeXCmbBox.Items.Clear()
        For Each metricname As String In BEoptCase.XaxisOptimizationMetrics
            _optimizeXCmbBox.Items.Add(metricname)
        Next
        _optimizeXCmbBox.SetDropDownWidth()
        If (selXmetric IsNot Nothing) AndAlso (_optimizeXCmbBox.Items.Contains(selXmetric)) Then
            _optimizeXCmbBox.SelectedItem = selXmetric
        Else
            If _optimizeXCmbBox.Items.Contains(BEoptCase.CostEnergyMetricOptimizationName(ymetric)) Then
                _optimizeXCmbBox.SelectedIndex = _optimizeXCmbBox.FindString(BEoptCase.CostEnergyMetricOptimizationName(ymetric))
            Else
                If _optimizeXCmbBox.Items.Contains(BEoptCase.CostEnergyMetricOptimizationName(OutputCostEnergyMetric.GetMetricFromEnum(EnumCostEnergyMetric.Cost))) Then
                    _optimizeXCmbBox.SelectedIndex = _optimizeXCmbBox.FindString(BEoptCase.CostEnergyMetricOptimizationName(OutputCostEnergyMetric.GetMetricFromEnum(EnumCostEnergyMetric.Cost)))
                Else
                    _optimizeXCmbBox.SelectedIndex = 0
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills the Y list only; the caller chooses the selection.
    ''' </summary>
    Private Sub ConfigOptimizeY()
        _optimizeYCmbBox.Items.Clear()
        For Each metricname As String In BEoptCase.YaxisOptimizationMetrics
            _optimizeYCmbBox.Items.Add(metricname)
        Next
        _optimizeYCmbBox.SetDropDownWidth()
    End Sub
    ''' <summary>
    ''' Rebuilds the X list while keeping its current selection when that selection is still
    ''' offered.
    ''' </summary>
    Private Sub ReconfigOptimizeX(ByVal sender As Object, ByVal e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            ConfigOptimizeX()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on every X selection change. A previously selected stop-at item survives if the new
    ''' list still contains it. Typed free text is not an item, so SelectedItem is Nothing and the
    ''' default for the new X metric replaces it. If FindString finds no match it returns -1, which
    ''' leaves nothing selected.
    ''' </summary>
    Private Sub ReconfigStopAtCtrl(ByVal sender As Object, ByVal e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + CommonMethods.ToBEoptString(sender))

            Dim previousStopAt As Object = _stopAtCmbBox.SelectedItem
            ConfigStopAtCtrl(_optimizeXCmbBox.Text)
            If (previousStopAt IsNot Nothing) AndAlso (_stopAtCmbBox.Items.Contains(previousStopAt)) Then
                _stopAtCmbBox.SelectedItem = previousStopAt
            Else
                _stopAtCmbBox.SelectedIndex = _stopAtCmbBox.FindString(AnalysisModeOptimization.OptimizationStopAtString(_optimizeXCmbBox.Text))
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The available constraints depend on both the X metric name and whether the case has PV.
    ''' Clearing the items also drops the current selection, which is why callers capture it first.
    ''' </summary>
    Private Sub ConfigStopAtCtrl(ByVal XmetricName As String)
        _stopAtCmbBox.Items.Clear()
        For Each s As String In BEoptCase.StopAtConstraintsForXmetric(XmetricName, ACase.HasPV)
            _stopAtCmbBox.Items.Add(s)
        Next
        _stopAtCmbBox.SetDropDownWidth()
    End Sub

    ''' <summary>
    ''' Replacing the case here does not update AnalysisMode, HasGeoErrors or the controls, which
    ''' were all derived from the case given to the constructor.
    ''' </summary>
    Public Property ACase() As BEoptCase
        Get
            Return _case
        End Get
        Set(value As BEoptCase)
            _case = value
        End Set
    End Property

    Public Property CaseTabNum() As Integer
        Get
            Return _caseTabNum
        End Get
        Set(value As Integer)
            _caseTabNum = value
        End Set
    End Property
    Public ReadOnly Property AnalysisMode() As AnalysisMode
        Get
            Return _analysisMode
        End Get
    End Property
    Public ReadOnly Property RunCheckBox() As CheckBox
        Get
            Return RunChkBx
        End Get
    End Property

    Public ReadOnly Property CaseNameLbl() As Label
        Get
            Return _caseNameLbl
        End Get
    End Property
    Public ReadOnly Property TypeLbl() As Label
        Get
            Return _typeLbl
        End Get
    End Property

    ''' <summary>
    ''' Exposed as the base ComboBox type, so callers read it without depending on BEoptComboBox.
    ''' </summary>
    Public ReadOnly Property StopAtCmbBox() As ComboBox
        Get
            Return _stopAtCmbBox
        End Get
    End Property
    Public ReadOnly Property OptimizeXCmbBox() As ComboBox
        Get
            Return _optimizeXCmbBox
        End Get
    End Property
    Public ReadOnly Property OptimizeYCmbBox() As ComboBox
        Get
            Return _optimizeYCmbBox
        End Get
    End Property
    Public ReadOnly Property TimeseriesOutputChkBx() As CheckBox
        Get
            Return _timeseriesOutputChkBx
        End Get
    End Property
    Public ReadOnly Property TimestepCmbBox() As ComboBox
        Get
            Return _timestepCmbBox
        End Get
    End Property
    Public ReadOnly Property HasGeoErrors() As Boolean
        Get
            Return _hasGeoErrors
        End Get
    End Property
End Class
