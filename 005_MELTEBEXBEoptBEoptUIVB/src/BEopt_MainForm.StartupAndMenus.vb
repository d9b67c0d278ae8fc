Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.ObjLibCS
Imports NLog

''' <summary>
''' The main window's start: its fields, the run manager's events, the local data folders, the
''' command line, and the first project.
''' </summary>
Partial Public Class BEopt_MainForm

    ''' <summary>
    ''' The designer controls are built first, then the logger, the recent-file list and the error
    ''' window. The error window takes the form's Font as it stands after InitializeComponent.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        _logger = LogManager.GetCurrentClassLogger()
        ' Recent files are kept in one setting joined by "|". RemoveEmptyEntries skips blank
        ' pieces: "a.beopt||b.beopt" gives two entries, and an empty setting gives an empty list
        ' rather than one blank name.
        RecentFileList = New List(Of String)(Properties.Settings.Default.RecentFiles.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries))
        _errorWindow = New UICS.Errors(Font)
    End Sub

    ''' <summary>
    ''' Startup runs in a fixed order: parse the command line, apply the local and hidden flags,
    ''' make the data folders, set the processor count, hook the run manager, fill the recent-files
    ''' menu, open or create a project, and only then process the remaining command-line actions.
    ''' The outer Try shows any failure that the inner ones do not handle.
    ''' </summary>
    Private Sub BEopt_MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Try
                ' Invalid arguments are written to standard error for console callers and also
                ' shown in a dialog. The form then closes and Load stops before anything else is
                ' set up.
                CmdLineArgManager.Init()
            Catch ex As CmdLineArgManager.InvalidCmdLineArgs
                Console.Error.WriteLine(ex.Message)
                MessageBox.Show(Me, ex.Message, "BEopt", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Close()
                ' Close does not end this method by itself, so without the Return the rest of Load
                ' would still run on a closing form.
                Return
            End Try
            ' Both flags are read right after Init, before any folder or project is touched.
            ApplicationInfo.IsLocal = CmdLineArgManager.IsLocal()
            If CmdLineArgManager.HideUI() Then
                ' A fully transparent form still loads and handles events, so hidden mode goes
                ' through the same startup as a visible one.
                Me.Opacity = 0
            End If

            SetUpLocalWeatherAndEmissionDirs()
            ' The Site screen lists and saves the user's own rates in this folder.
            CommonMethods.MkDirIfNotExists(IO.Path.Combine(ApplicationInfo.GetTempInputDir(""), Properties.Settings.Default.DataDirectory, "CustomRates"))
            DefaultNumProcs()

            ' The run manager gets this form before any handler is attached. From then on, each of
            ' its events drives a handler on this form, and both progress-label events go to
            ' HandleUpdateProgressLabel.
            RunMgr.Init(Me)
            AddHandler RunMgr.RunMgrCaseChanging, AddressOf HandleRunMgrCaseChanging
            AddHandler RunMgr.RunMgrCaseChanged, AddressOf HandleRunMgrCaseChanged
            AddHandler RunMgr.RunMgrStateChanged, AddressOf HandleRunMgrStateChanged
            AddHandler RunMgr.UpdateErrorWindow, AddressOf HandleErrorMsg
            AddHandler RunMgr.SimStateChanged, AddressOf HandleSimStateChanged
            AddHandler RunMgr.UpdateProgressBar, AddressOf HandleUpdateProgressBar
            AddHandler RunMgr.UpdateProgressLabel, AddressOf HandleUpdateProgressLabel
            AddHandler RunMgr.UpdateProgressLabelString, AddressOf HandleUpdateProgressLabel
            AddHandler RunMgr.OutputDataChanged, AddressOf HandleOutputDataChanged

            RefreshRecentFilesMenu()

            ' A project named on the command line is opened; otherwise a new one is made, so
            ' Process below always runs with a project in place.
            If Not String.IsNullOrEmpty(CmdLineArgManager.ProjectFile()) Then
                OpenProject(CmdLineArgManager.ProjectFile(), True)
            Else
                NewProject()
            End If
            ' Invalid arguments here get the same standard-error and dialog reporting as Init, but
            ' Load carries on. The When filter catches other exceptions here only in hidden mode;
            ' with the window shown, they fall through to the outer Catch.
            Try
                CmdLineArgManager.Process()
            Catch ex As CmdLineArgManager.InvalidCmdLineArgs
                Console.Error.WriteLine(ex.Message)
                MessageBox.Show(Me, ex.Message, "BEopt", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As Exception When CmdLineArgManager.HideUI()
                ErrorDisplayForm.ShowError(ex)
            End Try
            ' A conversion that succeeds ends in Process; one that fails ends here, after its message.
            If CmdLineArgManager.HideUI() Then
                ' In hidden mode the form disposes itself and End stops the program at once, so
                ' the geometry tests and the visible window are never reached.
                Dispose()
                End
            End If
            ' The geometry tests run on the selected case's drawing geometry, which exists only
            ' once the project above is loaded.
            If CmdLineArgManager.RunGeoTestSuite() Then
                DrawingTestSuite.GetTestSuiteInstance(SelectedCase.DwgGeo).RunAllGeometryTests()
            End If
        Catch ex As Exception
            ' Any other startup failure is shown, and the form stays open with whatever steps
            ' completed.
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each iteration's results are drawn on the case's output screen as they come in.
    ''' </summary>
    Private Sub HandleOutputDataChanged(aCase As BEoptCase)
        Try
            ' When no tab is returned for the case, the null-conditional skips the refresh. Errors
            ' are shown here rather than passed back to the run manager that raised the event.
            CaseTabPageFromCase(aCase)?.OutputControl.RefreshSubViews()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the clicked item of a menu and unchecks its siblings.
    ''' </summary>
    Private Sub ToolStripMenuItemClick(ByVal sender As ToolStripMenuItem, ByVal menu As ToolStripMenuItem)
        ' TryCast skips separators and other non-menu items. The sender ends up checked and every
        ' other menu item unchecked; a sender not in this menu leaves them all unchecked.
        For Each item As ToolStripItem In menu.DropDownItems
            Dim menuItem As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
            If menuItem IsNot Nothing Then menuItem.Checked = (menuItem Is sender)
        Next
    End Sub

    ''' <summary>
    ''' Writes the selected points' simulation input files; the folder is opened when the run
    ''' manager stops (HandleRunMgrStateChanged).
    ''' </summary>
    Private Sub GenerateSimulationInputFilesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GenerateSimulationInputFilesToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The returned folder is kept in _simInputFileDir until the run manager's state
            ' handler uses it.
            _simInputFileDir = _selectedTab.GenerateSimulationInputFiles()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A weather file downloaded on one case's Site screen shows in every case's list.
    ''' </summary>
    Private Sub UpdateAllWeatherDropdowns(ByVal sender As Object, ByVal e As EventArgs)
        ' The sender and arguments are unused; the signature lets this be attached as an ordinary
        ' EventHandler. Every tab in tbCases is treated as a case tab.
        For Each caseTab As CaseTabPage In tbCases.TabPages
            caseTab.SiteControl.PopulateWeatherFileList()
        Next
    End Sub

    ''' <summary>
    ''' A custom rate saved on one case's Site screen shows in every case's list.
    ''' </summary>
    Private Sub UpdateAllCustomRateDropdowns()
        ' Unlike the weather and project-info updates, this one takes no event arguments.
        For Each caseTab As CaseTabPage In tbCases.TabPages
            caseTab.SiteControl.PopulateCustomRatesCombo()
        Next
    End Sub

    ''' <summary>
    ''' Hiding or showing the project information on one case's Site screen does it on all.
    ''' </summary>
    Private Sub UpdateAllSiteControlProjectInfos(ByVal sender As Object, ByVal e As EventArgs)
        For Each caseTab As CaseTabPage In tbCases.TabPages
            caseTab.SiteControl.ToggleProjInfoControls()
            ' Layout is redone at the tab's current width after the toggle, since showing or
            ' hiding the project controls changes the space the screen needs.
            caseTab.SiteControl.LayoutControls(caseTab.Width)
        Next
    End Sub

