using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.BEoptCommon.Properties;
using MELTEBEX.BEopt.ObjLibCS;
using MELTEBEX.BEopt.ObjLibVB;
using Xunit;
using static MELTEBEX.BEopt.BEoptCommon.CommonEnums;

namespace MELTEBEX.BEopt.Tests
{
    /// <summary>
    /// Runs started as the main form starts them: the run manager writes the case's building descriptions, the
    /// simulation manager runs them on the workflow stand-in shipped beside the program, and the results come back
    /// through the output database into the case's output points.
    /// </summary>
    public class RunTests : IDisposable
    {
        private readonly Form _form = new Form();
        private readonly List<string> _errors = new List<string>();
        private readonly string _dir = Path.GetDirectoryName(typeof(RunTests).Assembly.Location), _epwDir = Settings.Default.EPWdir;
        private readonly string _inputs = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

        public RunTests()
        {
            typeof(ApplicationInfo).GetField("_startuppath", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, _dir);
            Settings.Default.EPWdir = Path.Combine(_dir, "Weather");
            BEoptProject.InitializeProject(string.Empty);
            // The run folder is numbered by counting the program's processes, which a test host has none of.
            typeof(RunMgr).GetField("_inputDirName", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, _inputs);
            _form.Show();
            RunMgr.Init(_form);
            RunMgr.UpdateErrorWindow += OnError;
            RunMgr.RunMgrStateChanged += OnState;
            RunMgr.RunMgrCaseChanged += OnCase;
            RunMgr.RunMgrCaseChanging += OnState;
            RunMgr.SimStateChanged += OnSim;
            RunMgr.UpdateProgressBar += OnProgress;
            RunMgr.UpdateProgressLabel += OnCase;
        }

        public void Dispose()
        {
            RunMgr.UpdateErrorWindow -= OnError;
            RunMgr.RunMgrStateChanged -= OnState;
            RunMgr.RunMgrCaseChanged -= OnCase;
            RunMgr.RunMgrCaseChanging -= OnState;
            RunMgr.SimStateChanged -= OnSim;
            RunMgr.UpdateProgressBar -= OnProgress;
            RunMgr.UpdateProgressLabel -= OnCase;
            RunMgr.aborting = true;   // the run manager's handlers leave later users of the simulation manager alone
            _form.Dispose();
            Settings.Default.EPWdir = _epwDir;
            CommonMethods.DirDeleteIfExists(_inputs);
        }

        // The main form's handlers; the run manager raises most of them unchecked.
        private void OnError(string file, string text) { _errors.Add(file + ": " + text); }
        private static void OnState(RunMgrState state, bool autosave) { }
        private static void OnState(bool autosave) { }
        private static void OnCase(int number) { }
        private static void OnSim(string file, SimulationStatus status) { }
        private static void OnProgress(float value, float max) { }

        /// <summary>A new case of the mode with a drawn one-story 40 ft x 30 ft house and its view, as the main form and case tab give it.</summary>
        private BEoptCase NewCase(AnalysisModeEnum mode)
        {
            BEoptCase aCase = BEoptProject.CreateCase(Settings.Default.DefaultWeatherFile);
            aCase.AnalysisMode = AnalysisModeFactory.GetAnalysisModeObject(mode);
            aCase.UpdateErrorWindow += OnError;
            string level(char c) => string.Concat(Enumerable.Repeat(new string(c, 40) + "|", 30));
            var geo = new DrawingGeometry(aCase.ID, 50, 4, 8, 1, 0, 0, 3, "0|^" + level('S') + "^" + level('L') + "^" + level('A'), 1, 0, 0, 0, 0, 1, 3, 2, null);
            for (short lvl = 0; lvl <= 6; lvl++)
                geo.stories.Add(new Story(lvl, lvl >= 2 && lvl <= 5 ? 8.0 : (double?)null, Story.RoofTypeNum.Gable, Story.RoofStructureType.TrussCantilever,
                    lvl >= 3 && lvl <= 5 ? 0.5 : (double?)null, (Story.StoryTypeEnum)lvl));
            geo.UpdateCellPos(2000, 2000, 10, 10);
            var view = new OpenTK.GLControl();
            _form.Controls.Add(view);
            geo.DwgRenderer = new DrawingRendering(view, 0, 0, 1);
            aCase.DwgGeo = geo;
            return aCase;
        }

        private static void Select(BEoptDesign design, params string[] options)
        {
            foreach (string option in options) design.DesignOptions.First(d => d.Option.Name == option).Selected = true;
        }

        private static string Options(OutputPoint point, params string[] categories)
        {
            return string.Join("|", categories.Select(c => point.OutputPointOptions.First(o => o.Option.Category.Name == c).Option.Name));
        }

        /// <summary>Starts the case's run and waits until the run manager is done.</summary>
        private void Run(BEoptCase aCase)
        {
            RunMgr.StartCaseRuns(new List<BEoptCase> { aCase }, new List<int> { 0 }, false);
            WaitForTheRun();
            Assert.Empty(_errors);
            Assert.Equal(RunMgrState.Done, RunMgr.State);
        }

