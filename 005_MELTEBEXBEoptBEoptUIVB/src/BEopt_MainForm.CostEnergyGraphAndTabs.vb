' Forwards the cost/energy graph commands from the main form's menus to the energy-savings chart
' control of the selected case tab, reopens recent project files, and keeps the case tab strip in
' step with the project. Each handler logs the UI event first and routes any exception to
' ErrorDisplayForm.ShowError, so nothing escapes to the message loop. The graph commands act on
' _selectedTab, which TbCases_SelectedIndexChanged sets when the tab changes. During a tab change,
' Deselecting saves the outgoing tab's view and hides its option control, Selecting may cancel the
' change while simulations run, and SelectedIndexChanged then records the new case and refreshes
' the view and menus.
Imports System.IO
Imports NLog
Imports VB = Microsoft.VisualBasic
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.CommonMethods
Imports MELTEBEX.BEopt.ObjLibCS

Partial Public Class BEopt_MainForm
    Inherits System.Windows.Forms.Form

#Region "Event Handlers"

    ''' <summary>
    ''' The main form has its own copy of each chart menu command, and each copy forwards to the
    ''' chart control's handler on the selected tab. Nothing is passed as sender and arguments, so
    ''' those chart handlers must work without them.
    ''' </summary>
    Private Sub EnergyRelatedCostsNetPresentValueToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnergyRelatedCostsNetPresentValueToolStripMenuItem.Click
        Try
            ' The event is logged before forwarding, so the log still records the click if the
            ' chart call throws.
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.EnergyRelatedCostsNetPresentValueToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub EnergyRelatedCostsLifeCycleCostToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnergyRelatedCostsLifeCycleCostToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.EnergyRelatedCostsLifeCycleCostToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub SimplePaybackyrsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimplePaybackyrsToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.SimplePaybackyrsToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ModifiedPaybackyrsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModifiedPaybackyrsToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            ' The form's item is named Modified Payback, but the chart's handler is named
            ' PaybackModified; the two names differ and both must stay in step.
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.PaybackModifiedyrsToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub LevelizedCostOfEnergykWhToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LevelizedCostOfEnergykWhToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.LevelizedCostOfEnergykWhToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub InternalRateOfReturnToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles internalRateOfReturnToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.InternalRateOfReturnToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ModifiedInternalRateOfReturnToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles modifiedInternalRateOfReturnToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.ModifiedInternalRateOfReturnToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub SiteEnergyConsumptionMBtuyrToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles siteEnergyConsumptionMBtuyrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.SiteEnergyConsumptionMBtuyrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub SiteEnergySavingsMBtuyrToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles siteEnergySavingsMBtuyrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.SiteEnergySavingsMBtuyrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub SiteEnergySavingsyrToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles siteEnergySavingsyrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.SiteEnergySavingsyrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub SourceEnergyConsumptionMBtuyrToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sourceEnergyConsumptionMBtuyrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.SourceEnergyConsumptionMBtuyrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub SourceEnergySavingsMBtuyrToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sourceEnergySavingsMBtuyrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.SourceEnergySavingsMBtuyrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub SourceEnergySavingsyrToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sourceEnergySavingsyrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.SourceEnergySavingsyrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub CO2EmissionsLbsyrToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CO2EmissionsLbsyrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.CO2EmissionsLbsyrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub CO2SavingsLbsyrToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CO2SavingsLbsyrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.CO2SavingsLbsyrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub CO2SavingsyrToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CO2SavingsyrToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.CO2SavingsyrToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub HideGraphPointsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hideGraphPointsToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            ' Unlike the value commands above, this forwards the form's own menu item as sender.
            ' The chart handler therefore gets the item the user clicked on the main menu rather
            ' than one of its own items.
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.HideGraphPointsToolStripMenuItem_Click(hideGraphPointsToolStripMenuItem, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub HideLowerBoundaryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hideLowerBoundaryToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            ' The form's own item is passed as sender here as well, as in the hide-graph-points
            ' command.
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.HideLowerBoundaryToolStripMenuItem_Click(hideLowerBoundaryToolStripMenuItem, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ShowOptionSensitivityToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowOptionSensitivityToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            ' The form item is ShowOptionSensitivity and the chart handler is
            ' ShowOptionSensitivities. The form's item is passed as sender.
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.ShowOptionSensitivitiesToolStripMenuItem_Click(ShowOptionSensitivityToolStripMenuItem, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub SetScaleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetScaleToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            ' The form's SetScale item is passed as sender, matching the other commands that hand
            ' over their menu item.
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.SetScaleToolStripMenuItem_Click(SetScaleToolStripMenuItem, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub CopyImageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyImageToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.CopyImageToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' ToolStripMenuItem4 has no descriptive name; by its code it is the Copy command for the
    ''' chart.
    ''' </summary>
    Private Sub ToolStripMenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.CopyToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' ToolStripMenuItem5 forwards to the chart's ExportData handler.
    ''' </summary>
    Private Sub ToolStripMenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem5.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.ExportDataToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This forwards to the chart's CopyData handler, which is separate from the Copy command
    ''' above.
    ''' </summary>
    Private Sub CopyDataToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyDataToolStripMenuItem1.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.CopyDataToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This forwards to the chart's help handler with no sender, like the other forwarding
    ''' commands.
    ''' </summary>
    Private Sub HelpToolStripMenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem3.Click
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.HelpToolStripMenuItem_Click(Nothing, Nothing)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' There is no Handles clause, so this runs only for recent-file menu items that get it
    ''' attached at run time. Each item's Text holds the file path.
    ''' </summary>
    Private Sub RecentFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            Dim mi As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            ' Menu text shows a single "&" as "&&", because a lone "&" marks a mnemonic. Replacing
            ' "&&" with "&" gives back the real path, so "C:\R&&D\a.beopt" in the menu becomes
            ' "C:\R&D\a.beopt" on disk. Every use of the path below repeats this replacement.
            If File.Exists(mi.Text.Replace("&&", "&")) Then
                ' A True result from the save prompt means the user backed out, so the current
                ' project stays open and nothing is loaded.
                If PromptSaveIfDirtyProject() Then
                    Return
                End If

                OpenProject(mi.Text.Replace("&&", "&"), False)
            Else
                MessageBox.Show(Me, "File '" & mi.Text.Replace("&&", "&") & "' not found.", "File Unavailable", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' A missing file is dropped from the recent list, and the menu is rebuilt at once
                ' so the dead entry disappears.
                RecentFileList.Remove(mi.Text.Replace("&&", "&"))
                RefreshRecentFilesMenu()
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This fires for every tab page added to the case tab control.
    ''' </summary>
    Private Sub TbCases_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles tbCases.ControlAdded
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e))
            ' Adding or removing a tab changes how many cases exist, so both handlers recompute
            ' whether Delete Case is enabled.
            SetDeleteCaseEnabled()
            ' When the first tab arrives it is the only case, so tab 0's case becomes the current
            ' case right away.
            If tbCases.TabPages.Count = 1 Then
                BEoptProject.CurrentlySelectedCase = CaseFromTabNum(0)
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TbCases_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles tbCases.ControlRemoved
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e))
            SetDeleteCaseEnabled()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This runs before a tab becomes selected. Setting e.Cancel keeps the current tab.
    ''' </summary>
    Private Sub TbCases_Selecting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles tbCases.Selecting
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e))
            ' A Nothing TabPage has no case to prepare, so the handler does nothing.
            If e.TabPage Is Nothing Then Return
            ' While the run manager is Running, switching tabs is blocked unless
            ' _allowCaseSwitchWhileRunningSims is set. The plain And evaluates both sides.
            If _allowCaseSwitchWhileRunningSims = False And RunMgr.State = CommonEnums.RunMgrState.Running Then
                e.Cancel = True
                Return
            End If

            ' _caseTabNumToSelect holds a pending redirect to another tab, and 0 means none is
            ' pending, so tab 0 can't be requested this way. The field is cleared before SelectTab
            ' because SelectTab raises Selecting again, and the nested call must find nothing
            ' pending. For example, a value of 2 becomes 0, then SelectTab(2) runs.
            If _caseTabNumToSelect > 0 Then
                Dim tabNumToSelect As Integer = _caseTabNumToSelect
                _caseTabNumToSelect = 0
                tbCases.SelectTab(tabNumToSelect)
            End If

            ' The incoming tab's GL control is made current, so later OpenGL calls draw into that
            ' tab's context and not into the tab being left.
            CType(e.TabPage, CaseTabPage).GeoControl.GlControl1.MakeCurrent()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This runs for the tab being left, before the new tab is selected.
    ''' </summary>
    Private Sub TbCases_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles tbCases.Deselecting
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender) + ToBEoptString(e))
            ' The outgoing tab's view is saved first, while that tab is still the selected one.
            ' Only after that is its option control hidden. Mono also raises this when the first
            ' tab is added, with no outgoing tab.
            If e.TabPage IsNot Nothing Then
                SetLastTabView()
                CType(e.TabPage, CaseTabPage).OptionControl.Visible = False
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This fires after the selection has changed. It sets _selectedTab, which the forwarding menu
    ''' handlers above rely on.
    ''' </summary>
    Private Sub TbCases_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbCases.SelectedIndexChanged
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            ' The index is checked against the project's case count as well as against -1. For
            ' example, with 3 cases an index of 3 or -1 clears the current case and skips every
            ' refresh below.
            If (tbCases.SelectedIndex < 0) Or (tbCases.SelectedIndex > (BEoptProject.Cases.Count - 1)) Then
                BEoptProject.CurrentlySelectedCase = Nothing
                Return
            End If

            ' _selectedTab and CurrentlySelectedCase are set before any refresh, because the calls
            ' below read the selected case.
            _selectedTab = CType(tbCases.SelectedTab, CaseTabPage)
            BEoptProject.CurrentlySelectedCase = SelectedCase
            ' The new case's renderer context is made current before Redraw, so the geometry draws
            ' into that case's control.
            SelectedCase.DwgGeo.DwgRenderer.RenControl.MakeCurrent()
            ' During a drag that reorders tabs, the view and menus are not refreshed. Instead
            ' every case's DisplayOrder is renumbered from its tab position; tabs A,B,C dragged to
            ' B,A,C give B 0, A 1 and C 2.
            If tbCases.isReorderingTabs = False Then
                _selectedTab.GeoControl.Redraw()
                SetView(SelectedCase)
                ' The tab pages show and hide before _selectedTab is set, so the output menus are
                ' set again for it.
                HandleOutputScreenDisplayed(Nothing, Nothing)
                ' Menu checks and enabled states are rebuilt from the newly selected case, because
                ' each case can be in a different analysis mode and output state.
                SetAnalysisModeMenuChecks()
                SetOutputButtonAndGraphMenu()
                SetClearEnabledState()
                SetAnalysisModeEnabledState()
                ' The three graph-menu sync calls copy the new case's graph settings onto the
                ' form's menus, so the forwarding commands above match what the chart shows.
                SyncCostEnergyGraphMenuStates(SelectedCase, False)
                SyncEndUseGraphMenuStates(SelectedCase, False)
                SyncOptionsGraphMenuStates(SelectedCase, False)
                ' The status bar's X and Y readout is refreshed for the new case's output point.
                UpdateOutputPointXandYvaluesInStatusBar()
            Else
                ' This loop covers every tab, so DisplayOrder stays a dense 0-based sequence that
                ' matches the tab strip.
                For i = 0 To tbCases.TabPages.Count - 1
                    CaseFromTabNum(i).DisplayOrder = i
                Next
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' There is no Handles clause, so this runs only where it is attached at run time. It relabels
    ''' the tabs and refreshes the analysis-mode menu checks.
    ''' </summary>
    Private Sub HandleAnalysisModeChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            SetTabLabels()
            SetAnalysisModeMenuChecks()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' This event handler has no Handles clause. It passes the work to the
    ''' HandleApplicationTypeChanged overload that takes a tab, giving it the currently selected
    ''' tab.
    ''' </summary>
    Private Sub HandleApplicationTypeChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            UIEventLogger.LogUIEvent("sender: " + ToBEoptString(sender))
            HandleApplicationTypeChanged(_selectedTab)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

#End Region

End Class
