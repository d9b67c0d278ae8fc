Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.ObjLibCS
Imports NLog

''' <summary>
''' The main window's start: its fields, the run manager's events, the local data folders, the
''' command line, and the first project.
''' </summary>
Partial Public Class BEopt_MainForm

    Public Sub New()
        InitializeComponent()
        _logger = LogManager.GetCurrentClassLogger()
        RecentFileList = New List(Of String)
    End Sub

    Private Sub BEopt_MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Try
                CmdLineArgManager.Init()
            Catch ex As CmdLineArgManager.InvalidCmdLineArgs
                Console.Error.WriteLine(ex.Message)
                MessageBox.Show(Me, ex.Message, "BEopt", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Close()
                Return
            End Try
            ApplicationInfo.IsLocal = CmdLineArgManager.IsLocal()
            If CmdLineArgManager.HideUI() Then
                Me.Opacity = 0
                Me.ShowInTaskbar = False
            End If

            SetUpLocalWeatherAndEmissionDirs()
            ' The Site screen lists and saves the user's own rates in this folder.
            CommonMethods.MkDirIfNotExists(IO.Path.Combine(ApplicationInfo.GetTempInputDir(""), Properties.Settings.Default.DataDirectory, "CustomRates"))
            DefaultNumProcs()

            RunMgr.Init(Me)
            AddHandler RunMgr.RunMgrCaseChanging, AddressOf HandleRunMgrCaseChanging
            AddHandler RunMgr.RunMgrCaseChanged, AddressOf HandleRunMgrCaseChanged
            AddHandler RunMgr.RunMgrStateChanged, AddressOf HandleRunMgrStateChanged
            AddHandler RunMgr.UpdateErrorWindow, AddressOf HandleErrorMsg
            AddHandler RunMgr.SimStateChanged, AddressOf HandleSimStateChanged
            AddHandler RunMgr.UpdateProgressBar, AddressOf HandleUpdateProgressBar
            AddHandler RunMgr.UpdateProgressLabel, AddressOf HandleUpdateProgressLabel
            AddHandler RunMgr.UpdateProgressLabelString, AddressOf HandleUpdateProgressLabel

            RefreshRecentFilesMenu()

            If Not String.IsNullOrEmpty(CmdLineArgManager.ProjectFile()) Then
                OpenProject(CmdLineArgManager.ProjectFile(), True)
            Else
                NewProject()
            End If
            Try
                CmdLineArgManager.Process()
            Catch ex As CmdLineArgManager.InvalidCmdLineArgs
                Console.Error.WriteLine(ex.Message)
                MessageBox.Show(Me, ex.Message, "BEopt", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            If CmdLineArgManager.RunGeoTestSuite() Then
                DrawingTestSuite.GetTestSuiteInstance(SelectedCase.DwgGeo).RunAllGeometryTests()
            End If
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the clicked item of a menu and unchecks its siblings.
    ''' </summary>
    Private Sub ToolStripMenuItemClick(ByVal sender As ToolStripMenuItem, ByVal menu As ToolStripMenuItem)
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
            _simInputFileDir = _selectedTab.GenerateSimulationInputFiles()
        Catch ex As Exception
            ErrorDisplayForm.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A weather file downloaded on one case's Site screen shows in every case's list.
    ''' </summary>
    Private Sub UpdateAllWeatherDropdowns(ByVal sender As Object, ByVal e As EventArgs)
        For Each caseTab As CaseTabPage In tbCases.TabPages
            caseTab.SiteControl.PopulateWeatherFileList()
        Next
    End Sub

    ''' <summary>
    ''' A custom rate saved on one case's Site screen shows in every case's list.
    ''' </summary>
    Private Sub UpdateAllCustomRateDropdowns()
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
            caseTab.SiteControl.LayoutControls(caseTab.Width)
        Next
    End Sub

End Class