        /// <summary>Pumps the form's messages until the run manager is done, for at most a minute.</summary>
        private static void WaitForTheRun()
        {
            for (var clock = Stopwatch.StartNew(); RunMgr.State != RunMgrState.Done && clock.Elapsed.TotalSeconds < 60; Thread.Sleep(10))
                Application.DoEvents();
        }

        [Fact]
        public void ParametricRunSimulatesEveryCombinationAndBringsItsResultsIntoThePoints()
        {
            // A retrofit: the existing house's furnace, kept at a fixed size, is first sized by the workflow's sizing run.
            BEoptCase aCase = NewCase(AnalysisModeEnum.parametric);
            aCase.ApplicationType = BEoptCase.ApplicationTypeEnum.retrofit;
            BEoptDesign existing = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Existing);
            existing.HeatingSizeType = HVACsizeType.fixedSize;
            Select(aCase.GetDesign(BEoptDesign.DesignTypeEnum.Parametric), "R-21, 2x6", "SEER 16");

            Run(aCase);

            Assert.True(existing.FixedHeatingSizekBtuh > 5);
            var points = aCase.OutputPoints.ToDictionary(p => Options(p, "Wood Stud", "Central Air Conditioner"), p => p.CostEnergyValue);
            Assert.Equal(new[] { "R-13, 2x4|SEER 13", "R-13, 2x4|SEER 16", "R-21, 2x6|SEER 13", "R-21, 2x6|SEER 16" }, points.Keys.OrderBy(k => k));
            Assert.All(aCase.OutputPoints.SelectMany(p => p.Simulations), s => Assert.Equal(SimulationStatus.Successful, s.Status));
            // Read back from the output database: the better-insulated walls lose less heat and cost more.
            Assert.True(points["R-21, 2x6|SEER 13"].SiteEnergyUseAbs < points["R-13, 2x4|SEER 13"].SiteEnergyUseAbs);
            Assert.True(points["R-21, 2x6|SEER 13"].SourceEnergySavingsPercent > 0);
            Assert.True(points["R-21, 2x6|SEER 16"].AnnualizedCosts > points["R-21, 2x6|SEER 13"].AnnualizedCosts);
        }

        [Fact]
        public void OptimizationRunIteratesFromTheStartAndPicksTheOptimalPoints()
        {
            BEoptCase aCase = NewCase(AnalysisModeEnum.optimization);
            Select(aCase.GetDesign(BEoptDesign.DesignTypeEnum.Optimization), "R-21, 2x6", "5.0 kW");

            Run(aCase);

            // Walls first (the cheaper saving), then PV on top of them, found in the second iteration.
            Assert.Equal(new[] { "R-13, 2x4|None", "R-21, 2x6|None", "R-21, 2x6|5.0 kW" },
                aCase.OutputPoints.Where(p => p.IsOptimal).OrderBy(p => p.OptimalDisplayOrder).Select(p => Options(p, "Wood Stud", "PV System")));
            Assert.Equal(2, aCase.OutputPoints.Max(p => p.IterationNumber));
        }

        [Fact]
        public void GeneratingInputFilesWritesTheSelectedPointsInputsWithoutSimulating()
        {
            BEoptCase aCase = NewCase(AnalysisModeEnum.parametric);
            Select(aCase.GetDesign(BEoptDesign.DesignTypeEnum.Parametric), "R-21, 2x6");
            Run(aCase);
            OutputPoint point = aCase.OutputPoints.First(p => Options(p, "Wood Stud") == "R-21, 2x6");

            string folder = RunMgr.StartGenerateFileRuns(aCase, aCase.Economics.AnalysisPd, 0, new List<OutputPoint> { point }, true);
            WaitForTheRun();

            // The building description and its weather file, which the workflow takes, and no simulation's results.
            Assert.Equal(new[] { "1.xml", "USA_CO_Denver.epw" }, Directory.GetFiles(folder, "*", SearchOption.AllDirectories).Select(Path.GetFileName).OrderBy(f => f));
            Assert.Contains("<CavityInsulationRvalue>21</CavityInsulationRvalue>", System.IO.File.ReadAllText(Path.Combine(folder, "1.xml")));
        }

        [Fact]
        public void ARunWithNoWeatherFileIsRefusedWithTheProgramsMessage()
        {
            BEoptCase aCase = NewCase(AnalysisModeEnum.design);
            string empty = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(empty);
            Settings.Default.EPWdir = empty;
            string shown = null;
            var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                // The message box is a form of its own while it waits for the user.
                Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Text == "EPW Directory");
                if (box == null) return;
                shown = (string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box);
                box.Close();
            };
            timer.Start();

            string inputs = RunMgr.StartCaseRuns(new List<BEoptCase> { aCase }, new List<int> { 0 }, false);

            timer.Dispose();
            Directory.Delete(empty);
            Assert.Equal("No EPW weather file is specified. Please specify a valid weather directory.", shown);
            Assert.Equal(string.Empty, inputs);
            Assert.Empty(aCase.OutputPoints);
        }
    }
}
