using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.BEoptCommon.Properties;
using MELTEBEX.BEopt.ObjLibCS;
using Xunit;
using static MELTEBEX.BEopt.BEoptCommon.CommonEnums;

namespace MELTEBEX.BEopt.Tests
{
    /// <summary>
    /// The analysis modes and the economics, on cases of a new project made from the shipped library.
    /// </summary>
    public class ObjLibTests
    {
        private static readonly Lazy<bool> Project = new Lazy<bool>(() =>
        {
            // As when the program runs from the build folder: the shipped databases beside it, the weather in its Weather folder.
            string dir = Path.GetDirectoryName(typeof(ObjLibTests).Assembly.Location);
            typeof(ApplicationInfo).GetField("_startuppath", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, dir);
            Settings.Default.EPWdir = Path.Combine(dir, "Weather");
            BEoptProject.InitializeProject(string.Empty);
            return true;
        });

        private static BEoptCase NewCase(AnalysisModeEnum mode)
        {
            _ = Project.Value;
            BEoptCase aCase = BEoptProject.CreateCase(Settings.Default.DefaultWeatherFile);
            aCase.AnalysisMode = AnalysisModeFactory.GetAnalysisModeObject(mode);
            return aCase;
        }

        private static void Select(BEoptDesign design, string option, bool selected = true)
        {
            design.DesignOptions.First(d => d.Option.Name == option).Selected = selected;
        }

        private static IList<OutputPoint> Points(BEoptCase aCase)
        {
            return aCase.AnalysisMode.GetIterOutputPoints(1, new List<OutputPoint>(), aCase, new Dictionary<Category, IList<Option>>(), true);
        }

        private static string Options(OutputPoint point, params string[] categories)
        {
            return string.Join("|", categories.Select(c => point.OutputPointOptions.First(o => o.Option.Category.Name == c).Option.Name));
        }

        [Fact]
        public void DesignModeMakesOnePointPerDesignAfterTheReference()
        {
            // The first design is the reference building; the second differs from it in its walls.
            BEoptCase aCase = NewCase(AnalysisModeEnum.design);
            BEoptDesign design = aCase.CreateDesign(aCase, aCase.GetDesign(BEoptDesign.DesignTypeEnum.Design));
            Select(design, "R-13, 2x4", false);
            Select(design, "R-21, 2x6");

            IList<OutputPoint> points = Points(aCase);

            Assert.Equal(new[] { "R-13, 2x4", "R-21, 2x6" }, points.Select(p => Options(p, "Wood Stud")));
            Assert.Equal(new[] { true, false }, points.Select(p => p.IsRefBldg));
        }

        [Fact]
        public void ParametricModeMakesAPointForEveryCombinationOfTheSelectedOptions()
        {
            BEoptCase aCase = NewCase(AnalysisModeEnum.parametric);
            BEoptDesign design = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Parametric);
            Select(design, "R-21, 2x6");
            Select(design, "SEER 16");

            IList<OutputPoint> points = Points(aCase);

            // The reference building's options are one of the combinations, so that point is the reference.
            Assert.Equal(new[] { "R-13, 2x4|SEER 13", "R-13, 2x4|SEER 16", "R-21, 2x6|SEER 13", "R-21, 2x6|SEER 16" },
                points.Select(p => Options(p, "Wood Stud", "Central Air Conditioner")).OrderBy(s => s));
            Assert.Equal("R-13, 2x4|SEER 13", Options(points.Single(p => p.IsRefBldg), "Wood Stud", "Central Air Conditioner"));
        }

        [Fact]
        public void OptimizationStepsFromTheStartAndPicksTheStepWithTheSteepestCostDrop()
        {
            BEoptCase aCase = NewCase(AnalysisModeEnum.optimization);
            BEoptDesign design = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Optimization);
            Select(design, "R-21, 2x6");
            Select(design, "SEER 16");

            IList<OutputPoint> points = Points(aCase);
            OutputPoint start = points.Single(p => p.IsOptimal), walls = points.Single(p => Options(p, "Wood Stud") == "R-21, 2x6"), cooling = points.Single(p => Options(p, "Central Air Conditioner") == "SEER 16");
            Assert.Equal(3, points.Count);
            foreach (var (point, savings, cost) in new[] { (start, 0f, 1000f), (walls, 5f, 960f), (cooling, 8f, 980f) })
            {
                point.SkipLoadingFromDB = true;
                point.CostEnergyValue = new CostEnergyValue(point, SourceEnergySavingsPercent: savings, AnnualizedCosts: cost);
            }

