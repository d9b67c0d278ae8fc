' Manages the case tabs on the main form. It builds a tab page for each case and links events
' between the case, the page's child controls and the form's handlers. It chooses which sub-view a
' tab shows. It keeps the form's graph menus in step with the chart context menus across all tabs.
' CreateNewTabPage detaches the case's form-level handlers while the page is added, calls those
' handlers once by hand, and then subscribes everything after clearing it through
' RemoveEventHandlers. The Sync methods push one case's chart settings onto every other tab and
' then copy that chart's menu state into the main menu. These methods share _selectedTab,
' _lastTabView and SelectedCase, so the selected tab must be set before the view, label and
' status-bar helpers run.
Imports DotNetBarCS = DevComponents.DotNetBar
Imports SSCdotNET
Imports System.Drawing.Printing
Imports MELTEBEX.BEopt.ObjLib.ChartUtility.SeriesNames
Imports MELTEBEX.BEopt.ObjLib.CostEnergyPointLib
Imports MELTEBEX.BEopt.UICS
Imports System.Math
Imports MELTEBEX.BEopt.ObjLib
Imports System.Threading
Imports MELTEBEX.BEopt.ObjLib.Properties
Imports MELTEBEX.BEopt.BEoptCommon

Partial Public Class BEopt_MainForm
    Inherits System.Windows.Forms.Form
    Implements IMainForm


    ''' <summary>
    ''' Builds and wires a tab page for caseObj. The steps must run in order: detach handlers, add
    ''' the page, pick a view, call the handlers by hand, then subscribe. The page goes last in
    ''' tbCases. When selectTab is False, the page is added but the current selection and its view
    ''' are kept.
    ''' </summary>
    Private Sub CreateNewTabPage(ByVal caseObj As ObjLibCS.BEoptCase, ByVal CaseForNewProject As Boolean, Optional selectTab As Boolean = True)
        'Temporarily remove event handlers called AnalyisisMode, CaseHasOutput, ApplicationType changed, as adding tab page sets the active
        'tab, which triggers EventArgs. AnalysisMode & CaseHasOutput will later change.
        RemoveHandler caseObj.AnalysisModeChanged, AddressOf HandleAnalysisModeChanged
        RemoveHandler caseObj.CaseHasOutputChanged, AddressOf HandleCaseHasOutputChanged
        RemoveHandler caseObj.ApplicationTypeChanged, AddressOf HandleApplicationTypeChanged

        'Create and activate new tab
        Dim newPage As New CaseTabPage(caseObj, CaseForNewProject, tbCases.Width, tbCases.Height, Me.Font)
        ' Layout is suspended and the option control's VisibleChanged handler is detached while
        ' the page is added and possibly shown and hidden. This keeps those temporary visibility
        ' flips from reaching that handler. The handler is attached again once the page exists.
        newPage.SuspendLayout()
        RemoveHandler newPage.OptionControl.VisibleChanged, AddressOf newPage.OptionControl.OptionControl_VisibleChanged
        tbCases.TabPages.Add(newPage)
        ' Windows Forms creates a page as it is added, so the geometry control's Load sets up its
        ' plan view; Mono adds the page hidden and creates it only once it is shown.
        If Not newPage.Created Then
            newPage.Show()
            newPage.Hide()
        End If
        AddHandler newPage.OptionControl.VisibleChanged, AddressOf newPage.OptionControl.OptionControl_VisibleChanged
        newPage.ResumeLayout()
        ' _selectedTab takes whatever tab is selected right after the add and before the explicit
        ' selection below. The later selection change updates it again through the tab control's
        ' events.
        _selectedTab = tbCases.SelectedTab

        'Set tab label
        newPage.SetTabLabel(tbCases)

        'Add context menu handler
        newPage.OptionControl.SetContextMenu(cmsOptionManagement)

        ' With selectTab, the view is chosen for the new case and the last index, which is the
        ' page just added, is selected. Otherwise the view is set for the case that stays
        ' selected.
        If selectTab Then
            SetView(caseObj) 'Set view. Should call SelectedIndexChanged event, which calls AnalysisModeChanged event here.
            tbCases.SelectedIndex = tbCases.TabPages.Count - 1
        Else
            SetView(SelectedCase) 'Set view. Should call SelectedIndexChanged event, which calls AnalysisModeChanged event here.
        End If

        'Call event handlers
        HandleAnalysisModeChanged(Me, New EventArgs)
        HandleApplicationTypeChanged(newPage)
        HandleCaseHasOutputChanged(caseObj)
        HandleOutputScreenDisplayed(Nothing, Nothing)

        'Refresh geometry
        For Each d As ObjLibCS.BEoptDesign In caseObj.Designs
            ' Each design's geometry is refreshed only after the page exists, so any geometry
            ' changes have a page to land on.
            d.RefreshGeometry()
        Next

        'Add Event handlers
        RemoveEventHandlers(newPage, caseObj)
        AddHandler caseObj.AnalysisModeChanged, AddressOf HandleAnalysisModeChanged
        AddHandler caseObj.CaseHasOutputChanged, AddressOf HandleCaseHasOutputChanged
        AddHandler caseObj.ApplicationTypeChanged, AddressOf HandleApplicationTypeChanged
        ' AnalysisModeChanged gets both the form handler and the page handler. Delegates run in
        ' subscription order, so the form handler runs first.
        AddHandler caseObj.AnalysisModeChanged, AddressOf newPage.AnalysisModeChangedHandler
        AddHandler caseObj.ReferenceBuildingChanged, AddressOf newPage.ReferenceBuildingChangedHandler
        AddHandler caseObj.DesignsChanged, AddressOf newPage.DesignsChangedHandler
        AddHandler caseObj.ApplicationTypeChanged, AddressOf newPage.ApplicationTypeChangedHandler
        AddHandler caseObj.DwgGeo.GeometryChanged, AddressOf newPage.GeometryChangedHandler
        AddHandler newPage.CreateBEoptCase, AddressOf NewCase
        AddHandler newPage.ClearBEoptCase, AddressOf ClearCaseHandler
        AddHandler newPage.NewBEoptCaseObjectCreated, AddressOf HandleNewBEoptCaseObjectCreated
        AddHandler newPage.GeoControl.StatusMessage, AddressOf HandleStatusBarMessages
        AddHandler newPage.SiteControl.EPWdownloaded, AddressOf UpdateAllWeatherDropdowns
        AddHandler newPage.SiteControl.CustomRateUpdated, AddressOf UpdateAllCustomRateDropdowns
        AddHandler newPage.SiteControl.ProjInfoVisibilityChanged, AddressOf UpdateAllSiteControlProjectInfos
        AddHandler newPage.CaseOutputToolStripControl.TimeseriesOutputClicked, AddressOf newPage.RunTimeseriesOutputHandler
        AddHandler newPage.CaseOutputToolStripControl.OutputScreenDisplayed, AddressOf HandleOutputScreenDisplayed
        AddHandler newPage.CaseOutputToolStripControl.ExportPointsClicked, AddressOf newPage.ExportPointsClickedHandler
        AddHandler newPage.CaseOutputToolStripControl.GenerateSimulationInputFilesClicked, AddressOf GenerateSimulationInputFilesToolStripMenuItem_Click
        AddHandler newPage.OutputControl.bEoptEfficiencyCostsChartControl1.OnMenuStateChanged, AddressOf SyncOptionsGraphMenuStates
        AddHandler newPage.OutputControl.bEoptEndUseChartControl1.OnMenuStateChanged, AddressOf SyncEndUseGraphMenuStates
        AddHandler newPage.OutputControl.bEoptEnergySavingsChartControl1.OnMenuStateChanged, AddressOf SyncCostEnergyGraphMenuStates
        AddHandler newPage.OutputControl.SelectedOutputPointsChanged, AddressOf SelectedOutputPointChangedHandler
        AddHandler newPage.OutputControl.CostEnergyAxisChanged, AddressOf CostEnergyAxisChangedHandler
    End Sub

    ''' <summary>
    ''' Detaches every subscription that CreateNewTabPage makes, one for one. Any handler added
    ''' there must also be removed here, or a rebuilt tab would receive that event twice.
    ''' </summary>
    Private Sub RemoveEventHandlers(ByVal ctab As CaseTabPage, ByVal caseObj As ObjLibCS.BEoptCase)
        RemoveHandler caseObj.AnalysisModeChanged, AddressOf HandleAnalysisModeChanged
        RemoveHandler caseObj.CaseHasOutputChanged, AddressOf HandleCaseHasOutputChanged
        RemoveHandler caseObj.ApplicationTypeChanged, AddressOf HandleApplicationTypeChanged
        RemoveHandler caseObj.AnalysisModeChanged, AddressOf ctab.AnalysisModeChangedHandler
        RemoveHandler caseObj.ReferenceBuildingChanged, AddressOf ctab.ReferenceBuildingChangedHandler
        RemoveHandler caseObj.DesignsChanged, AddressOf ctab.DesignsChangedHandler
        RemoveHandler caseObj.ApplicationTypeChanged, AddressOf ctab.ApplicationTypeChangedHandler
        RemoveHandler caseObj.DwgGeo.GeometryChanged, AddressOf ctab.GeometryChangedHandler
        RemoveHandler ctab.CreateBEoptCase, AddressOf NewCase
        RemoveHandler ctab.ClearBEoptCase, AddressOf ClearCaseHandler
        RemoveHandler ctab.NewBEoptCaseObjectCreated, AddressOf HandleNewBEoptCaseObjectCreated
        RemoveHandler ctab.GeoControl.StatusMessage, AddressOf HandleStatusBarMessages
        RemoveHandler ctab.SiteControl.EPWdownloaded, AddressOf UpdateAllWeatherDropdowns
        RemoveHandler ctab.SiteControl.CustomRateUpdated, AddressOf UpdateAllCustomRateDropdowns
        RemoveHandler ctab.SiteControl.ProjInfoVisibilityChanged, AddressOf UpdateAllSiteControlProjectInfos
        RemoveHandler ctab.CaseOutputToolStripControl.TimeseriesOutputClicked, AddressOf ctab.RunTimeseriesOutputHandler
        RemoveHandler ctab.CaseOutputToolStripControl.OutputScreenDisplayed, AddressOf HandleOutputScreenDisplayed
        RemoveHandler ctab.CaseOutputToolStripControl.ExportPointsClicked, AddressOf ctab.ExportPointsClickedHandler
        RemoveHandler ctab.CaseOutputToolStripControl.GenerateSimulationInputFilesClicked, AddressOf GenerateSimulationInputFilesToolStripMenuItem_Click
        RemoveHandler ctab.OutputControl.bEoptEfficiencyCostsChartControl1.OnMenuStateChanged, AddressOf SyncOptionsGraphMenuStates
        RemoveHandler ctab.OutputControl.bEoptEndUseChartControl1.OnMenuStateChanged, AddressOf SyncEndUseGraphMenuStates
        RemoveHandler ctab.OutputControl.bEoptEnergySavingsChartControl1.OnMenuStateChanged, AddressOf SyncCostEnergyGraphMenuStates
        RemoveHandler ctab.OutputControl.SelectedOutputPointsChanged, AddressOf SelectedOutputPointChangedHandler
        RemoveHandler ctab.OutputControl.CostEnergyAxisChanged, AddressOf CostEnergyAxisChangedHandler
    End Sub

    ''' <summary>
    ''' Records which sub-view of _selectedTab is showing, checked in a fixed order: geometry, site,
    ''' options, output. The first visible one wins. If none is visible or the controls are Nothing,
    ''' it falls back to GEOMETRY. _selectedTab itself must not be Nothing.
    ''' </summary>
    Private Sub SetLastTabView()
        If _selectedTab.GeoControl IsNot Nothing AndAlso _selectedTab.GeoControl.Visible() Then
            _lastTabView = TabViewEnum.GEOMETRY
        ElseIf _selectedTab.SiteControl IsNot Nothing AndAlso _selectedTab.SiteControl.Visible() Then
            _lastTabView = TabViewEnum.SITE
        ElseIf _selectedTab.OptionControl IsNot Nothing AndAlso _selectedTab.OptionControl.Visible() Then
            _lastTabView = TabViewEnum.OPTIONS
        ElseIf _selectedTab.OutputControl IsNot Nothing AndAlso _selectedTab.OutputControl.Visible() Then
            _lastTabView = TabViewEnum.OUTPUT
        Else
            _lastTabView = TabViewEnum.GEOMETRY
        End If
    End Sub

    ''' <summary>
    ''' Restores _lastTabView by replaying the matching toolbar click handler with empty sender and
    ''' arguments.
    ''' </summary>
    Private Sub SetView(ByVal aCase As ObjLibCS.BEoptCase)
        'Sets the view to the last tab view
        If Not aCase.HasOutput And _lastTabView = TabViewEnum.OUTPUT Then
            TsbGeometry_Click(Nothing, Nothing)
            Exit Sub
        End If

        Select Case _lastTabView
            Case TabViewEnum.GEOMETRY
                TsbGeometry_Click(Nothing, Nothing)
            Case TabViewEnum.OPTIONS
                TsbOptions_Click(Nothing, Nothing)
            Case TabViewEnum.SITE
                TsbSite_Click(Nothing, Nothing)
            Case TabViewEnum.OUTPUT
                TsbOutput_Click(Nothing, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Creates a case from the toolbar or from a tab's CreateBEoptCase event and gives it its own
    ''' tab. It refuses once the tab count reaches 20.
    ''' </summary>
    Private Sub NewCase()
        If tbCases.TabPages.Count = 20 Then
            MessageBox.Show("You cannot create more than 20 cases in a BEopt project.", "BEopt", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor 'Put it here to have it snap to wait cursor quicker (although the tabpage is disabled before run)
        'Coming from the toolstrip: Make sure the dropdown goes away and focus moves to the previously selected item.
        MoveFocus()

        ' The new case is built from the default weather file setting, with the currently selected
        ' case passed as the second argument.
        Dim newCaseObj As ObjLibCS.BEoptCase = ObjLibCS.BEoptProject.CreateCase(BEoptCommon.Properties.Settings.Default.DefaultWeatherFile, SelectedCase)
        ' CaseForNewProject is False and selectTab is True, so the new tab becomes the selected
        ' one. Its case-level handlers are added after the page is wired.
        CreateNewTabPage(newCaseObj, False, True)
        AddHandlersForBEoptCase(newCaseObj)
        SetRunButtonsVisibility()

        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Serves both Clear menu items and each tab's ClearBEoptCase event, which CreateNewTabPage
    ''' wires here. Every route clears only the selected case.
    ''' </summary>
    Private Sub ClearCaseHandler() Handles ClearToolStripMenuItem.Click, ClearToolStripMenuItem1.Click
        ClearCase()
    End Sub
    ''' <summary>
    ''' Asks for confirmation first. Answering No changes nothing. With clearAllCases, ClearOutput
    ''' is called on every tab's case in tab order.
    ''' </summary>
    Private Sub ClearCase(Optional ByVal clearAllCases As Boolean = False)

        If clearAllCases Then
            If MsgBox("Are you sure you wish to discard output from all cases with output?", MsgBoxStyle.YesNo, "Clear cases") = MsgBoxResult.Yes Then
                Cursor.Current = Cursors.WaitCursor 'Put it here to have it snap to wait cursor quicker

                For i As Integer = 0 To tbCases.TabPages.Count - 1
                    Dim case0 As ObjLibCS.BEoptCase = CaseFromTabNum(i)
                    ' Only the last case is told to set focus. For example, with three tabs only i
                    ' = 2 passes True.
                    Dim setFocus As Boolean = (i = tbCases.TabPages.Count - 1)
                    case0.ClearOutput(setFocus)
                Next

                Cursor.Current = Cursors.Default
            End If
        Else
            If MsgBox("Are you sure you wish to discard output from the current case?", MsgBoxStyle.YesNo, "Clear case") = MsgBoxResult.Yes Then
                Cursor.Current = Cursors.WaitCursor 'Put it here to have it snap to wait cursor quicker

                SelectedCase.ClearOutput(True)

                Cursor.Current = Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' This one-argument form matches the chart's OnMenuStateChanged event. It always also updates
    ''' the other cases.
    ''' </summary>
    Private Sub SyncOptionsGraphMenuStates(ByVal aCase As ObjLibCS.BEoptCase)
        SyncOptionsGraphMenuStates(aCase, True)
    End Sub

    ''' <summary>
    ''' The case's settings become the shared state. Every other tab's efficiency-cost chart takes
    ''' the case's metric, incremental-cost and differences-only values. Then the main Options Graph
    ''' menu is rebuilt from this case's chart menu. A case with no tab or no output control does
    ''' nothing.
    ''' </summary>
    Private Sub SyncOptionsGraphMenuStates(ByVal aCase As ObjLibCS.BEoptCase, ByVal SyncOtherCases As Boolean)
        Dim tab As CaseTabPage = CaseTabPageFromCase(aCase)
        If tab Is Nothing Then
            Exit Sub
        End If

        If tab.OutputControl Is Nothing Then
            Exit Sub
        End If

        If SyncOtherCases Then
            For tabnum As Integer = 0 To tbCases.TabPages.Count - 1
                Dim tab1 As CaseTabPage = CaseTabPageFromTabNum(tabnum)
                ' Tabs are told apart by their ParentCase. The source case's own chart is left
                ' alone because its state is the source.
                If Not tab1.ParentCase.Equals(aCase) Then 'Update all other cases that have their graphs out of sync with the control
                    tab1.OutputControl.bEoptEfficiencyCostsChartControl1.SetOptionsMetric(aCase.OptionsMetric, False)
                    tab1.OutputControl.bEoptEfficiencyCostsChartControl1.SetUseIncrementalCosts(aCase.OptionsUseIncrementalCosts, False)
                    tab1.OutputControl.bEoptEfficiencyCostsChartControl1.SetShowDifferencesOnly(aCase.OptionsShowDifferencesOnly, False)
                End If
            Next
        End If

        ' The main menu copies the context menu of the source tab's chart, not of the chart on the
        ' tab that is showing.
        SyncOutputGraphMenuStates(OptionsGraphToolStripMenuItem, tab.OutputControl.bEoptEfficiencyCostsChartControl1.ContextMenuStrip)
    End Sub

    Private Sub SyncEndUseGraphMenuStates(ByVal aCase As ObjLibCS.BEoptCase)
        SyncEndUseGraphMenuStates(aCase, True)
    End Sub

    ''' <summary>
    ''' Works like the options version for the end-use chart. It spreads five display settings, read
    ''' from the case's EndUse properties.
    ''' </summary>
    Private Sub SyncEndUseGraphMenuStates(ByVal aCase As ObjLibCS.BEoptCase, ByVal SyncOtherCases As Boolean)
        Dim tab As CaseTabPage = CaseTabPageFromCase(aCase)
        If tab Is Nothing Then
            Exit Sub
        End If

        If tab.OutputControl Is Nothing Then
            Exit Sub
        End If

        If SyncOtherCases Then
            For tabnum As Integer = 0 To tbCases.TabPages.Count - 1
                Dim tab1 As CaseTabPage = CaseTabPageFromTabNum(tabnum)
                If Not tab1.ParentCase.Equals(aCase) Then 'Update all other cases that have their graphs out of sync with the control
                    tab1.OutputControl.bEoptEndUseChartControl1.SetMetric(aCase.EndUseMetric, False)
                    tab1.OutputControl.bEoptEndUseChartControl1.SetAggregate(aCase.EndUseAggregate, False)
                    tab1.OutputControl.bEoptEndUseChartControl1.SetShowDataLabels(aCase.EndUseShowDataLabels, False)
                    tab1.OutputControl.bEoptEndUseChartControl1.SetShowProduction(aCase.EndUseShowProduction, False)
                    tab1.OutputControl.bEoptEndUseChartControl1.SetShowConstantEndUses(aCase.EndUseShowConstantEndUses, False)
                End If
            Next
        End If

        SyncOutputGraphMenuStates(EndUseGraphToolStripMenuItem, tab.OutputControl.bEoptEndUseChartControl1.ContextMenuStrip)
    End Sub

    Private Sub SyncCostEnergyGraphMenuStates(ByVal aCase As ObjLibCS.BEoptCase)
        SyncCostEnergyGraphMenuStates(aCase, True)
    End Sub

    ''' <summary>
    ''' Works like the other sync methods, except the five cost-energy settings are read from the
    ''' source tab's chart control instead of the case object.
    ''' </summary>
    Private Sub SyncCostEnergyGraphMenuStates(ByVal aCase As ObjLibCS.BEoptCase, ByVal SyncOtherCases As Boolean)
        Dim tab As CaseTabPage = CaseTabPageFromCase(aCase)
        If tab Is Nothing Then
            Exit Sub
        End If

        If tab.OutputControl Is Nothing Then
            Exit Sub
        End If

        If SyncOtherCases Then
            For tabnum As Integer = 0 To tbCases.TabPages.Count - 1
                Dim tab1 As CaseTabPage = CaseTabPageFromTabNum(tabnum)
                If Not tab1.ParentCase.Equals(aCase) Then 'Update all other cases that have their graphs out of sync with the control
                    tab1.OutputControl.bEoptEnergySavingsChartControl1.SetXaxis(tab.OutputControl.bEoptEnergySavingsChartControl1.XAxisMetric, False)
                    tab1.OutputControl.bEoptEnergySavingsChartControl1.SetYaxis(tab.OutputControl.bEoptEnergySavingsChartControl1.YAxisMetric, False)
                    tab1.OutputControl.bEoptEnergySavingsChartControl1.SetShowGraphPoints(tab.OutputControl.bEoptEnergySavingsChartControl1.ShowGraphPoints, False)
                    tab1.OutputControl.bEoptEnergySavingsChartControl1.SetShowOptionSensitivity(tab.OutputControl.bEoptEnergySavingsChartControl1.ShowOptionSensitivity, False)
                    tab1.OutputControl.bEoptEnergySavingsChartControl1.SetShowLowerBoundary(tab.OutputControl.bEoptEnergySavingsChartControl1.ShowLowerBoundary, False)
                End If
            Next
        End If

        SyncOutputGraphMenuStates(CostEnergyGraphToolStripMenuItem, tab.OutputControl.bEoptEnergySavingsChartControl1.ContextMenuStrip)
    End Sub

    ''' <summary>
    ''' Pairs top-level main-menu items with context-menu items whose Text is exactly equal, then
    ''' copies state within each pair. Separators and other non-menu items on either side are
    ''' skipped. Text that differs, even by an ampersand, does not pair.
    ''' </summary>
    Private Sub SyncOutputGraphMenuStates(ByVal mainFormToolStrip As ToolStripMenuItem, ByVal contextMenuStrip As ContextMenuStrip)
        For Each item As Object In mainFormToolStrip.DropDownItems
            Dim tsmi As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
            If tsmi IsNot Nothing Then
                For Each itemGraph As Object In contextMenuStrip.Items
                    Dim tsmiGraph As ToolStripMenuItem = TryCast(itemGraph, ToolStripMenuItem)
                    If tsmiGraph IsNot Nothing Then
                        If tsmi.Text = tsmiGraph.Text Then
                            SyncOutputGraphMenuStates(tsmi, tsmiGraph)
                        End If
                    End If
                Next
            End If

        Next

    End Sub

    ''' <summary>
    ''' For each matching child, Checked is copied and Visible takes the graph item's Available.
    ''' Visible reads False while a context menu is closed, while Available keeps the item's
    ''' intended state. It recurses only where both items have children, so extra levels on one side
    ''' are ignored.
    ''' </summary>
    Private Sub SyncOutputGraphMenuStates(ByVal mainFormMenuItem As ToolStripMenuItem, ByVal outputGraphMenuItem As ToolStripMenuItem)
        For Each item As Object In mainFormMenuItem.DropDownItems
            Dim tsmi As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
            If tsmi IsNot Nothing Then
                For Each itemGraph As Object In outputGraphMenuItem.DropDownItems
                    Dim tsmiGraph As ToolStripMenuItem = TryCast(itemGraph, ToolStripMenuItem)
                    If tsmiGraph IsNot Nothing Then
                        If tsmi.Text = tsmiGraph.Text Then
                            tsmi.Checked = tsmiGraph.Checked
                            tsmi.Visible = tsmiGraph.Available
                            If tsmi.HasDropDownItems AndAlso tsmiGraph.HasDropDownItems Then
                                SyncOutputGraphMenuStates(tsmi, tsmiGraph)
                            End If
                        End If
                    End If
                Next
            End If

        Next

    End Sub

    ''' <summary>
    ''' Both the axis-change event and the point-selection event funnel into the same status-bar
    ''' refresh.
    ''' </summary>
    Private Sub CostEnergyAxisChangedHandler()
        UpdateOutputPointXandYvaluesInStatusBar()
    End Sub

    Private Sub SelectedOutputPointChangedHandler(ByVal sender As Object, ByVal e As ObjLibCS.SelectedOutputPointsChangedEventArgs)
        UpdateOutputPointXandYvaluesInStatusBar()
    End Sub

    ''' <summary>
    ''' Nothing happens unless the selected tab's cost-energy chart is visible. When it is hidden,
    ''' the previous status text stays.
    ''' </summary>
    Private Sub UpdateOutputPointXandYvaluesInStatusBar()
        'Check to ensure this is the visible chart control before updating the status message
        If Not _selectedTab Is Nothing AndAlso Not _selectedTab.OutputControl Is Nothing AndAlso _
            Not _selectedTab.OutputControl.bEoptEnergySavingsChartControl1 Is Nothing AndAlso _
            _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.Visible Then

            'Also only show if a point is selected and if the simulations are stopped
            If Not SelectedCase Is Nothing AndAlso SelectedCase.NumberOfSelectedOutputPoints = 1 AndAlso Not _runMgrState = 0 Then
                Dim pt As ObjLibCS.OutputPoint = SelectedCase.SelectedOutputPoints(0)
                Dim xmetric As CommonEnums.EnumCostEnergyMetric = _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.XAxisMetric
                Dim ymetric As CommonEnums.EnumCostEnergyMetric = _selectedTab.OutputControl.bEoptEnergySavingsChartControl1.YAxisMetric
                Dim xcostenergymetric As ObjLibCS.OutputCostEnergyMetric = ObjLibCS.OutputCostEnergyMetric.GetMetricFromEnum(xmetric)
                Dim ycostenergymetric As ObjLibCS.OutputCostEnergyMetric = ObjLibCS.OutputCostEnergyMetric.GetMetricFromEnum(ymetric)

                ' Each coordinate is rounded to two decimals and followed by its metric's units.
                ' For example, an X of 1234.567 prints as 1234.57.
                sbr_SelectedPoint.Text = "X: " & String.Format("{0:0.00}", pt.X(xmetric)) & " (" & xcostenergymetric.Units & "), " & _
                                         "Y: " & String.Format("{0:0.00}", pt.Y(ymetric)) & " (" & ycostenergymetric.Units & ")"
            Else
                'Reset
                sbr_SelectedPoint.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clearing is enabled in both menus only when the selected case has output.
    ''' </summary>
    Private Sub SetClearEnabledState()
        ClearToolStripMenuItem.Enabled = SelectedCase.HasOutput
        ClearToolStripMenuItem1.Enabled = SelectedCase.HasOutput
    End Sub

    ''' <summary>
    ''' The three analysis-mode choices in both menus are disabled once the selected case has
    ''' output, and enabled again after it is cleared.
    ''' </summary>
    Private Sub SetAnalysisModeEnabledState()
        DesignModeToolStripMenuItem.Enabled = Not SelectedCase.HasOutput
        DesignModeToolStripMenuItem1.Enabled = Not SelectedCase.HasOutput
        ParametricModeToolStripMenuItem.Enabled = Not SelectedCase.HasOutput
        ParametricModeToolStripMenuItem1.Enabled = Not SelectedCase.HasOutput
        OptimizationModeToolStripMenuItem.Enabled = Not SelectedCase.HasOutput
        OptimizationModeToolStripMenuItem1.Enabled = Not SelectedCase.HasOutput
    End Sub

    ''' <summary>
    ''' Builds the mode's Name plus " Mode" and compares it with each item's text with mnemonic
    ''' ampersands removed. For example, a Name of Parametric matches an item reading
    ''' &amp;Parametric Mode. The match is checked and every other menu item is unchecked.
    ''' </summary>
    Private Sub SetAnalysisModeMenuChecks()
        Dim AppType As String = SelectedCase.AnalysisMode.Name & " Mode"

        For Each item As Object In CaseToolStripMenuItem.DropDownItems
            Dim tsmi As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
            If tsmi IsNot Nothing Then
                If tsmi.Text.Replace("&", "") = AppType Then
                    tsmi.Checked = True
                Else
                    tsmi.Checked = False
                End If
            End If
        Next

        ' The same check is applied to the tab context menu, so both menus show the same mode.
        For Each item As Object In caseTabCntxtMenuStrip.Items
            Dim tsmi As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
            If tsmi IsNot Nothing Then
                If tsmi.Text.Replace("&", "") = AppType Then
                    tsmi.Checked = True
                Else
                    tsmi.Checked = False
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Refreshes the label of every tab in order. Labels are set through each page against tbCases.
    ''' </summary>
    Private Sub SetTabLabels()
        For tabnum As Integer = 0 To tbCases.TabPages.Count - 1
            CaseTabPageFromTabNum(tabnum).SetTabLabel(tbCases)
        Next
    End Sub

    ''' <summary>
    ''' Forwards the floor-area update to the geometry control of the selected tab only.
    ''' _selectedTab must already be set.
    ''' </summary>
    Public Sub UpdateFinishedFloorArea(ByVal TotalFFA As Single) Implements IMainForm.UpdateFinishedFloorArea
        _selectedTab.GeoControl.UpdateFinishedFloorArea(TotalFFA)
    End Sub

    ''' <summary>
    ''' Redraws only the selected tab's geometry control.
    ''' </summary>
    Public Sub UpdateDrawing() Implements IMainForm.UpdateDrawing
        _selectedTab.GeoControl.UpdateDrawing()
    End Sub

    ''' <summary>
    ''' Applies the enabled or disabled output state to each tab whose ParentCase equals aCase. The
    ''' loop visits all tabs, so several tabs sharing one case would all change.
    ''' </summary>
    Private Sub SetControlStatesForRunningSimulations(ByVal aCase As ObjLibCS.BEoptCase, ByVal setDisabled As Boolean)
        For Each ctabpage As CaseTabPage In tbCases.TabPages
            If ctabpage.ParentCase.Equals(aCase) Then
                ctabpage.SetOutputControlStates(setDisabled, Me)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Starting the timer resets _runMsgStr to its first message. Stopping leaves the last message
    ''' in place.
    ''' </summary>
    Private Sub SetRunTimer(ByVal isRunning As Boolean)
        If isRunning Then
            _runMsgStr = "Initializing..."
            runTimer.Start()
        Else
            runTimer.Stop()
        End If
    End Sub

End Class
