' Keeps a selection combo (tscbSelect) in step with which output points of a BEoptCase are
' selected, and turns the user's pick from that combo back into selection flags on those points.
' The chart view's DisplayedValuesChanged feeds SetCostEnergyData, which caches the axis metrics
' and ranges that every later step reads. Axis changes, chart selection changes and run-manager
' state changes all lead to PopulateSelectCombo, which rebuilds the list. A user pick goes to
' TscboSelect_SelectedIndexChanged, which rewrites the flags and notifies the chart. The shared
' _suppressOutputPointsChangedEvent flag keeps the rebuild's own writes to the combo from being
' handled as user picks, and button clicks are only logged and re-raised for the host.
Imports MELTEBEX.BEopt.ObjLibCS
Imports MELTEBEX.BEopt.UICS
Imports MELTEBEX.BEopt.BEoptCommon

Public Class CaseOutputToolStrip

    Public Event TimeseriesOutputClicked(sender As Object, e As EventArgs)

    Public Event ExportPointsClicked(sender As Object, e As EventArgs)

    Public Event GenerateSimulationInputFilesClicked(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Raised on every VisibleChanged, so it fires when the strip is hidden as well as when it is
    ''' shown.
    ''' </summary>
    Public Event OutputScreenDisplayed(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Case whose points are listed and selected; it is replaced through ParentCase and set to
    ''' Nothing on dispose, after which PopulateSelectCombo does nothing.
    ''' </summary>
    Private _beoptCase As BEoptCase
    Private ReadOnly _outputControl As DefaultChartView
    ''' <summary>
    ''' True while PopulateSelectCombo writes Text or SelectedIndex, so that the
    ''' SelectedIndexChanged handler returns at once instead of clearing and rewriting the selection
    ''' flags.
    ''' </summary>
    Private _suppressOutputPointsChangedEvent As Boolean

    ''' <summary>
    ''' Start from the case's optimization metrics and are then overwritten by SetCostEnergyData;
    ''' they pick which X and Y coordinate of each point is read everywhere in this class.
    ''' </summary>
    Private _currentXaxisMetric As CommonEnums.EnumCostEnergyMetric
    Private _currentYaxisMetric As CommonEnums.EnumCostEnergyMetric
    ''' <summary>
    ''' Set only by SetCostEnergyData and read only by GetOutputPointFromVal, where they scale
    ''' distances so that both axes weigh equally.
    ''' </summary>
    Private _Xmin As Double
    Private _Xmax As Double
    Private _Ymin As Double
    Private _Ymax As Double

    ''' <summary>
    ''' Combo entries read "Optimal #1", "Optimal #2" and so on, and the number after the prefix is
    ''' parsed back as an index into OptimalPoints; StartStr stands for OptimalPoints(0).
    ''' </summary>
    Private Const OptimalStr As String = "Optimal #"
    Private Const StartStr As String = "Start"

    Public Sub New(ByRef aCase As BEoptCase, outputCtrl As DefaultChartView, parentFont As Font)

        ' The font is assigned before InitializeComponent, so the designer code runs with the
        ' parent's font already in place.
        Me.Font = parentFont
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Try
            _beoptCase = aCase
            _outputControl = outputCtrl
            _currentXaxisMetric = _beoptCase.OptimizationXmetric
            _currentYaxisMetric = _beoptCase.OptimizationYmetric

            ' Each handler is removed before it is added, so it ends up attached exactly once; the
            ' Disposed handler detaches the chart and RunMgr handlers again.
            RemoveHandler _outputControl.SelectedOutputPointsChanged, AddressOf SelectedOutputPointsChangedEventHandler
            RemoveHandler _outputControl.DisplayedValuesChanged, AddressOf SetCostEnergyData
            RemoveHandler _outputControl.CostEnergyAxisChanged, AddressOf PopulateSelectCombo
            RemoveHandler tscbSelect.SelectedIndexChanged, AddressOf TscboSelect_SelectedIndexChanged
            RemoveHandler RunMgr.RunMgrStateChanged, AddressOf RunMgr_RunMgrStateChanged
            AddHandler _outputControl.SelectedOutputPointsChanged, AddressOf SelectedOutputPointsChangedEventHandler
            AddHandler _outputControl.DisplayedValuesChanged, AddressOf SetCostEnergyData
            AddHandler _outputControl.CostEnergyAxisChanged, AddressOf PopulateSelectCombo
            AddHandler tscbSelect.SelectedIndexChanged, AddressOf TscboSelect_SelectedIndexChanged
            AddHandler RunMgr.RunMgrStateChanged, AddressOf RunMgr_RunMgrStateChanged
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Setting this changes which case later rebuilds and picks work on, but it does not repopulate
    ''' the combo by itself.
    ''' </summary>
    Public Property ParentCase As BEoptCase
        Get
            Return Me._beoptCase
        End Get
        Set(value As BEoptCase)
            Me._beoptCase = value
        End Set
    End Property

    ''' <summary>
    ''' Attached to the chart's DisplayedValuesChanged; it only caches values, and the combo is
    ''' rebuilt separately through CostEnergyAxisChanged or the other triggers.
    ''' </summary>
    Public Sub SetCostEnergyData(ByVal Xmetric As CommonEnums.EnumCostEnergyMetric, ByVal Ymetric As CommonEnums.EnumCostEnergyMetric, ByVal Xmin As Double, ByVal Xmax As Double, ByVal Ymin As Double, ByVal Ymax As Double)
        _currentXaxisMetric = Xmetric
        _currentYaxisMetric = Ymetric
        _Xmin = Xmin
        _Xmax = Xmax
        _Ymin = Ymin
        _Ymax = Ymax
    End Sub

    ''' <summary>
    ''' Does nothing without a case or while a run is in progress. Builds the full list in
    ''' AddedItems and then replaces the combo items in one pass. The entry to show comes from the
    ''' points' IsSelected flags: selectString holds its text, and because later matches overwrite
    ''' it, the last selected entry in list order wins.
    ''' </summary>
    Public Sub PopulateSelectCombo()

        If _beoptCase IsNot Nothing AndAlso RunMgr.State <> CommonEnums.RunMgrState.running Then
            Dim sameCount As Integer = _beoptCase.NumberOfSelectedOutputPoints

            Dim selectString As String = String.Empty

            Dim selectStringIndex As Integer = -1
            Dim AddedItems As IList(Of String) = New List(Of String)()

            ' Suppress events when assigning to tscbSelect.SelectedIndex below
            _suppressOutputPointsChangedEvent = True
            ' Count is an Integer used as a condition, so any nonzero count is True; an empty list
            ' leaves the combo as it was.
            If _beoptCase.OutputPoints.Count Then


                ' Optimization mode list order: reference name, then x-axis ticks every 10 units
                ' with the best-Y and PV start/end entries placed by their x values, then any of
                ' those not yet placed, then the best-X label, then Start and the Optimal entries.
                If _beoptCase.AnalysisMode.Index = ObjLibCS.AnalysisModeEnum.optimization Then


                    ' The reference point is always at index 0, which the pick handler treats as
                    ' the starting point.
                    AddedItems.Add(_beoptCase.RefOutputPoint.Name)
                    ' The reference point counts as current only when it is the one selected
                    ' point.
                    If sameCount = 1 And _beoptCase.RefOutputPoint.IsSelected Then

                        selectString = _beoptCase.RefOutputPoint.Name
                    End If

                    Dim YaxisStr As String = OutputCostEnergyMetric.GetMetricFromEnum(_currentYaxisMetric).BestValueText
                    Dim DefaultStr As String = OutputCostEnergyMetric.GetMetricFromEnum(_currentXaxisMetric).BestValueText

                    ' Puts a space between the number and the units unless the units start with
                    ' "%"; for example units "kWh/yr" give "40 kWh", because "/yr" is stripped
                    ' below.
                    Dim unitsStr As String = " "
                    If OutputCostEnergyMetric.GetMetricFromEnum(_currentXaxisMetric).Units.StartsWith("%") Then
                        unitsStr = ""
                    End If

                    Dim unitsValue As String = OutputCostEnergyMetric.GetMetricFromEnum(_currentXaxisMetric).Units.Replace("/yr", "")

                    Dim minXoptimalPoint As OutputPoint = _beoptCase.MinXOptimalPoint(_currentXaxisMetric)
                    ' Each early return clears the suppression flag first, so later user picks are
                    ' not ignored; the combo keeps its old items.
                    If minXoptimalPoint Is Nothing Then _suppressOutputPointsChangedEvent = False : Return

                    Dim maxXoptimalPoint As OutputPoint = _beoptCase.MaxXOptimalPoint(_currentXaxisMetric)
                    If maxXoptimalPoint Is Nothing Then _suppressOutputPointsChangedEvent = False : Return

                    Dim bestYoutputPoint As OutputPoint = _beoptCase.BestYOutputPoint(_currentYaxisMetric)
                    If bestYoutputPoint Is Nothing Then _suppressOutputPointsChangedEvent = False : Return

                    ' The PV points may be Nothing; their x values then stay NaN and they are left
                    ' out of the list.
                    Dim PVStartOutputPoint As OutputPoint = _beoptCase.PVStartOutputPoint(Nothing)
                    Dim PVEndOutputPoint As OutputPoint = _beoptCase.PVEndOutputPoint(Nothing)

                    ' Snaps the x range outward to multiples of 10: a max of 87.3 gives Xstart 80
                    ' and a min of 12.1 gives XEnd 20, so the ticks run 80, 70, ..., 20.
                    Dim Xstart As Integer = Int(Math.Floor((maxXoptimalPoint.X(_currentXaxisMetric) / 10)) * 10)
                    Dim XEnd As Integer = Int(Math.Ceiling(minXoptimalPoint.X(_currentXaxisMetric) / 10) * 10)

                    Dim bestYoutputPointVal As Double = bestYoutputPoint.X(_currentXaxisMetric)
                    Dim PVXstartVal As Double = Double.NaN
                    Dim PVXendVal As Double = Double.NaN
                    If PVStartOutputPoint IsNot Nothing Then PVXstartVal = PVStartOutputPoint.X(_currentXaxisMetric)
                    If PVEndOutputPoint IsNot Nothing Then PVXendVal = PVEndOutputPoint.X(_currentXaxisMetric)

                    ' The walk direction follows the metric: when minimizing, the ticks run from
                    ' high x down to low x, otherwise from low x up to high x.
                    Dim bMinimize As Boolean = OutputCostEnergyMetric.GetMetricFromEnum(_currentXaxisMetric).WantToMinimize
                    Dim addedYaxisStr As Boolean = False
                    Dim addedPVStart As Boolean = False
                    Dim addedPVEnd As Boolean = False

                    If bMinimize Then
                        ' A special entry goes just before the first tick it reaches, and its flag
                        ' keeps it to one entry. For example, best-Y at x 55 with ticks 80..20 is
                        ' placed after 60 and before 50, which keeps the list in x order.
                        For i = Xstart To XEnd Step -10
                            If bestYoutputPointVal >= i And Not (addedYaxisStr) Then
                                AddedItems.Add(YaxisStr)
                                addedYaxisStr = True
                                If bestYoutputPoint.IsSelected Then selectString = YaxisStr
                            End If
                            If (Not Double.IsNaN(PVXstartVal)) AndAlso (PVXstartVal >= i) And Not (addedPVStart) Then
                                AddedItems.Add(BEoptCommon.Properties.Resources.OptimizationStopPVStart)
                                addedPVStart = True
                                If PVStartOutputPoint.IsSelected Then selectString = BEoptCommon.Properties.Resources.OptimizationStopPVStart
                            End If
                            If (Not Double.IsNaN(PVXendVal)) AndAlso (PVXendVal >= i) And Not (addedPVEnd) Then
                                AddedItems.Add(BEoptCommon.Properties.Resources.OptimizationStopPVEnd)
                                addedPVEnd = True
                                If PVEndOutputPoint.IsSelected Then selectString = BEoptCommon.Properties.Resources.OptimizationStopPVEnd
                            End If
                            ' Skips a tick that equals the reference point's x, because that point
                            ' is already listed by name; an Integer is compared with a Double
                            ' here, so only an exact match is skipped.
                            If Not (i = _beoptCase.RefOutputPoint.X(_currentXaxisMetric)) Then
                                Dim tmpVal As String = i.ToString() + unitsStr + unitsValue
                                AddedItems.Add(tmpVal)
                                Dim compVal As Double = i
                                ' Maps the tick to its nearest output point so that the tick
                                ' becomes the current entry if that point is selected.
                                Dim tmpOutputPt As OutputPoint = GetOutputPointFromVal(compVal, bMinimize)
                                If tmpOutputPt IsNot Nothing AndAlso tmpOutputPt.IsSelected Then selectString = tmpVal
                            End If
                        Next
                    Else
                        ' Mirror of the loop above for metrics to maximize: ascending ticks, with
                        ' a special entry placed before the first tick at or above its x.
                        For i = XEnd To Xstart Step 10
                            If bestYoutputPointVal <= i And Not (addedYaxisStr) Then
                                AddedItems.Add(YaxisStr)
                                addedYaxisStr = True
                                If bestYoutputPoint.IsSelected Then selectString = YaxisStr
                            End If
                            If (Not Double.IsNaN(PVXstartVal)) AndAlso (PVXstartVal <= i) And Not (addedPVStart) Then
                                AddedItems.Add(BEoptCommon.Properties.Resources.OptimizationStopPVStart)
                                addedPVStart = True
                                If PVStartOutputPoint.IsSelected Then selectString = BEoptCommon.Properties.Resources.OptimizationStopPVStart
                            End If
                            If (Not Double.IsNaN(PVXendVal)) AndAlso (PVXendVal <= i) And Not (addedPVEnd) Then
                                AddedItems.Add(BEoptCommon.Properties.Resources.OptimizationStopPVEnd)
                                addedPVEnd = True
                                If PVEndOutputPoint.IsSelected Then selectString = BEoptCommon.Properties.Resources.OptimizationStopPVEnd
                            End If
                            If Not (i = _beoptCase.RefOutputPoint.X(_currentXaxisMetric)) Then
                                Dim tmpVal As String = i.ToString() + unitsStr + unitsValue
                                AddedItems.Add(tmpVal)
                                Dim compVal As Double = i
                                Dim tmpOutputPt As OutputPoint = GetOutputPointFromVal(compVal, bMinimize)
                                If tmpOutputPt IsNot Nothing AndAlso tmpOutputPt.IsSelected Then selectString = tmpVal
                            End If
                        Next
                    End If

                    'Add remaining values
                    If Not (addedYaxisStr) Then

                        ' Reached when an entry's x lies past every tick, for example a PV start
                        ' at x 5 while the ticks stop at 20 in minimize mode.
                        AddedItems.Add(YaxisStr)
                        If bestYoutputPoint.IsSelected Then selectString = YaxisStr
                    End If
                    If Not (addedPVStart) And Not (Double.IsNaN(PVXstartVal)) Then

                        AddedItems.Add(BEoptCommon.Properties.Resources.OptimizationStopPVStart)
                        If PVStartOutputPoint.IsSelected Then selectString = BEoptCommon.Properties.Resources.OptimizationStopPVStart
                    End If
                    If Not (addedPVEnd) And Not (Double.IsNaN(PVXendVal)) Then

                        AddedItems.Add(BEoptCommon.Properties.Resources.OptimizationStopPVEnd)
                        If PVEndOutputPoint.IsSelected Then selectString = BEoptCommon.Properties.Resources.OptimizationStopPVEnd
                    End If

                    ' The best-X label is current when the optimal point at the better end of the
                    ' axis is selected: the minimum-x point when minimizing, otherwise the
                    ' maximum-x point.
                    AddedItems.Add(DefaultStr)
                    If bMinimize Then
                        If minXoptimalPoint.IsSelected Then

                            selectString = DefaultStr
                        End If
                    Else
                        If maxXoptimalPoint.IsSelected Then

                            selectString = DefaultStr
                        End If
                    End If

                    ' Start is listed only when the first optimal point is a different point (by
                    ' ID) from the reference. The Optimal numbers run from 1 to Count-1, so each
                    ' number is the index into OptimalPoints.
                    If _beoptCase.RefOutputPoint.ID <> _beoptCase.OptimalPoints(0).ID Then AddedItems.Add(StartStr)
                    For iOptima = 1 To _beoptCase.OptimalPoints.Count - 1
                        AddedItems.Add(OptimalStr + iOptima.ToString())
                    Next

                Else 'case mode
                    ' Case mode: "All Points" goes at index 0 only when there are 2 to
                    ' MaxSelectedDesigns points; the pick handler uses the same limit to work out
                    ' its index offset.
                    If _beoptCase.OutputPoints.Count <= BEoptCommon.Properties.Settings.Default.MaxSelectedDesigns And _beoptCase.OutputPoints.Count > 1 Then
                        AddedItems.Add("All Points")
                    End If
                    Dim i = 0
                    Dim idxSelectedPoint = -1
                    For Each outPt In _beoptCase.OutputPoints
                        AddedItems.Add(outPt.Name)
                        ' A selected reference building counts only when it is the one selected
                        ' point; the last match wins.
                        If outPt.IsSelected And (Not outPt.IsRefBldg Or sameCount = 1) Then idxSelectedPoint = i
                        i += 1
                    Next

                    ' With a single item, the combo is set by index 0 rather than by text.
                    If AddedItems.Count = 1 Then
                        selectStringIndex = 0
                    ElseIf sameCount = _beoptCase.OutputPoints.Count And _beoptCase.OutputPoints.Count <= BEoptCommon.Properties.Settings.Default.MaxSelectedDesigns And AddedItems.Contains("All Points") Then
                        selectString = "All Points"
                    ElseIf idxSelectedPoint >= 0 Then
                        selectString = _beoptCase.OutputPoints(idxSelectedPoint).Name
                    End If
                End If

                tscbSelect.ClearItems()
                For Each item In AddedItems
                    tscbSelect.AddItem(item)
                Next

                ' Text takes precedence over the index; when neither is set, no entry is chosen.
                If Not String.IsNullOrEmpty(selectString) Then
                    tscbSelect.Text = selectString
                ElseIf selectStringIndex <> -1 Then
                    tscbSelect.SelectedIndex = selectStringIndex
                End If
            End If
            ' Cleared after every rebuild that got this far, so user picks are handled again.
            _suppressOutputPointsChangedEvent = False
        End If
    End Sub

    ''' <summary>
    ''' Interpolates a y on the optimal-point curve at targetX, then returns the output point
    ''' nearest (targetX, y). For example, with segment (80,10)-(60,20), target 70 and minimizing,
    ''' 80&gt;70 and 60&lt;70 give y = 10+(20-10)*(70-80)/(60-80) = 15. It returns Nothing when no
    ''' segment brackets or hits targetX. The loop stops at Count-2 so that iPos+1 stays valid,
    ''' which means an exact hit on the last point is not matched.
    ''' </summary>
    Private Function GetOutputPointFromVal(ByRef targetX As Double, ByVal Xminimize As Boolean) As OutputPoint

        'Find the x position of the cost/eng data
        Dim yPos As Double = Double.NaN
        For iPos = 0 To _beoptCase.OptimalPoints.Count - 2
            If _beoptCase.OptimalPoints(iPos).X(_currentXaxisMetric) = targetX Then
                yPos = _beoptCase.OptimalPoints(iPos).Y(_currentYaxisMetric)
                Exit For
            ElseIf (Xminimize And (_beoptCase.OptimalPoints(iPos).X(_currentXaxisMetric) > targetX) And _beoptCase.OptimalPoints(iPos + 1).X(_currentXaxisMetric) < targetX) Or (Not Xminimize And (_beoptCase.OptimalPoints(iPos).X(_currentXaxisMetric) < targetX) And _beoptCase.OptimalPoints(iPos + 1).X(_currentXaxisMetric) > targetX) Then
                yPos = _beoptCase.OptimalPoints(iPos).Y(_currentYaxisMetric) + (_beoptCase.OptimalPoints(iPos + 1).Y(_currentYaxisMetric) - _beoptCase.OptimalPoints(iPos).Y(_currentYaxisMetric)) * (targetX - _beoptCase.OptimalPoints(iPos).X(_currentXaxisMetric)) / (_beoptCase.OptimalPoints(iPos + 1).X(_currentXaxisMetric) - _beoptCase.OptimalPoints(iPos).X(_currentXaxisMetric))
                Exit For
            End If
        Next

        'Check if optimal point is close to cost/eng point
        If Not (Double.IsNaN(yPos)) Then
            'Find closest output point
            Dim Dist As Double = 999999
            ' idx starts at 0, so the first point is returned if no distance beats the starting
            ' value of 999999.
            Dim idx As Integer = 0
            Dim dst As Double

            For i = 0 To _beoptCase.OutputPoints.Count - 1
                ' Each axis difference is divided by the cached axis range. For example, with
                ' ranges 100 and 50, a point at (72,16) against (70,15) gives (1/50)^2+(2/100)^2 =
                ' 0.0008, and the square root gives about 0.028.
                dst = ((_beoptCase.OutputPoints(i).Y(_currentYaxisMetric) - yPos) / (_Ymax - _Ymin)) ^ 2 + ((_beoptCase.OutputPoints(i).X(_currentXaxisMetric) - targetX) / (_Xmax - _Xmin)) ^ 2
                dst = dst ^ 0.5
                If dst < Dist Then
                    Dist = dst
                    idx = i
                End If
            Next
            Return _beoptCase.OutputPoints(idx)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The click handlers log the click and re-raise it for the host, and any exception goes to the
    ''' error form.
    ''' </summary>
    Public Sub Tsb_GenerateTimeseriesOutput_Click(sender As Object, e As EventArgs) Handles tsbGenerateTimeseriesOutput.Click
        Try
            UIEventLogger.LogUIEvent($"sender: {BEoptCommon.CommonMethods.ToBEoptString(sender)}")

            RaiseEvent TimeseriesOutputClicked(sender, e)

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Public Sub GenerateSimulationInputFiles_Click(sender As Object, e As EventArgs) Handles GenerateSimulationInputFiles.Click
        Try
            UIEventLogger.LogUIEvent($"sender: {BEoptCommon.CommonMethods.ToBEoptString(sender)}")

            RaiseEvent GenerateSimulationInputFilesClicked(sender, e)

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Public Sub Tsb_ExportPoint_Click(sender As Object, e As EventArgs) Handles tsbExportPoint.Click
        Try
            UIEventLogger.LogUIEvent($"sender: {BEoptCommon.CommonMethods.ToBEoptString(sender)}")

            ' Requires between 1 and MaxSelectedDesigns selected points and a confirmation before
            ' raising the event; Exit Try leaves without raising it.
            Dim NumPoints As Integer = _beoptCase.NumberOfSelectedOutputPoints
            If NumPoints = 0 Or NumPoints > BEoptCommon.Properties.Settings.Default.MaxSelectedDesigns Then
                MessageBox.Show("You must select between 1 and " & BEoptCommon.Properties.Settings.Default.MaxSelectedDesigns.ToString & " points.", "Export Point(s)", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Try
            End If

            If MessageBox.Show("Export the selected point(s) to a new case?", "Export Point(s)", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.Cancel Then
                Exit Try
            End If

            RaiseEvent ExportPointsClicked(sender, e)

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub SelectedOutputPointsChangedEventHandler(sender As Object, e As SelectedOutputPointsChangedEventArgs)
        Try
            UIEventLogger.LogUIEvent($"sender: {BEoptCommon.CommonMethods.ToBEoptString(sender)}, SelectedOutputPointsChangedEventArgs.XMetric: {BEoptCommon.CommonMethods.ToBEoptString(e.XMetric)}, SelectedOutputPointsChangedEventArgs.YMetric: {BEoptCommon.CommonMethods.ToBEoptString(e.YMetric)}, SelectedOutputPointsChangedEventArgs.OptionsMetric: {BEoptCommon.CommonMethods.ToBEoptString(e.OptionsMetric)}, SelectedOutputPointsChangedEventArgs.UseIncrementalCosts: {BEoptCommon.CommonMethods.ToBEoptString(e.UseIncrementalCosts)}")

            ' Ignores notifications sent by this strip itself, which passes Me as the sender when
            ' a pick is made, so its own selection does not trigger a rebuild.
            If TypeOf sender Is CaseOutputToolStrip Then Exit Try

            ' Rebuilds only when the run manager is idle or post-processing, so the list is not
            ' changed mid-run.
            If RunMgr.State = CommonEnums.RunMgrState.idle OrElse RunMgr.State = CommonEnums.RunMgrState.analysis_done_post_processing Then

                PopulateSelectCombo()

            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list when a run reaches idle or post-processing, which picks up new output
    ''' points; UserWantsToAutosave is not used.
    ''' </summary>
    Private Sub RunMgr_RunMgrStateChanged(state As CommonEnums.RunMgrState, UserWantsToAutosave As Boolean)
        Try
            UIEventLogger.LogUIEvent($"state: {BEoptCommon.CommonMethods.ToBEoptString(state)}")

            If state = CommonEnums.RunMgrState.idle OrElse state = CommonEnums.RunMgrState.analysis_done_post_processing Then

                PopulateSelectCombo()
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub CaseOutputToolStrip_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Detaches from the chart and RunMgr so they no longer call into this control; clearing
        ' ParentCase makes any later PopulateSelectCombo call do nothing.
        RemoveHandler _outputControl.SelectedOutputPointsChanged, AddressOf SelectedOutputPointsChangedEventHandler
        RemoveHandler _outputControl.DisplayedValuesChanged, AddressOf SetCostEnergyData
        RemoveHandler _outputControl.CostEnergyAxisChanged, AddressOf PopulateSelectCombo
        RemoveHandler RunMgr.RunMgrStateChanged, AddressOf RunMgr_RunMgrStateChanged
        ParentCase = Nothing
    End Sub

    Private Sub CaseOutputToolStrip_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        Try
            UIEventLogger.LogUIEvent($"sender: {BEoptCommon.CommonMethods.ToBEoptString(sender)}")

            RaiseEvent OutputScreenDisplayed(sender, e)

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles a user pick: it clears the selected, active and first/second flags on every point,
    ''' sets flags for the chosen entry, marks the reference as auto-selected when a different point
    ''' was chosen, and then notifies the chart.
    ''' </summary>
    Private Sub TscboSelect_SelectedIndexChanged(sender As Object, e As EventArgs)
        Try
            UIEventLogger.LogUIEvent($"sender: {CommonMethods.ToBEoptString(sender)}")

            If _suppressOutputPointsChangedEvent Then Return

            'Clear all selected and IsActive indicators first
            OutputPoint.ClearSelectedOutputPoints(_beoptCase.OutputPoints)
            OutputPoint.ClearActiveOutputPoint(_beoptCase.OutputPoints)
            OutputPoint.ClearFirstAndSecondOutputPoints(_beoptCase.OutputPoints)

            _beoptCase.RefOutputPoint.IsAutoSelected = False

            'Get some needed parameters
            Dim isMinimize As Boolean = OutputCostEnergyMetric.GetMetricFromEnum(_currentXaxisMetric).WantToMinimize
            Dim DefaultStr As String = OutputCostEnergyMetric.GetMetricFromEnum(_currentXaxisMetric).BestValueText
            Dim YaxisStr As String = OutputCostEnergyMetric.GetMetricFromEnum(_currentYaxisMetric).BestValueText

            If _beoptCase.AnalysisMode.Index = ObjLibCS.AnalysisModeEnum.optimization Then

                ' Index 0 is always the reference name, as PopulateSelectCombo lists it first.
                If tscbSelect.SelectedIndex = 0 Then 'Starting Point
                    _beoptCase.RefOutputPoint.IsSelected = True
                ElseIf tscbSelect.Text = BEoptCommon.Properties.Resources.OptimizationStopPVStart Then
                    Dim ptPVStart As OutputPoint = _beoptCase.PVStartOutputPoint(Nothing)
                    If ptPVStart IsNot Nothing Then
                        ptPVStart.IsSelected = True
                        If Not ptPVStart.Equals(_beoptCase.RefOutputPoint) Then _beoptCase.RefOutputPoint.IsAutoSelected = True 'This is an optimal design
                    End If
                ElseIf tscbSelect.Text = BEoptCommon.Properties.Resources.OptimizationStopPVEnd Then
                    Dim ptPVEnd As OutputPoint = _beoptCase.PVEndOutputPoint(Nothing)
                    If ptPVEnd IsNot Nothing Then
                        ptPVEnd.IsSelected = True
                        If Not ptPVEnd.Equals(_beoptCase.RefOutputPoint) Then _beoptCase.RefOutputPoint.IsAutoSelected = True 'This is an optimal design
                    End If
                ElseIf tscbSelect.Text = YaxisStr Then 'Chose default value
                    Dim ptBestY As OutputPoint = _beoptCase.BestYOutputPoint(_currentYaxisMetric)
                    ptBestY.IsSelected = True
                    If Not ptBestY.Equals(_beoptCase.RefOutputPoint) Then _beoptCase.RefOutputPoint.IsAutoSelected = True 'This is an optimal design
                ElseIf tscbSelect.Text = DefaultStr Then 'Chose default value
                    ' Scans all optimal points for the lowest x (or the highest when maximizing)
                    ' from the ±999999 starting values; the strict comparisons keep the first of
                    ' equal values.
                    Dim pos = 0
                    If isMinimize Then
                        Dim pointx As Double = 999999
                        For i = 0 To _beoptCase.OptimalPoints.Count - 1
                            If _beoptCase.OptimalPoints(i).X(_currentXaxisMetric) < pointx Then
                                pointx = _beoptCase.OptimalPoints(i).X(_currentXaxisMetric)
                                pos = i
                            End If
                        Next
                    Else
                        Dim pointx As Double = -999999
                        For i = 0 To _beoptCase.OptimalPoints.Count - 1
                            If _beoptCase.OptimalPoints(i).X(_currentXaxisMetric) > pointx Then
                                pointx = _beoptCase.OptimalPoints(i).X(_currentXaxisMetric)
                                pos = i
                            End If
                        Next
                    End If

                    _beoptCase.OptimalPoints(pos).IsSelected = True
                    If (Not _beoptCase.OptimalPoints(pos).Equals(_beoptCase.RefOutputPoint)) Then _beoptCase.RefOutputPoint.IsAutoSelected = True 'This is an optimal design

                Else
                    If tscbSelect.Text.Equals(StartStr) Then 'StartStr
                        Dim ptStarting As OutputPoint = _beoptCase.OptimalPoints(0)
                        ptStarting.IsSelected = True
                        If Not ptStarting.Equals(_beoptCase.RefOutputPoint) Then _beoptCase.RefOutputPoint.IsAutoSelected = True 'This is an optimal design
                    ElseIf tscbSelect.Text.StartsWith(OptimalStr) Then 'OptimalStr
                        ' "Optimal #3" becomes "3" and selects OptimalPoints(3), matching the
                        ' numbering PopulateSelectCombo uses.
                        Dim pos As Integer = Integer.Parse(tscbSelect.Text.Replace(OptimalStr, ""))
                        Dim ptOptimal As OutputPoint = _beoptCase.OptimalPoints(pos)
                        If ptOptimal IsNot Nothing Then
                            ptOptimal.IsSelected = True
                            If Not ptOptimal.Equals(_beoptCase.RefOutputPoint) Then _beoptCase.RefOutputPoint.IsAutoSelected = True 'This is an optimal design
                        End If
                    Else
                        ' The remaining entries are tick labels; Val reads the leading number, so
                        ' "40 kWh" gives 40.
                        Dim targetX As Double = Val(tscbSelect.Text)
                        Dim targetPt As OutputPoint = GetOutputPointFromVal(targetX, isMinimize)
                        If targetPt IsNot Nothing Then
                            targetPt.IsSelected = True
                            If Not targetPt.Equals(_beoptCase.RefOutputPoint) Then _beoptCase.RefOutputPoint.IsAutoSelected = True 'This is an optimal design
                        End If
                    End If
                End If

            Else 'mode = case
                ' Index 0 is "All Points" when that entry exists. With exactly two points they
                ' become the first and second points; with more, the first becomes the active
                ' point. Every point is selected.
                If tscbSelect.SelectedIndex = 0 And _beoptCase.OutputPoints.Count <= BEoptCommon.Properties.Settings.Default.MaxSelectedDesigns Then
                    'All points
                    For i = 0 To _beoptCase.OutputPoints.Count - 1
                        If _beoptCase.OutputPoints.Count = 2 Then
                            If i = 0 Then
                                _beoptCase.OutputPoints(i).IsFirstPoint = True
                            Else
                                _beoptCase.OutputPoints(i).IsSecondPoint = True
                            End If
                        Else
                            If i = 0 And _beoptCase.OutputPoints.Count > 1 Then
                                _beoptCase.OutputPoints(i).IsActive = True
                            End If
                        End If
                        _beoptCase.OutputPoints(i).IsSelected = True
                    Next
                Else

                    'Specific points - 0 based
                    Dim offset As Integer = 0
                    ' Skips the "All Points" entry when it is listed; for example, with
                    ' MaxSelectedDesigns 10 and 5 points, index 3 selects OutputPoints(2).
                    If _beoptCase.OutputPoints.Count <= BEoptCommon.Properties.Settings.Default.MaxSelectedDesigns Then offset = 1

                    For i = 0 To _beoptCase.OutputPoints.Count - 1
                        If tscbSelect.SelectedIndex = i + offset Then _beoptCase.OutputPoints(i).IsSelected = True
                    Next

                    ' When the reference is not the chosen point, it is marked auto-selected.
                    If Not _beoptCase.RefOutputPoint.IsSelected Then
                        _beoptCase.RefOutputPoint.IsAutoSelected = True
                    End If

                End If
            End If

            If Not _suppressOutputPointsChangedEvent Then

                'Refresh Output control
                Dim args As New SelectedOutputPointsChangedEventArgs With {
                    .XMetric = _currentXaxisMetric,
                    .YMetric = _currentYaxisMetric
                }
                ' Passes Me as the sender; the chart-change handler above returns early for
                ' senders of this type.
                _outputControl.OnSelectedOutputPointsChanged(Me, args)

            End If

        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

End Class