            aCase.AnalysisMode.DetermineIterOptimalPoints(aCase, 1, points, EnumCostEnergyMetric.AnnualizedCosts, EnumCostEnergyMetric.SourceEnergySavingsPercent);

            Assert.Equal(new[] { start, walls }, points.Where(p => p.IsOptimal).OrderBy(p => p.OptimalDisplayOrder));
        }

        [Fact]
        public void AValueOutsideItsTypesBoundsIsRefusedWithTheRangeTheLibraryGives()
        {
            _ = Project.Value;
            // As in the editor, on a copy: the option itself may be locked by another test's case with output.
            Option copy = BEoptProject.AllOptions.First(o => o.Name == "R-21, 2x6").DeepCopy("R-21, 2x6 copy");
            PhysicalProperty rValue = copy.Properties.First(p => p.PhysicalPropertyType.Name == "Cavity Insulation Nominal R-value");
            rValue.Value = "-5";
            string errors = rValue.PropertyValidationErrors;
            copy.Category.Options.Remove(copy);

            Assert.StartsWith("Property 'Cavity Insulation Nominal R-value' has an invalid value of '-5'.", errors);
            Assert.Contains(": The energy efficiency measure(s): \"Wood Stud\" take values of 0 or more.", errors);
        }

        [Fact]
        public void EconomicsDiscountsEachPointsCostsAndBillsAndComparesThemWithTheReference()
        {
            BEoptCase aCase = NewCase(AnalysisModeEnum.design);
            aCase.Economics.AnalysisPd = 3;
            aCase.Economics.RealDiscountRate = 0.05f;
            aCase.Economics.InflationRate = 0;
            aCase.Economics.DownPayment = 1;
            BEoptDesign design = aCase.CreateDesign(aCase, aCase.GetDesign(BEoptDesign.DesignTypeEnum.Design));
            Select(design, "R-13, 2x4", false);
            Select(design, "R-21, 2x6");
            IList<OutputPoint> points = Points(aCase);
            FuelType electricity = BEoptProject.FuelTypes.First(f => f.Name == "Electricity");
            foreach (OutputPoint point in points)
            {
                // The simulation reports a bill and the quantities the library costs are per: 1000 ft^2 of wall, 1 of anything else.
                Simulation sim = point.Simulations.Single();
                sim.UtilityBills.Add(new SimulationUtilityBill(electricity) { EnergyAnnualCharge = point.IsRefBldg ? 1000 : 900 });
                foreach (Category c in BEoptProject.AllCategories)
                    foreach (EconomicPropertyType t in c.EconomicPropertyTypes.Where(t => t.Type == EconomicType.Cost))
                        sim.CostMultipliers.Add(new SimulationCostMultiplier(c, t.DisplayUnits, t.DisplayUnits.Contains("ft^2") ? 1000 : t.DisplayUnits.Contains("kW") ? 5 : 1));
                point.SkipLoadingFromDB = true;
                point.ProcessAllMetrics(aCase, BEoptProject.EndUses, null);
                aCase.OutputPoints.Add(point);
            }

            // Library costs: walls $1.0 or $1.6 per ft^2 and lasting 999 years, air conditioner $3500 for 15
            // years, furnace $2000 for 20 years; what is left of their lives after 3 years is a residual value.
            Func<double, double, double> lcc = (walls, bill) => walls + 5500 - (walls * 996 / 999 + 3500 * 12 / 15.0 + 2000 * 17 / 20.0) / Math.Pow(1.05, 3)
                + Enumerable.Range(1, 3).Sum(y => bill / Math.Pow(1.05, y));
            CostEnergyValue value = points.Single(p => !p.IsRefBldg).CostEnergyValue;
            Assert.Equal(lcc(1600, 900) * 0.05 / (1 - Math.Pow(1.05, -3)), value.AnnualizedCosts, 1);
            Assert.Equal(lcc(1000, 1000) - lcc(1600, 900), value.NetPresentValue, 1);
            Assert.Equal(6, value.SimplePayback, 2);
        }
    }
}
