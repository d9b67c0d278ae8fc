Imports System.Reflection
Imports System.Windows.Forms
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.CommonEnums
Imports MELTEBEX.BEopt.BEoptCommon.Properties
Imports MELTEBEX.BEopt.BEoptUIVB
Imports MELTEBEX.BEopt.ObjLibCS
Imports MELTEBEX.BEopt.ObjLibVB

''' <summary>
''' The main form's Run menu item on the new project's case, with a drawn house for the runs, and
''' the jobs of the Output screen on a run's results.
''' </summary>
<Collection("Main form")>
Public Class RunButtonTests
    Implements IDisposable

    Private ReadOnly _form As BEopt_MainForm
    Private ReadOnly _case As BEoptCase
    Private ReadOnly _inputs As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly _messages As New List(Of String)
    Private ReadOnly _answer As New Timer With {.Interval = 100}
    ''' <summary>The file the user names in a save dialog.</summary>
    Private _saveAs As String

    Public Sub New()
        ' The run folder is numbered by counting the program's processes, which a test host has none of.
        GetType(RunMgr).GetField("_inputDirName", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, _inputs)
        Settings.Default.DoNotAskAgainCostWarning = False
        ' The program has one main form: the handlers that earlier tests' forms gave the run manager go with them.
        For Each handlers In GetType(RunMgr).GetFields(BindingFlags.NonPublic Or BindingFlags.Static).Where(Function(f) GetType([Delegate]).IsAssignableFrom(f.FieldType))
            handlers.SetValue(Nothing, Nothing)
        Next
        _form = MainFormTests.StartMainForm()
        _case = BEoptProject.Cases.Single()
        ' The user's part: the cost warning and the message boxes are closed, and the run dialog's Run is pressed.
        AddHandler _answer.Tick, AddressOf Answer
        _answer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _answer.Dispose()
        ApplicationInfo.IsProjectDirty = False
        _form.Close()
        _form.Dispose()
        CommonMethods.DirDeleteIfExists(_inputs)
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each shown As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf shown Is RunDialog Then
                CType(shown, RunDialog).runBtn.PerformClick()
            ElseIf TypeOf shown Is CostWarning Then
                shown.Close()
            ElseIf TypeOf shown Is HourlyOutputDialog Then
                CType(shown, HourlyOutputDialog).OK_Button.PerformClick()
            ElseIf shown.GetType().Name = "DialogForm" Then
                ' A save dialog: the file's name is typed and Save pressed.
                Dim dialog As Object = shown.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(shown)
                CType(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog), ComboBox).Text = _saveAs
                CType(GetType(FileDialog).GetField("openSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog), Button).PerformClick()
            ElseIf shown.GetType().Name = "MessageBoxForm" Then
                _messages.Add(CStr(shown.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(shown)))
                shown.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' A one-story 40 ft x 30 ft house on a slab under an attic, drawn into the case as the geometry screen leaves it.
    ''' </summary>
    Private Sub DrawHouse()
        Dim level = Function(c As Char) String.Concat(Enumerable.Repeat(New String(c, 40) & "|", 30))
        Dim geo As New DrawingGeometry(_case.ID, 50, 4, 8, 1, 0, 0, 3, "0|^" & level("S"c) & "^" & level("L"c) & "^" & level("A"c), 1, 0, 0, 0, 0, 1, 3, 2, Nothing)
        For lvl As Short = 0 To 6
            geo.stories.Add(New Story(lvl, If(lvl >= 2 AndAlso lvl <= 5, 8.0, CType(Nothing, Double?)), Story.RoofTypeNum.Gable,
                                      Story.RoofStructureType.TrussCantilever, If(lvl >= 3 AndAlso lvl <= 5, 0.5, CType(Nothing, Double?)), CType(lvl, Story.StoryTypeEnum)))
        Next
        geo.UpdateCellPos(2000, 2000, 10, 10)
        geo.DwgRenderer = _case.DwgGeo.DwgRenderer
        _case.DwgGeo = geo
    End Sub

    ''' <summary>
    ''' A parametric run of the two wall insulations, started from the Run menu; pumps the form's messages until it is done.
    ''' </summary>
    Private Sub RunTwoWalls()
        DrawHouse()
        _form.ParametricModeToolStripMenuItem.PerformClick()
        _case.GetDesign(BEoptDesign.DesignTypeEnum.Parametric).DesignOptions.First(Function(d) d.Option.Name = "R-21, 2x6").Selected = True

        _form.RunToolStripMenuItem1.PerformClick()
        PumpUntil(Function() RunMgr.State = RunMgrState.Done AndAlso _messages.Any())
    End Sub

    <Fact>
    Public Sub ARunWithACategoryLeftUnselectedIsRefused()
        ' The reference design is the user's design, so the first design named is the reference.
        Dim design As BEoptDesign = _case.GetDesign(BEoptDesign.DesignTypeEnum.Design)
        Dim category As Category = _case.VisibleCategories.First(Function(c) c.Name = "Wood Stud")
        For Each chosen In design.SelectedDesignOptionsInCategory(category)
            chosen.Selected = False
        Next

        _form.RunToolStripMenuItem1.PerformClick()

        Assert.Equal("Missing selection. You must select an option in case """ & _case.Name & """, design """ & _case.Designs(0).Name & """, category ""Wood Stud"".", _messages.Single())
        Assert.False(_case.HasOutput)
    End Sub

    <Fact>
    Public Sub TheRunMenuRunsTheCaseAndShowsItsResultsOnTheOutputScreen()
        RunTwoWalls()

        Assert.Contains("Finished!", _messages)
        Assert.Equal(2, _case.OutputPoints.Count)
        Dim tab As CaseTabPage = CType(_form.tbCases.SelectedTab, CaseTabPage)
        Assert.True(tab.OutputControl.Visible)
        ' The output screen's point selector lists the results.
        Assert.NotEmpty(tab.CaseOutputToolStripControl.tscbSelect.Items)
    End Sub

    <Fact>
    Public Sub AResultPointExportsToANewCaseWithItsOptions()
        RunTwoWalls()
        Dim point As OutputPoint = _case.OutputPoints.First(Function(p) p.OutputPointOptions.Any(Function(o) o.Option.Name = "R-21, 2x6"))
        OutputPoint.ClearSelectedOutputPoints(_case.OutputPoints)
        point.IsSelected = True

        _form.ExportToCaseToolStripMenuItem.PerformClick()

        Dim exported As BEoptDesign = BEoptProject.Cases.Last().Designs.Single(Function(d) d.DesignType = BEoptDesign.DesignTypeEnum.Design)
        Assert.Equal(point.Name, exported.Name)
        Assert.Equal("R-21, 2x6", exported.DesignOptions.Single(Function(d) d.Selected AndAlso d.Option.Category.Name = "Wood Stud").Option.Name)
    End Sub


    ''' <summary>Picks the result point of the better walls in the Output screen's point list, as the user does.</summary>
    Private Function SelectBetterWalls() As OutputPoint
        Dim point As OutputPoint = _case.OutputPoints.First(Function(p) p.OutputPointOptions.Any(Function(o) o.Option.Name = "R-21, 2x6"))
        CType(_form.tbCases.SelectedTab, CaseTabPage).CaseOutputToolStripControl.tscbSelect.Text = point.Name
        Return point
    End Function

    ''' <summary>Pumps the form's messages until the condition holds, for at most a minute.</summary>
    Private Shared Sub PumpUntil(done As Func(Of Boolean))
        Dim clock = Stopwatch.StartNew()
        Do Until done() OrElse clock.Elapsed.TotalSeconds > 60
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    <Fact>
    Public Sub TheDetailedReportHoldsTheInputsAndEachPointsOutputs()
        RunTwoWalls()
        _saveAs = Path.Combine(_inputs, "Detailed Report.csv")

        _form.GenerateDetailedReportToolStripMenuItem.PerformClick()

        Dim lines As String() = File.ReadAllLines(_saveAs)
        Assert.Equal("Case: " & _case.Name, lines(0))
        Assert.Equal({",Input - General", ",Input - Geometry Screen", ",Input - Options Screen", ",Input - Site Screen", ",Output - Option Names", ",Output - Cost/Energy Graph Metrics",
                      ",Output - End Use Graph Metrics", ",Output - Options Graph Metrics", ",Output - Simulation End Uses", ",Output - Simulation Utility Bills",
                      ",Output - Simulation Cost Multipliers", ",Output - Cash Flows"}, lines.Where(Function(l) l.StartsWith(",Input") OrElse l.StartsWith(",Output")))
        Assert.Contains(",,Analysis Mode,Parametric", lines)
        Assert.Contains(lines, Function(l) l.StartsWith(",,Pt 2,North,""R-21, 2x6"","))
    End Sub

    <Fact>
    Public Sub TheOptionsGraphExportsThePointAgainstTheReferenceAsCsv()
        RunTwoWalls()
        SelectBetterWalls()
        _form.ShowDifferencesOnlyToolStripMenuItem.PerformClick()
        _saveAs = Path.Combine(_inputs, "Options.csv")

        MainFormTests.MenuItem(_form, "exportDataToolStripMenuItem").PerformClick()

        Dim lines As String() = File.ReadAllLines(_saveAs)
        Assert.Equal("Group Name,Category Name,Ref Option Name,Current Option Name,Present Value", lines(0))
        ' Only the walls differ between the two points.
        Assert.Equal(3, lines.Length)
        Assert.Equal("Walls", lines(1))
        Assert.StartsWith(",Wood Stud,""R-13, 2x4"",""R-21, 2x6"",""$", lines(2))
    End Sub

    <Fact>
    Public Sub TimeseriesOutputNamesTheColumnsAfterThePoint()
        RunTwoWalls()
        Dim point As OutputPoint = SelectBetterWalls()

        _form.TimeseriesOutputToolStripMenuItem.PerformClick()
        PumpUntil(Function() RunMgr.State = RunMgrState.Done)

        Dim csv As String = RunMgr.DViewCSVsMap(point.Name)
        Assert.Equal({point.Name & " - Date/Time", point.Name & " - Heating Load [W]", point.Name & " - Cooling Load [W]"}, File.ReadAllLines(csv)(1).Split(","c))
    End Sub

    <Fact>
    Public Sub ASimulationsErrorIsShownInTheErrorWindow()
        ' A weather file whose hour has no temperature: the simulation fails on it.
        Dim weather As String = Directory.CreateDirectory(_inputs & "-weather").FullName
        File.WriteAllText(Path.Combine(weather, "USA_CO_Denver.epw"), String.Join(vbLf, File.ReadLines(Path.Combine(ApplicationInfo.StartupPath, "Weather", "USA_CO_Denver.epw")).Take(8)) & vbLf & "1999,1,1,1,0,?,-,-" & vbLf)
        Dim epwDir As String = Settings.Default.EPWdir
        Settings.Default.EPWdir = weather
        _case.WeatherFileName = Path.Combine(weather, "USA_CO_Denver.epw")
        Try
            RunTwoWalls()
        Finally
            Settings.Default.EPWdir = epwDir
            CommonMethods.DirDeleteIfExists(weather)
        End Try

        Dim window As Form = Application.OpenForms.OfType(Of UICS.Errors)().Single()
        Assert.True(window.Visible)
        Assert.Contains("1.xml:  Error: ", window.Controls.OfType(Of TextBox)().Single().Text)
        Assert.All(_case.OutputPoints.SelectMany(Function(p) p.Simulations), Sub(sim) Assert.Equal(SimulationStatus.failed, sim.Status))
    End Sub
End Class
