Imports System.Collections.ObjectModel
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

    Public Sub New()
        Dim dir As String = Path.GetDirectoryName(GetType(RunButtonTests).Assembly.Location)
        GetType(ApplicationInfo).GetField("_startuppath", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, dir)
        Dim app As Object = GetType(BEopt_MainForm).Assembly.GetType("MELTEBEX.BEopt.BEoptUIVB.My.MyProject").GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        app.GetType().GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(app, New ReadOnlyCollection(Of String)({}))
        ' The run folder is numbered by counting the program's processes, which a test host has none of.
        GetType(RunMgr).GetField("_inputDirName", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, _inputs)
        Settings.Default.DoNotAskAgainSplash = True
        Settings.Default.DoNotAskAgainCostWarning = False
        ApplicationInfo.IsProjectDirty = False
        _form = New BEopt_MainForm()
        _form.Show()
        Application.DoEvents()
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
        Dim clock = Stopwatch.StartNew()
        Do Until (RunMgr.State = RunMgrState.Done AndAlso _messages.Any()) OrElse clock.Elapsed.TotalSeconds > 60
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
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
End Class
