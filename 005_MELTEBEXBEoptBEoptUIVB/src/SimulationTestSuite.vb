' Runs an unattended regression suite of BEopt simulations. Six dialog screens ask which suite,
' geometry files, simulation engines, base buildings, categories and add-ons to use. Each base
' building's default and dependent options are read from text files, and every selected
' combination is then stepped through, one simulation batch at a time. All state lives in shared
' fields, so RunAllSimulationTests must run first; it seeds an output SQLite database from a
' template and calls RunNextTest. RunNextTest advances the counters and RunTest configures the
' case and starts the run manager; HandleRunMgrStateChanged stores results and HPXML archives,
' then calls RunNextTest again until FinalizeTestSuite stamps the end time and ends the
' application.
Imports MELTEBEX.BEopt.SimMgrNS
Imports MELTEBEX.BEopt.SimMgrNS.SimEngine
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.CommonEnums
Imports MELTEBEX.BEopt.ObjLibCS
Imports System.IO
Imports MELTEBEX.BEopt.BEoptCommon.ApplicationInfo

Public Class SimulationTestSuite

    ''' <summary>
    ''' Lets RunNextTest be marshalled onto the main form's thread through Invoke or BeginInvoke.
    ''' </summary>
    Private Delegate Sub RunNextTestDelegate()

    ''' <summary>
    ''' Extension of the geometry test files that GetTests lists from InputDirectory.
    ''' </summary>
    Private Const TestGeoExtension As String = "inp"

    'Path variables
    Private Shared TestSimulationDirectory As String
    Private Shared InputDirectory As String
    ''' <summary>
    ''' Both option files must exist under InputDirectory; GetBaseBuildings reads DefaultOptions.txt
    ''' first and Dependents.txt second.
    ''' </summary>
    Private Shared DefaultOptionsFile As String
    Private Shared DependentsFile As String
    ''' <summary>
    ''' Copied over the chosen output database at the start, so the output begins as a copy of this
    ''' template.
    ''' </summary>
    Private Shared TemplateDatabaseFile As String
    Private Shared OutputDirectory As String

    'For current test
    Private Shared CurrentCase As BEoptCase
    Private Shared CurrentTabPage As CaseTabPage
    Private Shared CurrentDesign As BEoptDesign
    Private Shared CurrentCategory As Category
    ''' <summary>
    ''' One named base building from DefaultOptions.txt. DefaultOptions holds one (category, option)
    ''' pair per data line, and Dependents holds (tested category, category to override, option to
    ''' force) triples from Dependents.txt, which RunTest applies only while the tested category is
    ''' current.
    ''' </summary>
    Private Class BaseBuilding
        Public Name As String
        Public DefaultOptions As IList(Of Tuple(Of Category, [Option]))
        Public Dependents As IList(Of Tuple(Of Category, Category, [Option]))
    End Class
    ''' <summary>
    ''' The Curr* counters are 1-based positions into the Selected* arrays, with 0 meaning not
    ''' started yet. The Last* values hold what the previous test used, so RunTest can tell when to
    ''' reopen geometry or save a new Test row. While parsing, NumBaseBuildings is also the next
    ''' free slot in BaseBuildingNames.
    ''' </summary>
    Private Shared CurrBaseBuildingNum, LastBaseBuildingNum, NumBaseBuildings As Integer
    ''' <summary>
    ''' Holds 101 names; GetBaseBuildings fills it from index 0 in file order.
    ''' </summary>
    Private Shared BaseBuildingNames(0 To 100) As String
    Private Shared BaseBuildings As IList(Of BaseBuilding) = New List(Of BaseBuilding)
    ''' <summary>
    ''' Selected* arrays come from ChooseOptions and are 1-based: entry i is item i-1 of the
    ''' matching name list, and entry 0 is unused.
    ''' </summary>
    Private Shared SelectedBaseBuildings() As Boolean
    ''' <summary>
    ''' Enabled* arrays are 0-based, parallel to the name lists, and are resized once the item
    ''' counts are known.
    ''' </summary>
    Private Shared BaseBuildingEnabled(0 To 0) As Boolean
    Private Shared CurrGeoNum, LastGeoNum, NumGeoFiles As Integer
    Private Shared GeoFileNames(0 To 0) As String
    Private Shared SelectedGeos() As Boolean
    Private Shared GeoEnabled(0 To 0) As Boolean
    Private Shared CurrSimEngineNum, lastSimEngineNum As Integer
    ''' <summary>
    ''' Engines are indexed by their SimEngineType values, so the enum's values must match their
    ''' positions in GetNames for the name list, the enabled flags and the CurrSimEngineNum - 1
    ''' casts to line up.
    ''' </summary>
    Private Shared NumSimEngines As Integer = System.Enum.GetNames(GetType(SimEngine.SimEngineType)).Length
    Private Shared SimEngineNames() As String = System.Enum.GetNames(GetType(SimEngine.SimEngineType))
    Private Shared SelectedSimEngines() As Boolean
    Private Shared SimEngineEnabled(0 To NumSimEngines) As Boolean
    Private Shared CurrCategoryNum As Integer
    ''' <summary>
    ''' Counted once when the class is first used; CatNames and CatEnabled are sized from this
    ''' count.
    ''' </summary>
    Private Shared NumCategories As Integer = BEoptProject.AllCategories.Count
    Private Shared CatNames(0 To NumCategories) As String
    Private Shared SelectedCategories() As Boolean
    Private Shared CatEnabled(0 To NumCategories) As Boolean
    Private Shared SelectedAddons() As Boolean
    ''' <summary>
    ''' Positions of the add-on check boxes in SelectedAddons, matching the 1-based array
    ''' ChooseOptions returns for the sixth screen.
    ''' </summary>
    Private Shared TestHPXML As Integer = 1
    Private Shared TestHourlyOutput As Integer = 2
    Private Shared SaveHPXML As Integer = 3
    Private Shared CreateBldgdescXMLonly As Integer = 4
    ''' <summary>
    ''' All four output paths share the base name of the database file the user picks.
    ''' </summary>
    Private Shared SaveOutputDatabaseFile As String
    Private Shared SaveOutputLog As String
    Private Shared SaveHPXMLzipFile As String
    Private Shared SaveBldgdescXMLzipFile As String
    ''' <summary>
    ''' Row IDs of the latest Test and Simulation inserts, used as the parent IDs of the next
    ''' Simulation and SimulationEndUse rows.
    ''' </summary>
    Private Shared LastTestRowID As Integer
    Private Shared LastSimRowID As Integer
    ''' <summary>
    ''' Holds the option being turned into HPXML while that happens, so LogError can name it;
    ''' Guid.Empty the rest of the time.
    ''' </summary>
    Private Shared CurrOptionID As Guid
    ''' <summary>
    ''' Running counters for the file names inside the archives, e.g. the third saved HPXML becomes
    ''' 3.xml.
    ''' </summary>
    Private Shared HPXMLcurrNum As Long
    Private Shared BldgdescXMLcurrNum As Long

    ''' <summary>
    ''' Collects every choice up front, prepares the case and output files, starts the first test
    ''' and returns; later tests are chained from the run manager's Stopped event. Any cancel, empty
    ''' selection or failed loader calls End, which ends the whole application rather than just this
    ''' method.
    ''' </summary>
    Public Shared Sub RunAllSimulationTests()
        'Start
        TestSimulationDirectory = Path.Combine(Application.StartupPath, Properties.Settings.Default.TestSimulationsDirectory)
        ' Looks next to the executable first, then in the same folder two levels above it.
        If Not Directory.Exists(TestSimulationDirectory) Then
            TestSimulationDirectory = Path.Combine(Application.StartupPath, "..\..\", Properties.Settings.Default.TestSimulationsDirectory)
            If Not Directory.Exists(TestSimulationDirectory) Then
                MessageBox.Show("Cannot find Simulation Test Suite path. Aborting...", "BEopt Test Suite", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End
            End If
        End If
        ' The main form stays disabled for the whole suite; the suite finishes through End, so
        ' nothing re-enables it.
        BEopt_MainForm.Enabled = False
        ' Screen 1 of 6 uses radio buttons, so one suite is picked; CSE Validation is shown but
        ' disabled and Standard starts checked. bSelectSuite is 1-based, so bSelectSuite(1) means
        ' Standard.
        Dim bSelectSuite() As Boolean = ChooseOptions(3, New String() {"Standard", "SEEM Validation", "CSE Validation"}, New Boolean() {True, True, False}, New Boolean() {True, False, False}, 1, 6, "suite", False, True)
        If AllOptionsUnselected(bSelectSuite) Then End
        ' Each suite enables EnergyPlus plus one other engine; GetSimEngines later keeps an engine
        ' only if the user's settings also enable it.
        If bSelectSuite(1) Then
            TestSimulationDirectory += "Standard"
            SimEngineEnabled(SimEngine.SimEngineType.DOE2) = True
            SimEngineEnabled(SimEngine.SimEngineType.EnergyPlus) = True
            ApplicationInfo.SimTestSuiteType = "standard"
        ElseIf bSelectSuite(2) Then
            TestSimulationDirectory += "SEEM_Validation"
            SimEngineEnabled(SimEngine.SimEngineType.SEEM) = True
            SimEngineEnabled(SimEngine.SimEngineType.EnergyPlus) = True
            ApplicationInfo.SimTestSuiteType = "seem"
        ElseIf bSelectSuite(3) Then
            TestSimulationDirectory += "CSE_Validation"
            SimEngineEnabled(SimEngine.SimEngineType.CSE) = True
            SimEngineEnabled(SimEngine.SimEngineType.EnergyPlus) = True
            ApplicationInfo.SimTestSuiteType = "cse"
        End If

        'Get Path variables
        InputDirectory = Path.Combine(TestSimulationDirectory, "Inputs")
        DefaultOptionsFile = Path.Combine(InputDirectory, "DefaultOptions.txt")
        DependentsFile = Path.Combine(InputDirectory, "Dependents.txt")
        ' The template sits in a General folder beside the suite folder, so every suite shares it.
        TemplateDatabaseFile = Path.Combine(TestSimulationDirectory, "..", "General", "EmptyTestSuite.sqlite")
        OutputDirectory = Path.Combine(TestSimulationDirectory, "Outputs")

        'Get Test Information
        If Not GetTests() Then End
        ' Each loader fills its name and enabled arrays or shows why it can't, and a False result
        ' ends the application.
        If Not GetBaseBuildings() Then End
        If Not GetSimEngines() Then End
        If Not GetCategories() Then End
        ' Screens 2 to 5 pass the enabled array as both enabled and checked flags, so every usable
        ' item starts checked.
        SelectedGeos = ChooseOptions(NumGeoFiles, GeoFileNames, GeoEnabled, GeoEnabled, 2, 6, "tests", True)
        If AllOptionsUnselected(SelectedGeos) Then End
        SelectedSimEngines = ChooseOptions(NumSimEngines, SimEngineNames, SimEngineEnabled, SimEngineEnabled, 3, 6, "simulation engines", True)
        If AllOptionsUnselected(SelectedSimEngines) Then End
        SelectedBaseBuildings = ChooseOptions(NumBaseBuildings, BaseBuildingNames, BaseBuildingEnabled, BaseBuildingEnabled, 4, 6, "buildings", True)
        If AllOptionsUnselected(SelectedBaseBuildings) Then End
        SelectedCategories = ChooseOptions(NumCategories, CatNames, CatEnabled, CatEnabled, 5, 6, "categories", True)
        If AllOptionsUnselected(SelectedCategories) Then End
        ' The add-on screen is the only one with no empty-selection check, because all-False just
        ' means no add-ons; every add-on starts unchecked.
        SelectedAddons = ChooseOptions(4, New String() {"Test HPXML", "Test Hourly Output", "Save HPXML files", "Generate bldgdesc.xml files only"}, New Boolean() {True, True, True, True}, New Boolean() {False, False, False, False}, 6, 6, "add-ons", False, False)

        Dim Dialog As New SaveFileDialog()
        Dialog.InitialDirectory = OutputDirectory
        ' The suggested name is today's date in yyyy-MM-dd form.
        Dialog.FileName = Date.Today.ToString("yyyy-MM-dd") + ".sqlite"
        Dialog.Filter = "SQLite database (*.sqlite)|*.sqlite"
        Dialog.AddExtension = True
        Dialog.DefaultExt = "sqlite"
        If Not Dialog.ShowDialog() = DialogResult.OK Then
            End
        Else
            SaveOutputDatabaseFile = Dialog.FileName
            ' Picking results.sqlite gives results.log, results.hpxml.7z and
            ' results.bldgdesc.xml.7z; leftovers with those names from an earlier run are deleted
            ' first.
            SaveOutputLog = Path.Combine(Path.GetDirectoryName(SaveOutputDatabaseFile), Path.GetFileNameWithoutExtension(SaveOutputDatabaseFile) & ".log")
            CommonMethods.FileDeleteIfExists(SaveOutputLog, Nothing, 5, 1000, Nothing)
            SaveHPXMLzipFile = Path.Combine(Path.GetDirectoryName(SaveOutputDatabaseFile), Path.GetFileNameWithoutExtension(SaveOutputDatabaseFile) & ".hpxml.7z")
            CommonMethods.FileDeleteIfExists(SaveHPXMLzipFile, Nothing, 5, 1000, Nothing)
            SaveBldgdescXMLzipFile = Path.Combine(Path.GetDirectoryName(SaveOutputDatabaseFile), Path.GetFileNameWithoutExtension(SaveOutputDatabaseFile) & ".bldgdesc.xml.7z")
            CommonMethods.FileDeleteIfExists(SaveBldgdescXMLzipFile, Nothing, 5, 1000, Nothing)
        End If

        ' Tests always use the first case tab and its design, forced into residential optimization
        ' mode with demand response on and no reference building.
        CurrentTabPage = BEopt_MainForm.tbCases.TabPages(0)
        CurrentCase = CurrentTabPage.ParentCase
        BEoptProject.ProjType = ProjectType.Residential
        CurrentCase.applicationType = BEoptCase.ApplicationTypeEnum.Residential
        CurrentCase.DemandResponseEnabled = True
        CurrentTabPage.CaseInputToolStripControl.AnalysisMode = ObjLibCS.AnalysisModeFactory.GetAnalysisModeObject(AnalysisModeEnum.Optimization)
        CurrentTabPage.CaseInputToolStripControl.setReferenceBuilding("")
        ' This is the design whose option selections RunTest rewrites before each run.
        CurrentDesign = BEoptProject.Cases(0).GetDesign(BEoptDesign.DesignTypeEnum.NotSet)

        'Run the next test whenever the run manager stops
        AddHandler RunMgr.RunMgrStateChanged, AddressOf HandleRunMgrStateChanged

        'Empty output database
        CommonMethods.FileDeleteIfExists(SaveOutputDatabaseFile, Nothing, 5, 1000, Nothing)
        ' After the delete, the output database holds only what the template copy provides until
        ' SaveGeneralOutputData adds the lookup rows.
        CommonMethods.FileCopy(TemplateDatabaseFile, SaveOutputDatabaseFile, False, Nothing, 5, 1000, Nothing, False)

        'Save build info
        SaveGeneralOutputData()

        'Run first test
        RunNextTest()

    End Sub
    ''' <summary>
    ''' Advances to the next selected combination like an odometer: category turns fastest, then
    ''' geometry file, then engine, with base building slowest. A counter moves only when the one
    ''' inside it wrapped, or on the first call while it is still 0. For example, with categories 1
    ''' and 3 selected and CurrCategoryNum = 3, the counter goes to 4, then 5, wraps to 1 and sets
    ''' bCategoryListFinished, so the geometry counter advances as well.
    ''' </summary>
    Private Shared Sub RunNextTest()

        'Increment category number
        CurrCategoryNum += 1
        Dim bCategoryListFinished As Boolean
        Dim bGeoBaseFinished, bGeoSimEngineFinished As Boolean
        ' OrElse tests the bound first, so an index past NumCategories is never read; the Selected
        ' arrays have NumCategories+1 entries, so index NumCategories itself is valid.
        While CurrCategoryNum > NumCategories OrElse Not SelectedCategories(CurrCategoryNum)
            CurrCategoryNum += 1
            If CurrCategoryNum > NumCategories Then
                'End of category list
                CurrCategoryNum = 1
                ' After wrapping, skip to the first selected entry; at least one exists, because
                ' an empty selection already ended the program.
                While Not SelectedCategories(CurrCategoryNum)
                    CurrCategoryNum += 1
                End While
                bCategoryListFinished = True
                Exit While
            End If
        End While

        'Increment geo file number
        If CurrGeoNum = 0 Or bCategoryListFinished Then
            CurrGeoNum += 1
            While CurrGeoNum > NumGeoFiles OrElse Not SelectedGeos(CurrGeoNum)
                CurrGeoNum += 1
                If CurrGeoNum > NumGeoFiles Then
                    'End of Geo file list
                    CurrGeoNum = 1
                    While Not SelectedGeos(CurrGeoNum)
                        CurrGeoNum += 1
                    End While
                    bGeoBaseFinished = True
                    Exit While
                End If
            End While
        End If

        'Increment simulation engine number
        If CurrSimEngineNum = 0 Or bGeoBaseFinished Then
            CurrSimEngineNum += 1
            While CurrSimEngineNum > NumSimEngines OrElse Not SelectedSimEngines(CurrSimEngineNum)
                CurrSimEngineNum += 1
                If CurrSimEngineNum > NumSimEngines Then
                    'End of simulation engine list
                    CurrSimEngineNum = 1
                    While Not SelectedSimEngines(CurrSimEngineNum)
                        CurrSimEngineNum += 1
                    End While
                    bGeoSimEngineFinished = True
                    Exit While
                End If
            End While
        End If

        'Increment base building number
        If CurrBaseBuildingNum = 0 Or bGeoSimEngineFinished Then
            CurrBaseBuildingNum += 1
            ' Unlike the inner counters, this one does not wrap: passing the last selected
            ' building means every combination has run, and FinalizeTestSuite ends the application
            ' there.
            While CurrBaseBuildingNum > NumBaseBuildings OrElse Not SelectedBaseBuildings(CurrBaseBuildingNum)
                CurrBaseBuildingNum += 1
                If CurrBaseBuildingNum > NumBaseBuildings Then
                    'End of base building list
                    FinalizeTestSuite()
                End If
            End While
        End If

        Call RunTest()

    End Sub
    ''' <summary>
    ''' Applies the current combination to the case and starts its simulation. The counters are
    ''' 1-based, so each is reduced by one to index the 0-based lists and to get the engine, e.g.
    ''' CurrSimEngineNum = 2 gives SimEngineType value 1.
    ''' </summary>
    Private Shared Sub RunTest()

        'Get names of current test objects
        Dim GeoFileName As String = GeoFileNames(CurrGeoNum - 1)
        Dim CurrSimEngineType As SimEngineType = CurrSimEngineNum - 1
        Dim CurrentBaseBuilding As BaseBuilding = BaseBuildings(CurrBaseBuildingNum - 1)
        CurrentCategory = BEoptProject.AllCategories(CurrCategoryNum - 1)

        ApplicationInfo.SimTestSuiteBuildingName = CurrentBaseBuilding.Name

        'Clear output
        If CurrentCase.hasOutput Then CurrentCase.ClearOutput(True)

        'Start bldg
        If CurrGeoNum <> LastGeoNum Then
            ' Geometry is reopened only when the file differs from the last test's; the geometry
            ' view is shown first, then the drawing is opened from InputDirectory.
            If BEopt_MainForm.LastTabView <> BEopt_MainForm.TabViewEnum.GEOMETRY Then BEopt_MainForm.tsbGeometry_Click(Nothing, Nothing)
            CmdLineArgManager.openSingleFileDrawing(Path.Combine(InputDirectory, GeoFileName))
        End If

        'Set sim engine
        If BEopt_MainForm.LastTabView <> BEopt_MainForm.TabViewEnum.OPTIONS Then BEopt_MainForm.tsbOptions_Click(Nothing, Nothing)
        ' The options view is shown before the engine is set, and the engine is assigned only when
        ' it differs from the current one.
        If Not CurrentTabPage.CaseInputToolStripControl.SimEngine = CurrSimEngineType Then CurrentTabPage.CaseInputToolStripControl.SimEngine = CurrSimEngineType

        'If category is not visible, just move on!
        For Each cc As CaseCategory In CurrentCase.CaseCategories
            If cc.Category.ID = CurrentCategory.ID Then
                ' A hidden category is skipped by moving straight on to the next combination; this
                ' returns before the Test row is saved and before the Last* values are updated.
                If Not cc.IsCategoryVisible Then RunNextTest() : Exit Sub
            End If
        Next

        'Save a new test record when the test, building or engine changes
        If Not (LastGeoNum = CurrGeoNum) Or Not (LastBaseBuildingNum = CurrBaseBuildingNum) Or Not (lastSimEngineNum = CurrSimEngineNum) Then SaveTestOutputData(GeoFileName, CurrentBaseBuilding.Name, CurrSimEngineType, Path.GetFileName(CurrentCase.Weather.FileName))

        'Check whether currently measuring category requires option selection.
        Dim RequiresOption As Boolean = False
        ' If any provide type of the tested category requires an option, RequiresOption is set and
        ' None options are kept out of the run below.
        For Each catProvType As CategoryProvideType In CurrentCategory.ProvideTypes
            If catProvType.RequiresOption Then
                RequiresOption = True
            End If
        Next

        'Set design options
        CurrentDesign.MassSelect = True

        'Unselect all options in current design
        For Each opt As DesignOption In CurrentDesign.DesignOptions
            ' Every selection is cleared so nothing from the previous test carries over;
            ' MassSelect stays on while selections are rewritten.
            opt.Selected = False
        Next

        'Select Default Options
        For Each opt As Tuple(Of Category, [Option]) In CurrentBaseBuilding.DefaultOptions
            ' Defaults give each category one option; GetBaseBuildings checked that every category
            ' has a default for this building.
            CurrentDesign.DesignOption(opt.Item1, opt.Item2).Selected = True
        Next

        'Select available options in current category
        For Each opt As DesignOption In CurrentCategory.AvailableDesignOptionsForCategory(CurrentDesign, True)
            ' Each available option of the tested category is selected so one run covers them all;
            ' with RequiresOption a None option is deselected, even if it was the default.
            If RequiresOption And opt.Option.IsNone Then
                opt.Selected = False
            Else
                opt.Selected = True
            End If
        Next

        'If current category is a dependent category, then change default options to user-specified
        For Each option_tuple As Tuple(Of Category, Category, [Option]) In CurrentBaseBuilding.Dependents
            ' Item1 is the tested category; when it matches, all selected options in Item2's
            ' category are cleared and only Item3 is selected there, replacing the default.
            If option_tuple.Item1.ID = CurrentCategory.ID Then
                For Each opt As DesignOption In CurrentDesign.SelectedDesignOptionsInCategory(option_tuple.Item2)
                    opt.Selected = False
                Next
                CurrentDesign.DesignOption(option_tuple.Item2, option_tuple.Item3).Selected = True
            End If
        Next

        'Set related categories to first available option
        CurrentDesign.ResetRelatedCategoryProvideOptions(CurrentCategory, True)

        'Turn off mass selection
        If CurrentDesign.MassSelect Then CurrentDesign.MassSelect = False

        'Preserve Current values
        LastGeoNum = CurrGeoNum
        ' Updated only after setup, so the next call compares against the test that actually ran.
        LastBaseBuildingNum = CurrBaseBuildingNum
        lastSimEngineNum = CurrSimEngineNum

        'Run a single simulation
        Dim run_cases As IList(Of BEoptCase) = New List(Of BEoptCase)
        ' The run lists hold just the current case, paired with frame 0.
        Dim run_frames As IList(Of Integer) = New List(Of Integer)
        run_cases.Add(CurrentCase)
        run_frames.Add(0)
        ' The bldgdesc-only path returns with its files already written; no results are saved
        ' here, and the next test is queued on the form's thread. Otherwise the run is asynchronous, and
        ' HandleRunMgrStateChanged starts the next test once the run manager stops.
        If SelectedAddons(CreateBldgdescXMLonly) Then
            ' With the last argument True the call returns a run directory, whose .xml files are
            ' renamed to sequential names such as 7.bldgdesc.xml and added to the bldgdesc
            ' archive.
            Dim runDirectory As String = RunMgr.StartCaseRuns(run_cases, run_frames, SelectedAddons(TestHourlyOutput), True)
            For Each f As String In Directory.GetFiles(runDirectory, "*.xml")
                BldgdescXMLcurrNum += 1
                Dim f2 As String = Path.Combine(Path.GetDirectoryName(f), BldgdescXMLcurrNum.ToString & ".bldgdesc.xml")
                CommonMethods.FileDeleteIfExists(f2, Nothing, 5, 1000, Nothing)
                CommonMethods.FileMove(f, f2, Nothing, 5, 1000, Nothing)
                SevenZipManagement.CompressToFile(f2, SaveBldgdescXMLzipFile)
            Next
            ' BeginInvoke returns at once, so this call stack unwinds before the next test begins
            ' instead of nesting one RunTest inside another.
            BEopt_MainForm.BeginInvoke(New RunNextTestDelegate(AddressOf RunNextTest))
        Else
            ' Hourly output is requested only when that add-on was checked.
            RunMgr.StartCaseRuns(run_cases, run_frames, SelectedAddons(TestHourlyOutput), False)
        End If

    End Sub

    ''' <summary>
    ''' Acts only on the Stopped state. Each output point with full results is saved under
    ''' LastTestRowID, and if the HPXML add-on is on, HPXML is built from its first simulation. The
    ''' next test is then started on the main form's thread; Invoke waits until RunNextTest has
    ''' returned.
    ''' </summary>
    Private Shared Sub HandleRunMgrStateChanged(state As RunMgrState)
        If state = RunMgrState.Stopped Then
            'Create HPXML
            Dim delList As IList(Of String) = New List(Of String)
            If RunMgr.NewCaseIterOutputPoints IsNot Nothing Then
                ' The weather file is copied into the temp folder where the simulation xml files
                ' are read, before any HPXML is built from them.
                Dim WeatherName As String = Path.Combine(ApplicationInfo.GetTempPath(""), Path.GetFileName(CurrentCase.Weather.FileName))
                CommonMethods.FileCopy(CurrentCase.Weather.FileName, WeatherName, True, Nothing, 5, 1000, Nothing, False)
                For Each outputPt As OutputPoint In RunMgr.NewCaseIterOutputPoints
                    If outputPt.hasFullSimResults() Then SaveSimulationOutputData(outputPt)
                    If SelectedAddons(TestHPXML) Then
                        Dim xmlFileName As String = Path.Combine(ApplicationInfo.GetTempPath(""), outputPt.Simulations(0).xmlFileName)
                        ' The HPXML name comes from the simulation's xml name, e.g. run.xml
                        ' becomes run.hpxml.xml.
                        Dim hpxmlFileName As String = xmlFileName.Replace(".xml", ".hpxml.xml")

                        ' CurrOptionID is set just around the HPXML call so LogError can link
                        ' errors raised during it to this option, and it is cleared right after.
                        SetOptionName(outputPt)
                        CurrentCase.CreateHPXMLfromSimulation(outputPt.Simulations(0), xmlFileName, hpxmlFileName, outputPt.Simulations(0).Name, False, False)
                        CurrOptionID = Guid.Empty
                        If File.Exists(hpxmlFileName) AndAlso SelectedAddons(SaveHPXML) Then
                            ' Saved HPXML files are numbered across the whole suite, e.g. the
                            ' fifth becomes 5.xml; each is added to the archive and deleted after
                            ' the loop.
                            HPXMLcurrNum += 1
                            Dim newName As String = Path.Combine(Path.GetDirectoryName(hpxmlFileName), HPXMLcurrNum.ToString & ".xml")
                            CommonMethods.FileDeleteIfExists(newName, Nothing, 5, 1000, Nothing)
                            CommonMethods.FileMove(hpxmlFileName, newName, Nothing, 5, 1000, Nothing)
                            SevenZipManagement.CompressToFile(newName, SaveHPXMLzipFile)
                            delList.Add(newName)
                        End If
                        ' Repaints the main form between output points during HPXML work.
                        BEopt_MainForm.Refresh()
                    End If
                Next
            End If
            For Each item As String In delList
                CommonMethods.FileDeleteIfExists(item, Nothing, 5, 1000, Nothing)
            Next

            ' The event may arrive off the UI thread, so RunNextTest is marshalled to the main
            ' form when needed.
            If BEopt_MainForm.InvokeRequired Then
                BEopt_MainForm.Invoke(New RunNextTestDelegate(AddressOf RunNextTest))
            Else
                RunNextTest()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stamps the end time, then ends the application with End, so control never returns to
    ''' RunNextTest.
    ''' </summary>
    Private Shared Sub FinalizeTestSuite()
        UpdateGeneralOutputData()
        End
    End Sub

    ''' <summary>
    ''' Points the shared test-suite command at the new database and writes one General row with an
    ''' empty EndTime. It then copies the project's groups, categories, options, fuel types and end
    ''' uses as lookup rows, so later Simulation and SimulationEndUse rows can be joined to names by
    ''' ID. All inserts reuse one command, so its parameters are cleared before each statement.
    ''' </summary>
    Private Shared Sub SaveGeneralOutputData()

        DBManagement.TestSuiteDBPath = SaveOutputDatabaseFile
        With DBManagement.TestSuiteDBCommand
            .Parameters.Clear()
            .CommandText = "INSERT INTO General (BEoptVersion, Date, StartTime, EndTime) SELECT @Version, @Date, @StartTime, @EndTime;"
            .Parameters.Add(New SQLite.SQLiteParameter("@Version", Application.ProductVersion))
            .Parameters.Add(New SQLite.SQLiteParameter("@Date", Date.Now.ToShortDateString))
            .Parameters.Add(New SQLite.SQLiteParameter("@StartTime", Date.Now.ToString))
            .Parameters.Add(New SQLite.SQLiteParameter("@EndTime", ""))
            .ExecuteNonQuery()
            For Each g As Group In BEoptProject.Groups
                .Parameters.Clear()
                .CommandText = "INSERT INTO CategoryGroup (ID, Name, DisplayOrder) SELECT @ID, @Name, @DisplayOrder;"
                .Parameters.Add(New SQLite.SQLiteParameter("@ID", g.GroupId))
                .Parameters.Add(New SQLite.SQLiteParameter("@Name", g.Name))
                .Parameters.Add(New SQLite.SQLiteParameter("@DisplayOrder", g.DisplayOrder))
                .ExecuteNonQuery()
            Next
            For Each c As Category In BEoptProject.AllCategories
                .Parameters.Clear()
                .CommandText = "INSERT INTO Category (ID, GroupID, Name, DisplayOrder) SELECT @ID, @GroupID, @Name, @DisplayOrder;"
                .Parameters.Add(New SQLite.SQLiteParameter("@ID", c.ID))
                .Parameters.Add(New SQLite.SQLiteParameter("@GroupID", c.Group.GroupId))
                .Parameters.Add(New SQLite.SQLiteParameter("@Name", c.Name))
                .Parameters.Add(New SQLite.SQLiteParameter("@DisplayOrder", c.DisplayOrder))
                .ExecuteNonQuery()
            Next
            For Each o As [Option] In BEoptProject.AllOptions
                .Parameters.Clear()
                .CommandText = "INSERT INTO Option (ID, CategoryID, Name, DisplayOrder) SELECT @ID, @CategoryID, @Name, @DisplayOrder;"
                .Parameters.Add(New SQLite.SQLiteParameter("@ID", o.ID))
                .Parameters.Add(New SQLite.SQLiteParameter("@CategoryID", o.Category.ID))
                .Parameters.Add(New SQLite.SQLiteParameter("@Name", o.Name))
                .Parameters.Add(New SQLite.SQLiteParameter("@DisplayOrder", o.DisplayOrder))
                .ExecuteNonQuery()
            Next
            For Each ft As FuelType In BEoptProject.FuelTypes
                .Parameters.Clear()
                .CommandText = "INSERT INTO FuelType (ID, Name) SELECT @ID, @Name;"
                .Parameters.Add(New SQLite.SQLiteParameter("@ID", ft.ID))
                .Parameters.Add(New SQLite.SQLiteParameter("@Name", ft.Name))
                .ExecuteNonQuery()
            Next
            For Each eu As EndUse In BEoptProject.EndUses
                .Parameters.Clear()
                .CommandText = "INSERT INTO EndUse (ID, Name, Units, FuelTypeID) SELECT @ID, @Name, @Units, @FuelTypeID;"
                .Parameters.Add(New SQLite.SQLiteParameter("@ID", eu.ID))
                .Parameters.Add(New SQLite.SQLiteParameter("@Name", eu.OutputName))
                .Parameters.Add(New SQLite.SQLiteParameter("@Units", eu.Units))
                If Not eu.FuelType Is Nothing Then
                    .Parameters.Add(New SQLite.SQLiteParameter("@FuelTypeID", eu.FuelType.ID))
                Else
                    ' Passing a DbType picks the SQLiteParameter(name, DbType) overload, so no
                    ' fuel type ID value is supplied for end uses without a fuel type.
                    .Parameters.Add(New SQLite.SQLiteParameter("@FuelTypeID", DbType.AnsiString))
                End If
                .ExecuteNonQuery()
            Next
        End With

    End Sub
    ''' <summary>
    ''' Sets EndTime on every General row; SaveGeneralOutputData inserts one row for each suite run.
    ''' </summary>
    Private Shared Sub UpdateGeneralOutputData()

        With DBManagement.TestSuiteDBCommand
            .Parameters.Clear()
            .CommandText = "UPDATE General SET EndTime = @EndTime;"
            .Parameters.Add(New SQLite.SQLiteParameter("@EndTime", Date.Now.ToString))
            .ExecuteNonQuery()
        End With

    End Sub

    ''' <summary>
    ''' Writes one Test row for each change of geometry file, base building or engine, and keeps its
    ''' row ID; SimEngine is the numeric SimEngineType value.
    ''' </summary>
    Private Shared Sub SaveTestOutputData(ByVal TestName As String, ByVal BaseBuildingName As String, ByVal SimEngine As Integer, ByVal WeatherFile As String)

        With DBManagement.TestSuiteDBCommand
            .Parameters.Clear()
            .CommandText = "INSERT INTO Test (TestName, BaseBuildingName, SimEngine, WeatherFile) SELECT @TestName, @BaseBuildingName, @SimEngine, @WeatherFile;"
            .Parameters.Add(New SQLite.SQLiteParameter("@TestName", TestName))
            .Parameters.Add(New SQLite.SQLiteParameter("@BaseBuildingName", BaseBuildingName))
            .Parameters.Add(New SQLite.SQLiteParameter("@SimEngine", SimEngine))
            .Parameters.Add(New SQLite.SQLiteParameter("@WeatherFile", WeatherFile))
            .ExecuteNonQuery()
            .Parameters.Clear()
            ' last_insert_rowid() returns the ID made by the insert just run on this connection,
            ' which later Simulation rows use as their TestID.
            .CommandText = "SELECT last_insert_rowid()"
            LastTestRowID = Integer.Parse(.ExecuteScalar().ToString())
        End With

    End Sub

    ''' <summary>
    ''' Records one Simulation row that links LastTestRowID to the option this output point used in
    ''' the tested category, then stores its first simulation's end uses under the new row ID.
    ''' </summary>
    Friend Shared Sub SaveSimulationOutputData(op As OutputPoint)

        With DBManagement.TestSuiteDBCommand
            .Parameters.Clear()
            .CommandText = "INSERT INTO Simulation (TestID, OptionID) SELECT @TestID, @OptionID;"
            ' First throws if the output point has no option in the current category.
            Dim selectedOption As [Option] = (From opt As OutputPointOption In op.OutputPointOptions Where opt.Category.ID = CurrentCategory.ID Select opt).First.Option
            .Parameters.Add(New SQLite.SQLiteParameter("@TestID", LastTestRowID))
            .Parameters.Add(New SQLite.SQLiteParameter("@OptionID", selectedOption.ID))
            .ExecuteNonQuery()
            .Parameters.Clear()
            .CommandText = "SELECT last_insert_rowid()"
            LastSimRowID = Integer.Parse(.ExecuteScalar().ToString())
            SaveSimulationEndUseOutputData(op.Simulations(0).EndUses)
        End With

    End Sub

    ''' <summary>
    ''' Writes one SimulationEndUse row for each non-zero end use under LastSimRowID; the command
    ''' text is set once and only the parameters change per row.
    ''' </summary>
    Private Shared Sub SaveSimulationEndUseOutputData(ByVal SimEndUses As IList(Of SimulationEndUse))

        With DBManagement.TestSuiteDBCommand
            .CommandText = "INSERT INTO SimulationEndUse (SimulationID, EndUseID, AnnualValue, AnnualSourceValue) SELECT @SimulationID, @EndUseID, @AnnualValue, @AnnualSourceValue;"
            For Each SimEndUse As SimulationEndUse In SimEndUses
                If SimEndUse.AnnualValue = 0.0 Then Continue For
                .Parameters.Clear()
                .Parameters.Add(New SQLite.SQLiteParameter("@SimulationID", LastSimRowID))
                .Parameters.Add(New SQLite.SQLiteParameter("@EndUseID", SimEndUse.EndUse.ID))
                ' Rounded to five decimals, e.g. 12.3456789 is stored as 12.34568.
                .Parameters.Add(New SQLite.SQLiteParameter("@AnnualValue", Math.Round(SimEndUse.AnnualValue, 5)))
                .Parameters.Add(New SQLite.SQLiteParameter("@AnnualSourceValue", Math.Round(SimEndUse.AnnualSourceValue, 5)))
                .ExecuteNonQuery()
            Next
        End With

    End Sub


    ''' <summary>
    ''' Lists the .inp files in InputDirectory into GeoFileNames and NumGeoFiles and marks each one
    ''' enabled; nothing here returns False.
    ''' </summary>
    Private Shared Function GetTests() As Boolean

        DrawingTestSuite.GetFilesWithExtension(TestGeoExtension, InputDirectory, NumGeoFiles, GeoFileNames)
        ' ReDim gives NumGeoFiles+1 entries; only the first NumGeoFiles are set.
        ReDim GeoEnabled(0 To NumGeoFiles)
        For i As Integer = 0 To NumGeoFiles - 1
            GeoEnabled(i) = True
        Next
        Return True

    End Function

    ''' <summary>
    ''' Reads DefaultOptions.txt, where a Name= line starts a building and each later non-empty line
    ''' is categoryNumber=optionGuid. It then reads Dependents.txt, which adds overrides to
    ''' buildings named there. It shows a message and returns False when an option or category can't
    ''' be found or a building lacks a default for some category; malformed numbers or GUIDs throw.
    ''' </summary>
    Private Shared Function GetBaseBuildings() As Boolean

        'Get current default options
        Dim sr As StreamReader = New StreamReader(DefaultOptionsFile)
        Dim line As String = sr.ReadLine
        Dim currBuilding As BaseBuilding = Nothing
        Try
        While line IsNot Nothing
            line = line.Trim
            ' Lines before the first Name= are ignored, because currBuilding is still Nothing.
            If line.StartsWith("Name=") Then
                BaseBuildingNames(NumBaseBuildings) = line.Replace("Name=", "")
                currBuilding = New BaseBuilding
                currBuilding.Name = BaseBuildingNames(NumBaseBuildings)
                currBuilding.DefaultOptions = New List(Of Tuple(Of Category, [Option]))
                currBuilding.Dependents = New List(Of Tuple(Of Category, Category, [Option]))
                BaseBuildings.Add(currBuilding)
                NumBaseBuildings += 1
            ElseIf (Not currBuilding Is Nothing) AndAlso line.Length > 0 Then
                'Clean line
                line = CleanLine(line)
                ' After CleanLine, the text before '=' is the category number and the rest is the
                ' option GUID; the option must belong to that category to be found.
                Dim catNum As Integer = Integer.Parse(line.Substring(0, line.IndexOf("=")))
                Dim simGuid As Guid = Guid.Parse(line.Substring(line.IndexOf("=") + 1))
                Dim opt As [Option] = (From o As [Option] In BEoptProject.AllOptions Where o.CategoryId = catNum AndAlso o.ID = simGuid Select o).FirstOrDefault()
                If opt Is Nothing Then
                    MessageBox.Show(Path.GetFileName(DefaultOptionsFile) & ": Cannot find option (" & simGuid.ToString & ") in category (" & catNum.ToString & "). Aborting...", "BEopt Test Suite")
                    sr.Close()
                    Return False
                End If
                ' The category stored is taken from the option found, not from the number in the
                ' file.
                currBuilding.DefaultOptions.Add(New Tuple(Of Category, [Option])(opt.Category, opt))
            End If
            line = sr.ReadLine
        End While
        Finally
            sr.Close()
        End Try

        ' Every base building read is enabled, and so starts checked on screen 4.
        ReDim BaseBuildingEnabled(0 To NumBaseBuildings)
        For i As Integer = 0 To NumBaseBuildings - 1
            BaseBuildingEnabled(i) = True
        Next

        'Get dependent options for default building
        sr = New StreamReader(DependentsFile)
        line = sr.ReadLine
        currBuilding = Nothing
        While line IsNot Nothing
            line = line.Trim
            If line.StartsWith("Name=") Then
                ' A Name= line selects an existing building by name; an unknown name sets
                ' currBuilding to Nothing, so its entries are skipped, and with duplicate names
                ' the last match wins.
                Dim buildingName As String = line.Replace("Name=", "")
                currBuilding = Nothing
                For Each b As BaseBuilding In BaseBuildings
                    If b.Name = buildingName Then
                        currBuilding = b
                    End If
                Next
            ElseIf (Not currBuilding Is Nothing) AndAlso line.Length > 0 Then
                'Clean line
                line = CleanLine(line)
                ' These locals have no initializer, so as VB locals they keep their values across
                ' loop iterations; that is how the CategoryName= and DependsOnCategory= values
                ' from earlier lines are still set when a DependsOnOption= line completes the
                ' entry.
                Dim catNum As Integer
                Dim depOnCatNum As Integer
                Dim depOnSimGuid As Guid
                If line.StartsWith("CategoryName=") Then
                    catNum = Integer.Parse(line.Substring(line.IndexOf("=") + 1))
                ElseIf line.StartsWith("DependsOnCategory=") Then
                    depOnCatNum = Integer.Parse(line.Substring(line.IndexOf("=") + 1))
                ElseIf line.StartsWith("DependsOnOption=") Then
                    depOnSimGuid = Guid.Parse(line.Substring(line.IndexOf("=") + 1))
                    Dim depOnCat As Category = (From cat As Category In BEoptProject.AllCategories Where cat.ID = catNum Select cat).FirstOrDefault()
                    If depOnCat Is Nothing Then
                        MessageBox.Show(Path.GetFileName(DependentsFile) & ": Cannot find category (" & catNum.ToString & "). Aborting...", "BEopt Test Suite")
                        sr.Close()
                        Return False
                    End If
                    Dim depOnOpt As [Option] = (From opt As [Option] In BEoptProject.AllOptions Where opt.CategoryId = depOnCatNum AndAlso opt.ID = depOnSimGuid Select opt).FirstOrDefault
                    If depOnOpt Is Nothing Then
                        MessageBox.Show(Path.GetFileName(DependentsFile) & ": Cannot find dependent option (" & depOnSimGuid.ToString & ") in dependent category (" & depOnCatNum.ToString & "). Aborting...", "BEopt Test Suite")
                        sr.Close()
                        Return False
                    End If
                    ' Stored as (tested category, category of the forced option, forced option),
                    ' the layout RunTest reads.
                    currBuilding.Dependents.Add(New Tuple(Of Category, Category, [Option])(depOnCat, depOnOpt.Category, depOnOpt))
                End If
            End If
            line = sr.ReadLine
        End While
        sr.Close()

        'Check for default options in every category
        For Each c As Category In BEoptProject.AllCategories
            For Each b As BaseBuilding In BaseBuildings
                Dim bFound As Boolean = False
                For Each defOpt As Tuple(Of Category, [Option]) In b.DefaultOptions
                    If defOpt.Item1.ID = c.ID Then
                        bFound = True
                        Exit For
                    End If
                Next
                If Not bFound Then
                    MessageBox.Show("A default option for the " & b.Name & " building is not specified for the category: " & c.Name & ".", "BEopt Test Suite")
                    Return False
                End If
            Next
        Next

        Return True

    End Function

    ''' <summary>
    ''' Keeps an engine enabled only if the chosen suite enabled it and its application setting is
    ''' on; fails when none remain.
    ''' </summary>
    Private Shared Function GetSimEngines() As Boolean

        For i As Integer = 0 To NumSimEngines - 1
            If SimEngineEnabled(i) Then
                Select Case i
                    Case SimEngine.SimEngineType.DOE2
                        SimEngineEnabled(i) = Properties.Settings.Default.EnableDOE2
                    Case SimEngine.SimEngineType.EnergyPlus
                        SimEngineEnabled(i) = Properties.Settings.Default.EnableEnergyPlus
                    Case SimEngine.SimEngineType.CSE
                        SimEngineEnabled(i) = Properties.Settings.Default.EnableCSE
                    Case SimEngine.SimEngineType.SEEM
                        SimEngineEnabled(i) = Properties.Settings.Default.EnableSEEM
                End Select
            End If
        Next

        'Check for at least one enabled simulation engine
        If AllOptionsUnselected(SimEngineEnabled) Then
            MessageBox.Show("No simulation engines are currently enabled; start BEopt normally and enable simulation engines under Tools > Settings. Aborting...", "BEopt Test Suite")
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Copies every project category's name in order and enables each one, so all start checked on
    ''' screen 5.
    ''' </summary>
    Private Shared Function GetCategories() As Boolean

        For i As Integer = 1 To NumCategories
            CatNames(i - 1) = BEoptProject.AllCategories(i - 1).Name
            CatEnabled(i - 1) = True
        Next

        Return True

    End Function

    ''' <summary>
    ''' Cuts the line at its first tab, then at its first space, leaving only the key=value part,
    ''' e.g. '5=abc' followed by a tab and a note becomes '5=abc'. A tab or space at position 0 is
    ''' kept, but callers pass trimmed lines.
    ''' </summary>
    Private Shared Function CleanLine(ByVal inline As String) As String

        Dim OutputStr As String = inline
        If OutputStr.IndexOf(vbTab) > 0 Then OutputStr = OutputStr.Substring(0, OutputStr.IndexOf(vbTab))
        If OutputStr.IndexOf(" ") > 0 Then OutputStr = OutputStr.Substring(0, OutputStr.IndexOf(" "))
        Return OutputStr

    End Function

    ''' <summary>
    ''' Shows one wizard screen of check boxes, or radio buttons when useRadioButtons is set. It
    ''' returns numOptions+1 flags where entry i is option i-1 and entry 0 is unused, while names,
    ''' enabled and checked flags are read 0-based. On Cancel every entry is False, which the
    ''' earlier screens treat as a reason to stop; the last screen's button reads Finish instead of
    ''' Next.
    ''' </summary>
    Private Shared Function ChooseOptions(ByVal numOptions As Integer, ByVal OptionNames() As String, ByVal Enabled() As Boolean, ByVal Checked() As Boolean, ByVal screenNum As Integer, ByVal numScreens As Integer, ByVal itemName As String, ByVal sequentialRuns As Boolean, Optional ByVal useRadioButtons As Boolean = False) As Boolean()

        Dim OptionSelected(numOptions) As Boolean

        Dim Options As IList(Of Control) = New List(Of Control)
        For i As Integer = 1 To numOptions
            Dim c As Control
            If useRadioButtons Then
                c = New RadioButton
                DirectCast(c, RadioButton).Checked = Checked(i - 1)
            Else
                c = New CheckBox
                DirectCast(c, CheckBox).Checked = Checked(i - 1)
            End If
            c.AutoSize = True
            ' Names are shown without path or extension, so a geometry file house.inp appears as
            ' house.
            c.Text = Path.GetFileNameWithoutExtension(OptionNames(i - 1))
            c.Enabled = Enabled(i - 1)
            Options.Add(c)
        Next
        Dim nextText As String = "Next"
        If screenNum = numScreens Then nextText = "Finish"
        Dim multstr As String = String.Empty
        If sequentialRuns Then multstr = "Multiple " & itemName & " will be run sequentially."
        Dim dcf As New BEoptCommon.DynamicControlsForm("Test Suite [" & screenNum.ToString & "/" & numScreens.ToString & "]", "Select the " & itemName & " you wish to run. " & multstr, Options, Not useRadioButtons, nextText, 400)
        Dim OKToRun As DialogResult = dcf.ShowDialog()
        If OKToRun = DialogResult.Cancel Then Return OptionSelected

        'Get results
        For i As Integer = 1 To numOptions
            If useRadioButtons Then
                OptionSelected(i) = DirectCast(Options(i - 1), RadioButton).Checked
            Else
                OptionSelected(i) = DirectCast(Options(i - 1), CheckBox).Checked
            End If
        Next

        Return OptionSelected

    End Function

    ''' <summary>
    ''' True for an empty array or one with no True entry; entry 0 of a ChooseOptions result is
    ''' never set, so it stays False and does not change the answer.
    ''' </summary>
    Private Shared Function AllOptionsUnselected(ByVal options() As Boolean) As Boolean

        For Each op As Boolean In options
            If op Then Return False
        Next
        Return True

    End Function

    ''' <summary>
    ''' Sets CurrOptionID to the option this output point used in the current category, or
    ''' Guid.Empty if it has none; if several match, the last one wins.
    ''' </summary>
    Private Shared Sub SetOptionName(ByVal outputPt As OutputPoint)

        CurrOptionID = Guid.Empty
        For Each opt As OutputPointOption In outputPt.OutputPointOptions
            If opt.Category.ID = (BEoptProject.AllCategories(CurrCategoryNum - 1)).ID Then
                CurrOptionID = opt.Option.ID
            End If
        Next

    End Sub
    ''' <summary>
    ''' Appends one pipe-separated line to the suite log with the current test file, engine,
    ''' building, category and option, then the error file and text. Messages starting with
    ''' WARNING:, in any case and after trimming, are dropped.
    ''' </summary>
    Public Shared Sub LogError(ByVal ErrFile As String, ByVal ErrStr As String)

        'Ignore warnings
        If ErrStr.Trim.ToUpper.StartsWith("WARNING:") Then Exit Sub

        'Get option name
        Dim OptionStr As String = String.Empty
        ' While HPXML is being built, CurrOptionID already names the option; otherwise the option
        ' is taken from the output point whose first simulation's xml file matches ErrFile, and
        ' CurrOptionID is cleared again afterwards.
        If Not CurrOptionID = Guid.Empty Then
            OptionStr = (From o As [Option] In BEoptProject.AllOptions Where o.ID = CurrOptionID Select o.Name).FirstOrDefault()
        ElseIf Not RunMgr.NewCaseIterOutputPoints Is Nothing Then
            'On first iteration, need to get guid by finding associated option point
            Dim outputPt As OutputPoint
            For Each outputPt In RunMgr.NewCaseIterOutputPoints
                If outputPt.Simulations(0).xmlFileName = ErrFile Then
                    SetOptionName(outputPt)
                    OptionStr = (From o As [Option] In BEoptProject.AllOptions Where o.ID = CurrOptionID Select o.Name).FirstOrDefault()
                    CurrOptionID = Guid.Empty
                    Exit For
                End If
            Next
        End If

        ' The log is opened for each message and closed by Using, so no writer stays open between
        ' errors.
        Using sw As StreamWriter = CommonMethods.NewStreamWriter(SaveOutputLog, True, 5, 1000, Nothing)
            sw.WriteLine("Test=" & GeoFileNames(CurrGeoNum - 1) & " | SimEngine=" & CType((CurrSimEngineNum - 1), SimEngine.SimEngineType).ToString & " | Building=" & BaseBuildings(CurrBaseBuildingNum - 1).Name & " | Category=" & (BEoptProject.AllCategories(CurrCategoryNum - 1)).Name & " | Option=" & OptionStr & " | Error=" & ErrFile & ": " & ErrStr)
        End Using

    End Sub

End Class
