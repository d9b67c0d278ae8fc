Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Windows.Forms
Imports MELTEBEX.BEopt.BEoptCommon
Imports MELTEBEX.BEopt.BEoptCommon.Properties
Imports MELTEBEX.BEopt.BEoptUIVB

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The main program's start: its command line and the main form's first project.
''' </summary>
<Collection("Main form")>
Public Class MainFormTests

    ''' <summary>
    ''' Runs from the test's folder, which holds the shipped data, with the given command line.
    ''' </summary>
    Friend Shared Sub StartAs(ParamArray args As String())
        ' Points the program's startup path at the folder holding the test assembly, so data the
        ' program looks up under its startup path comes from the shipped copy beside the tests.
        Dim dir As String = Path.GetDirectoryName(GetType(MainFormTests).Assembly.Location)
        GetType(ApplicationInfo).GetField("_startuppath", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, dir)
        ' The application object sits in the program's My namespace and can only be reached by
        ' reflection; replacing its InternalCommandLine means any later read of the program's
        ' command line, such as CmdLineArgManager.Init, sees args instead of the test host's own
        ' arguments.
        Dim myProject As Type = GetType(BEopt_MainForm).Assembly.GetType("MELTEBEX.BEopt.BEoptUIVB.My.MyProject")
        Dim app As Object = myProject.GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        app.GetType().GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(app, New ReadOnlyCollection(Of String)(args))
    End Sub

    ''' <summary>
    ''' Starts and shows the main window as the program does, with the given command line and no splash: the program's
    ''' code reaches its main window as the form's default instance.
    ''' </summary>
    Friend Shared Function StartMainForm(ParamArray args As String()) As BEopt_MainForm
        StartAs(args)
        ' Turning off the splash and marking the project clean before the form appears keeps a
        ' modal splash or a save question from halting the test before the form shows.
        Settings.Default.DoNotAskAgainSplash = True
        ApplicationInfo.IsProjectDirty = False
        ' Reading the BEopt_MainForm property of My.Forms creates the default instance when none
        ' is live, so each test gets a fresh form after the previous one is closed.
        Dim forms As Object = GetType(BEopt_MainForm).Assembly.GetType("MELTEBEX.BEopt.BEoptUIVB.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim form = CType(forms.GetType().GetProperty("BEopt_MainForm").GetValue(forms), BEopt_MainForm)
        form.Show()
        ' Runs the messages queued while the form was shown, so handlers posted during startup
        ' have finished before the test reads the form's controls.
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub MainFormLoadsWithTheNewProjectsCaseTab()
        ' A new project starts with exactly one case, and the form shows exactly one case tab for
        ' it.
        Using form = StartMainForm()
            Assert.Equal(1, form.tbCases.TabPages.Count)
            Assert.Equal(1, ObjLibCS.BEoptProject.Cases.Count)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub CommandLineRefusesAProjectWithAGeometryInput()
        ' The project and geometry input options together make Init throw InvalidCmdLineArgs; with
        ' the project option alone, Init succeeds and ProjectFile returns the name exactly as
        ' given.
        StartAs("--project", "house.BEopt", "--geoInput", "house.inp")
        Assert.Throws(Of CmdLineArgManager.InvalidCmdLineArgs)(Sub() CmdLineArgManager.Init())
        StartAs("--project", "house.BEopt")
        CmdLineArgManager.Init()
        Assert.Equal("house.BEopt", CmdLineArgManager.ProjectFile())
    End Sub

    <Fact>
    Public Sub WithLocalTheProgramFindsItsDataTwoFoldersUpAndConverts()
        ' Builds the path from the test assembly four folders up and then down into the program's
        ' build output, so the program runs as a separate process under mono and not inside the
        ' test host.
        Dim program As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(MainFormTests).Assembly.Location), "..", "..", "..", "..", "005_MELTEBEXBEoptBEoptUIVB", "src", "bin", "Debug", "MELTEBEX.BEopt.BEoptUIVB.exe"))
        Dim output As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".xml")
        Using run = Process.Start(New ProcessStartInfo("mono", $"""{program}"" --local --geoInput ""{GeometryJobTests.HouseFile}"" --geoOutput ""{output}""") With {.UseShellExecute = False})
            ' A run still going after two minutes is killed, and the assertion then depends only
            ' on whether the output file was written.
            If Not run.WaitForExit(120000) Then run.Kill()
        End Using

        ' The file's existence is the only check; it is deleted afterwards so the temp folder does
        ' not fill up across runs.
        Assert.True(File.Exists(output))
        File.Delete(output)
    End Sub

    Friend Shared Function MenuItem(form As BEopt_MainForm, name As String) As ToolStripMenuItem
        ' Reaches non-public menu-item properties by name; a misspelled name makes GetProperty
        ' return Nothing, and the call then fails with a NullReferenceException.
        Return CType(GetType(BEopt_MainForm).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), ToolStripMenuItem)
    End Function

    <Fact>
    Public Sub ModeAndOptionsGraphMenuItemsChangeTheSelectedCase()
        Using form = StartMainForm()
            Dim aCase As ObjLibCS.BEoptCase = ObjLibCS.BEoptProject.Cases(0)
            ' Each mode click changes the first case's AnalysisModeID, and each graph-metric item
            ' sets its OptionsMetric, all checked on the same case object.
            form.ParametricModeToolStripMenuItem.PerformClick()
            Assert.Equal(ObjLibCS.AnalysisModeEnum.parametric, aCase.AnalysisModeID)
            form.OptimizationModeToolStripMenuItem1.PerformClick()
            Assert.Equal(ObjLibCS.AnalysisModeEnum.optimization, aCase.AnalysisModeID)
            MenuItem(form, "presentToolStripMenuItem").PerformClick()
            Assert.Equal(CommonEnums.EnumOptionsMetric.PresentValue, aCase.OptionsMetric)
            MenuItem(form, "initialCostToolStripMenuItem").PerformClick()
            Assert.Equal(CommonEnums.EnumOptionsMetric.InitialCost, aCase.OptionsMetric)
            ApplicationInfo.IsProjectDirty = False
            form.Close()
        End Using
    End Sub
End Class