#Region "Menu items"

    Private Sub SaveProjectAsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveProjectAsToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            SaveProjectAs()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub CloseProjectToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CloseProjectToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            CloseProject()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub QuitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles QuitToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Quitting closes the project first: its save prompt can cancel the quit.
            If CloseProject() Then Close()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The main menu item and the context menu item share this handler.
    ''' </summary>
    Private Sub NewCaseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NewCaseToolStripMenuItem.Click, NewCaseToolStripMenuItem1.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            NewCase()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ClearAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearAllToolStripMenuItem.Click, ClearAllCasesToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ClearCase(True)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub RenameToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RenameToolStripMenuItem.Click, RenameToolStripMenuItem1.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The dialog opens with the selected case's current name filled in.
            Using dlg As New StringInputForm("Case name:", "Rename Case", SelectedCase.Name, Me.Font)
                ' Nothing changes on Cancel, on an empty name, or on the unchanged name. Otherwise
                ' the new name goes through GetNewName together with the names of all cases.
                If dlg.ShowDialog(Me) = DialogResult.OK AndAlso Not String.IsNullOrEmpty(dlg.NewValue) AndAlso dlg.NewValue <> SelectedCase.Name Then
                    RenameCase(CommonMethods.GetNewName(dlg.NewValue, BEoptProject.Cases.Select(Function(c) c.Name).ToList()))
                End If
            End Using
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub DeleteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteToolStripMenuItem.Click, DeleteToolStripMenuItem1.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The case is removed only when the user answers Yes.
            If MessageBox.Show(Me, "Are you sure you wish to delete the case " & SelectedCase.Name & "?", "Delete case", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                RemoveCase()
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The mode items pick the mode in the case's analysis box, as the user would there.
    ''' </summary>
    Private Sub AnalysisModeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DesignModeToolStripMenuItem.Click, DesignModeToolStripMenuItem1.Click, ParametricModeToolStripMenuItem.Click, ParametricModeToolStripMenuItem1.Click, OptimizationModeToolStripMenuItem.Click, OptimizationModeToolStripMenuItem1.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Design is the default, so any sender other than the parametric or optimization items
            ' selects design mode.
            Dim mode As AnalysisModeEnum = AnalysisModeEnum.design
            If sender Is ParametricModeToolStripMenuItem OrElse sender Is ParametricModeToolStripMenuItem1 Then mode = AnalysisModeEnum.parametric
            If sender Is OptimizationModeToolStripMenuItem OrElse sender Is OptimizationModeToolStripMenuItem1 Then mode = AnalysisModeEnum.optimization
            ' The enum value is used directly as the combo index, so the combo's items must stay
            ' in the enum's order. The menu checks are then set to match.
            _selectedTab.CaseInputToolStripControl.tscbAnalysis.SelectedIndex = mode
            SetAnalysisModeMenuChecks()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub OptionManagerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OptionManagerToolStripMenuItem.Click, OptionManagerContextToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' With no selected tab or no grid category, an empty name is passed to
            ' ShowOptionManager.
            Dim category As Category = If(_selectedTab Is Nothing, Nothing, _selectedTab.OptionControl.GridCategory)
            ShowOptionManager(If(category Is Nothing, String.Empty, category.Name))
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub ChooseColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ChooseColumnsToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            _selectedTab.OptionControl.ChooseColumns()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub SettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ShowSettingsDialog()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub TimeseriesOutputToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TimeseriesOutputToolStripMenuItem.Click
        ' No logging or Try here; the tab's handler receives the menu item as sender and deals
        ' with any error itself.
        _selectedTab.RunTimeseriesOutputHandler(sender, e)
    End Sub

    Private Sub ExportToCaseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportToCaseToolStripMenuItem.Click
        ' Like the timeseries item, this passes straight to the tab's handler without logging or
        ' error handling.
        _selectedTab.ExportPointsClickedHandler(sender, e)
    End Sub

    ''' <summary>
    ''' Writes every case with results into one CSV report.
    ''' </summary>
    Private Sub GenerateDetailedReportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GenerateDetailedReportToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' An empty name, as from a cancelled dialog, ends the handler before anything is
            ' written or deleted.
            Dim fileName As String = GetFileName("Detailed Report", "CSV files (*.csv)|*.csv", "Detailed Report.csv")
            If String.IsNullOrEmpty(fileName) Then Return
            ' Any existing file is deleted before the cases write to it.
            CommonMethods.FileDeleteIfExists(fileName)
            ' Cases without output are left out and the rest are sorted by DisplayOrder. For three
            ' such cases, the calls get indexes 0, 1 and 2 with a count of 3, which feed the
            ' progress bar.
            Dim casesWithOutput = BEoptProject.Cases.Where(Function(c) c.HasOutput).OrderBy(Function(c) c.DisplayOrder).ToList()
            For i As Integer = 0 To casesWithOutput.Count - 1
                casesWithOutput(i).GenerateDetailedReport(fileName, i, casesWithOutput.Count, AddressOf HandleUpdateProgressBar)
            Next
            ' The progress bar and its status label are hidden once every case has been written.
            tspb_progress.Visible = False
            sbr_progress.Visible = False
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub UnlockLibraryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UnlockLibraryToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The confirmation is shown only if UnlockLibrary returns without throwing.
            DBManagement.UnlockLibrary()
            MessageBox.Show(Me, "The library is unlocked.", "BEopt", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub OpenTempDirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenTempDirToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' The temporary input folder is opened with the shell.
            CommonMethods.OpenWithShell(ApplicationInfo.GetTempInputDir(""))
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub OptionsMetricToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles initialCostToolStripMenuItem.Click, presentToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            ' Any sender other than the present-value item selects initial cost for the efficiency
            ' chart.
            _selectedTab.OutputControl.bEoptEfficiencyCostsChartControl1.SetOptionsMetric(If(sender Is presentToolStripMenuItem, CommonEnums.EnumOptionsMetric.PresentValue, CommonEnums.EnumOptionsMetric.InitialCost))
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        Try
            UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
            Using dlg As New AboutDialog(Me.Font)
                dlg.ShowDialog(Me)
            End Using
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The help items open the help pages with the shell. The web pages' addresses are not in the
    ''' program, so those items open the help page that lists them.
    ''' </summary>
    Private Sub HelpLinkToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BEoptHelpToolStripMenuItem.Click, HelpToolStripMenuItem.Click, HelpToolStripMenuItem2.Click, BEoptWebsiteToolStripMenuItem.Click, BAHouseSimulationProtocolsToolStripMenuItem.Click, BASolutionCenterToolStripMenuItem.Click, NationalResidentialEfficiencyMeasuresDatabaseToolStripMenuItem.Click
        UIEventLogger.LogUIEvent("sender: " & CommonMethods.ToBEoptString(sender))
        ' The two context help items open different sections of the inputs page. The main help
        ' item opens the index, and every web-link item falls to the final Else. No Try surrounds
        ' these calls.
        If sender Is HelpToolStripMenuItem Then
            CommonMethods.GoToHelp("inputs.html#design-tabs")
        ElseIf sender Is HelpToolStripMenuItem2 Then
            CommonMethods.GoToHelp("inputs.html#options-input-screen")
        ElseIf sender Is BEoptHelpToolStripMenuItem Then
            CommonMethods.GoToHelp("index.html")
        Else
            CommonMethods.GoToHelp("index.html#links")
        End If
    End Sub

    ''' <summary>
    ''' Logs the window and drawing handles the program holds (the timer is off unless a
    ''' developer starts it).
    ''' </summary>
    Private Sub TmrHandleCountChecker_Tick(sender As Object, e As EventArgs) Handles tmrHandleCountChecker.Tick
        ' If the count fails, the timer is switched off so that the warning is logged once rather
        ' than on every tick.
        Try
            _logger.Info(HWndCounter.GetWindowHandlesForCurrentProcess())
        Catch ex As Exception
            tmrHandleCountChecker.Enabled = False
            _logger.Warn(ex, "Handle count unavailable")
        End Try
    End Sub

#End Region

End Class
