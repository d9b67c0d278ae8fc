/*
 * Drives real WinForms controls on shown forms to check the option grid, the option strips and the
 * cost-energy chart's data export. The static constructor points the program's startup path and
 * data folders at the test output before any test runs, and each test then builds a fresh case
 * through NewProjectCase. Find reaches inner controls by walking the control tree, mouse events
 * are raised through Control's protected handlers, and a timer answers the export's save dialog.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.BEoptCommon.Properties;
using MELTEBEX.BEopt.ObjLibCS;
using MELTEBEX.BEopt.UICS;
using Xunit;
using Metric = MELTEBEX.BEopt.BEoptCommon.CommonEnums.EnumCostEnergyMetric;

// The project (BEoptProject) is one per process: tests that make one must not run side by side.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace MELTEBEX.BEopt.Tests
{
    public class UiControlsTests
    {
        // The program's data (databases, weather, emissions) is built beside the tests; under the test
        // host the startup folder would be the host's own.
        static UiControlsTests()
        {
            string dir = Path.GetDirectoryName(typeof(UiControlsTests).Assembly.Location);
            // The private static field is written through reflection, since the startup path
            // otherwise comes from the test host.
            typeof(ApplicationInfo).GetField("_startuppath", BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, dir);
            // The weather and emissions folders join this folder with the relative directory names
            // kept in the settings.
            Settings.Default.EPWdir = Path.Combine(dir, Settings.Default.WeatherDirectory);
            Settings.Default.EmissionsDir = Path.Combine(dir, Settings.Default.CambiumDirectory);
        }

        private static BEoptCase NewProjectCase()
        {
            // Every test starts from a newly initialized project before creating its case with the
            // default weather file.
            BEoptProject.InitializeProject("");
            return BEoptProject.CreateCase(Settings.Default.DefaultWeatherFile, null);
        }

        private static IEnumerable<T> Find<T>(Control c) where T : Control
        {
            // Depth-first over descendants: each child yields itself when it is a T, then its own
            // matches, so a grid inside a panel inside ctrl is found, while c itself is never
            // returned.
            return c.Controls.Cast<Control>().SelectMany(x => (x is T t ? new[] { t } : new T[0]).Concat(Find<T>(x)));
        }

        [Fact]
        public void OptionGridListsACategorysOptionsAndAClickedRowBecomesTheDesignsChoice()
        {
            BEoptCase aCase = NewProjectCase();
            BEoptDesign design = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Design);
            // More than two options guarantees that at least one option besides the selected one
            // can be clicked.
            Category cat = BEoptProject.AllCategories.First(c => c.AvailableDesignOptionsForCategory(design, BEoptProject.ShowNonMeasureOptions).Count > 2);
            IList<DesignOption> options = cat.AvailableDesignOptionsForCategory(design, BEoptProject.ShowNonMeasureOptions);
            using (Form form = new Form { Size = new Size(900, 700) })
            {
                OptionControl ctrl = new OptionControl(design, aCase, form.Font) { Dock = DockStyle.Fill };
                form.Controls.Add(ctrl);
                form.Show();
                ctrl.SetGridVisibility(true);
                ctrl.RefreshGridOptions(cat);
                OptionGrid.OptionGrid grid = Find<OptionGrid.OptionGrid>(ctrl).Single();
                Assert.Equal(options.Count, grid.RowCount);
                DesignOption other = options.First(o => !o.Selected);
                // Grid row 0 is the header, so the option at index 1 sits in row 2 and reads "2.
                // Name".
                int row = options.IndexOf(other) + 1;
                Assert.Equal(row + ". " + other.Option.Name, grid.GetCell(row, 0));

                // The pointer moves onto the row's name, then clicks.
                Rectangle cell = grid.Grid.GetCellRenderer(row, 0).GetCellBoundsCore(row, 0);
                // Control's mouse handlers are protected, hence the reflection; the point is 2
                // pixels inside the cell's top-left corner, and only the down event carries the
                // left button.
                foreach (string mouse in new[] { "OnMouseMove", "OnMouseDown" })
                    typeof(Control).GetMethod(mouse, BindingFlags.Instance | BindingFlags.NonPublic)
                        .Invoke(grid.Grid, new object[] { new MouseEventArgs(mouse == "OnMouseDown" ? MouseButtons.Left : MouseButtons.None, 1, cell.Left + 2, cell.Top + 2, 0) });

                // The clicked option must now be the only selected option of the category.
                Assert.Equal(new[] { other }, options.Where(o => o.Selected));
            }
        }

        [Fact]
        public void AClickOnTheStripOfADesignThatAnotherFillsChangesNothing()
        {
            // In a parametric case whose reference is the first selected option, as the case's tool strip
            // first offers it, the reference design follows the parametric one.
            BEoptCase aCase = NewProjectCase();
            aCase.AnalysisMode = AnalysisModeFactory.GetAnalysisModeObject(AnalysisModeEnum.parametric);
            // Index 0 is the first reference building offered, which makes the reference follow
            // the parametric design.
            aCase.ReferenceBuilding = aCase.AnalysisMode.GetReferenceBuildings(aCase.ApplicationType, aCase)[0];
            BEoptDesign reference = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Reference);
            using (Form form = new Form { Size = new Size(900, 700) })
            {
                OptionControl ctrl = new OptionControl(aCase.GetDesign(BEoptDesign.DesignTypeEnum.Parametric), aCase, form.Font) { Dock = DockStyle.Fill };
                form.Controls.Add(ctrl);
                form.Show();
                // The reference's design tab is chosen.
                ctrl.CurrentDesign = reference;
                // A design filled by another design can only be viewed, so the control turns
                // read-only.
                Assert.True(ctrl.ReadOnly);
                OptionList strip = Find<OptionList>(ctrl).First(o => o.Name == "Wood Stud");
                ListBox list = Find<ListBox>(strip).Single();
                string chosen = string.Join("|", reference.SelectedOptions.Select(o => o.Name));

                // Mirrors the selection to pick a different item: with 5 items and index 1
                // selected, index 3 is chosen.
                list.SelectedIndex = list.Items.Count - 1 - list.SelectedIndex;

                // The reference's selected options must be unchanged by the click.
                Assert.Equal(chosen, string.Join("|", reference.SelectedOptions.Select(o => o.Name)));
            }
        }

        [Fact]
        public void CostEnergyGraphExportsEachPointAtItsAxisValues()
        {
            BEoptCase aCase = NewProjectCase();
            OutputPoint Point(int id, string name, float savings, float cost)
            {
                // SkipLoadingFromDB keeps these points from being filled from the database, so
                // only the values set here reach the chart.
                OutputPoint p = new OutputPoint(id, aCase.ID, name, false, null, id == 1, 0, id, 0) { SkipLoadingFromDB = true };
                p.CostEnergyValue = new CostEnergyValue(p, SourceEnergySavingsPercent: savings, AnnualizedCosts: cost);
                return p;
            }
            // The comma in the second name checks that the export quotes such fields.
            aCase.OutputPoints = new List<OutputPoint> { Point(1, "Ref", 0, 2100), Point(2, "Design, tight", 25.5f, 1980) };
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".csv");
            using (DefaultChartView view = new DefaultChartView(aCase, 0, SystemFonts.DefaultFont))
            using (Timer saveAs = new Timer { Interval = 200 })
            {
                var chart = view.bEoptEnergySavingsChartControl1;
                chart.SetXaxis(Metric.SourceEnergySavingsPercent, false);
                chart.SetYaxis(Metric.AnnualizedCosts, false);
                // Answers the export's save dialog with the file name.
                saveAs.Tick += (s, e) =>
                {
                    // Ticks every 200 ms until a form with a Save button is open; the tick still
                    // runs while the modal dialog pumps messages.
                    Form dialog = Application.OpenForms.Cast<Form>().LastOrDefault(f => Find<Button>(f).Any(b => b.Text.Contains("Save")));
                    if (dialog == null) return;
                    saveAs.Stop();
                    // The file name box is the editable drop-down combo in the dialog.
                    Find<ComboBox>(dialog).First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
                    Find<Button>(dialog).First(b => b.Text.Contains("Save")).PerformClick();
                };
                saveAs.Start();
                // The export waits in the modal dialog until the timer's click on Save closes it.
                chart.ExportDataToolStripMenuItem_Click(null, null);
            }
            string[] lines = File.ReadAllLines(file);
            File.Delete(file);
            // One row per point in list order; fields holding commas are quoted, and 25.5 and 1980
            // print without trailing zeros.
            Assert.Equal(new[] { "Point Name,Source Energy Savings (%/yr),\"Energy Related Costs, Annualized ($/yr)\"", "Ref,0,2100", "\"Design, tight\",25.5,1980" }, lines);
        }
    }
}
