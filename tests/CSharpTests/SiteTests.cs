/*
 * Drives two Site screen dialogs on a case of a freshly initialized project and checks what they
 * store. NewProjectCase points the startup path and weather folder at the build folder,
 * initializes the project and creates a case with the default weather file. Each test calls it, so
 * each one starts from a new project. The rate test round-trips an edited utility rate through a
 * JSON file. The incentives test enters a tax credit and reads it back from the case's yearly cash
 * flows.
 */
using System;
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

namespace MELTEBEX.BEopt.Tests
{
    /// <summary>
    /// The Site screen's dialogs on a case of a new project made from the shipped library.
    /// </summary>
    public class SiteTests
    {
        private static BEoptCase NewProjectCase()
        {
            string dir = Path.GetDirectoryName(typeof(SiteTests).Assembly.Location);
            typeof(ApplicationInfo).GetField("_startuppath", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, dir);
            Settings.Default.EPWdir = Path.Combine(dir, "Weather");
            BEoptProject.InitializeProject(string.Empty);
            return BEoptProject.CreateCase(Settings.Default.DefaultWeatherFile);
        }

        private static T Find<T>(Control parent, string name) where T : Control
        {
            // Passing true to Controls.Find also searches nested children. First throws if nothing
            // matches, and the cast throws if the control is of another type.
            return (T)parent.Controls.Find(name, true).First();
        }

        [Fact]
        public void CustomRateEditorSavesTheEditedTiersAndTheSavedRateReadsBack()
        {
            BEoptCase aCase = NewProjectCase();
            // A new random temp folder holds the case's Default.json, which is loaded into the
            // rate the editor changes.
            string file = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName, "Default.json");
            aCase.ExtractJsonFile(file);
            OpenEIUtilityRate rate = new OpenEIUtilityRate(file);
            using (CustomRateEditor editor = new CustomRateEditor(rate, new List<string>(), SystemFonts.DefaultFont))
            {
                editor.Show();
                Find<TextBox>(editor, "txtRateName").Text = "Tiered";
                PeriodTierSchedule period1 = Find<PeriodTierSchedule>(editor, "periodTierSchedule1");
                // Only tier 1's max of 500 and tier 2's rate of 0.2 are typed in, so tier 1's rate
                // stays at 0.12.
                Find<TextBox>(period1, "txtMax1").Text = "500";
                Find<TextBox>(period1, "txtRate2").Text = "0.2";
                Find<Button>(editor, "btnOK").PerformClick();
                Assert.Equal(DialogResult.OK, editor.DialogResult);
            }
            // The edited rate is written to the same file and then read into a new rate object, so
            // the check covers what was saved.
            rate.WriteToFile(file);

            Items saved = new OpenEIUtilityRate(file).Rate.items[0];
            Assert.Equal("Tiered", saved.name);
            // Each tier becomes max:rate; the last tier has no max and reads as ":0.2".
            Assert.Equal(new[] { "500:0.12", ":0.2" }, saved.energyratestructure[0].Select(t => t.max + ":" + t.rate));
        }

        [Fact]
        public void AnIncentiveEnabledInTheIncentivesDialogIsCreditedByTheEconomicsToTheDesignOnly()
        {
            BEoptCase aCase = NewProjectCase();
            BEoptDesign design = aCase.CreateDesign(aCase, aCase.GetDesign(BEoptDesign.DesignTypeEnum.Design));
            design.DesignOptions.First(d => d.Option.Name == "R-13, 2x4").Selected = false;
            design.DesignOptions.First(d => d.Option.Name == "R-21, 2x6").Selected = true;
            using (SiteControlIncentives dialog = new SiteControlIncentives(aCase, aCase.Economics, false, SystemFonts.DefaultFont))
            {
                // The federal tax credits show first: a fixed amount of $1000.
                SiteControlIncentive amount = Find<FlowLayoutPanel>(dialog, "flpTaxCredits").Controls.OfType<SiteControlIncentive>().First(c => Find<CheckBox>(c, "chkIncentiveType").Text == "Amount");
                Find<CheckBox>(amount, "chkIncentiveType").Checked = true;
                TextBox value = Find<TextBox>(amount, "txtSimpleInput");
                value.Text = "1000";
                // The protected OnLeave is invoked by reflection, as leaving the box would do,
                // because setting Text raises no Leave event.
                typeof(Control).GetMethod("OnLeave", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(value, new object[] { EventArgs.Empty });
            }

            // Every point is marked SkipLoadingFromDB, and only the reference is added to the
            // case's output points.
            IList<OutputPoint> points = aCase.AnalysisMode.GetIterOutputPoints(1, new List<OutputPoint>(), aCase, new Dictionary<Category, IList<Option>>(), true);
            foreach (OutputPoint point in points)
                point.SkipLoadingFromDB = true;
            aCase.OutputPoints.Add(points.Single(p => p.IsRefBldg));

            // Tax credits come in the first year; the reference gets none unless its limit says so.
            Assert.Equal(new[] { 0f, 1000f }, aCase.Economics.CashFlows(points.Single(p => !p.IsRefBldg), aCase, null).Take(2).Select(v => v.FederalTaxCredits));
            // Summed over all years, the reference's cash flows must hold no federal tax credit.
            Assert.Equal(0f, aCase.Economics.CashFlows(points.Single(p => p.IsRefBldg), aCase, null).Sum(v => v.FederalTaxCredits));
        }
    }
}
