// A cost/energy graph metric: energy use and savings against the reference point, and the costs of the point's cash flows.
using System;
using System.Collections.Generic;
using System.Linq;
using static MELTEBEX.BEopt.BEoptCommon.CommonEnums;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class OutputCostEnergyMetric : OutputMetric
    {
        public string OptimizationName { get; private set; }
        public string Axis { get; private set; }
        public bool WantToMinimize { get; private set; }
        public string BestValueText { get; private set; }
        /// <summary>
        /// Energy metrics (the X axis) and money metrics; rates and paybacks are not optimized over.
        /// </summary>
        public bool CanOptimizeOver { get { return Axis == "X" || Units.StartsWith("$"); } }

        public OutputCostEnergyMetric(EnumCostEnergyMetric id, string name, string displayName, string optimizationName, string units, string axis, bool wantToMinimize, string bestValueText, bool reprocessWhenRefBldgChanges)
            : base((int)id, name, displayName, units, reprocessWhenRefBldgChanges)
        {
            OptimizationName = optimizationName;
            Axis = axis;
            WantToMinimize = wantToMinimize;
            BestValueText = bestValueText;
        }

        public static OutputCostEnergyMetric GetMetricFromEnum(EnumCostEnergyMetric metric)
        {
            return BEoptProject.OutputCostEnergyMetrics.FirstOrDefault(m => m.ID == (int)metric);
        }

        /// <summary>
        /// The X value at zero net use: for a savings metric, the point's use; otherwise the metric itself.
        /// </summary>
        public double GetXaxisValue(OutputPoint outputPt)
        {
            OutputCostEnergyMetric use = BEoptProject.OutputCostEnergyMetrics.FirstOrDefault(m => m.Name == Name.Replace("Savings", "Use")) ?? this;
            return outputPt.X((EnumCostEnergyMetric)use.ID);
        }

        public override void ProcessOutputPoint(OutputPoint outputPt, BEoptCase aCase, IList<EndUse> endUses, BEoptDesign existingDesign)
        {
            if (outputPt.CostEnergyValue == null) outputPt.CostEnergyValue = new CostEnergyValue(outputPt);
            outputPt.CostEnergyValue.SetValue(ID, (float)Values(outputPt, aCase, existingDesign)[Name]);
        }

        /// <summary>
        /// All cost/energy values of a point by metric name. Costs are the point's nominal cash flows discounted
        /// to a life cycle cost; the NPV, rates of return and paybacks compare them with the reference point's.
        /// </summary>
        public static IDictionary<string, double> Values(OutputPoint outputPt, BEoptCase aCase, BEoptDesign existingDesign)
        {
            Economics econ = aCase.Economics;
            OutputPoint refPt = outputPt.IsRefBldg ? outputPt : (aCase.RefOutputPoint ?? outputPt);
            var v = new Dictionary<string, double>();
            AddEnergy(v, "SourceEnergy", outputPt.GetNetSourceEnergyMBtu(), refPt.GetNetSourceEnergyMBtu());
            AddEnergy(v, "SiteEnergy", outputPt.GetNetSiteEnergyMBtu(), refPt.GetNetSiteEnergyMBtu());
            AddEnergy(v, "CO2", outputPt.GetNetCO2(), refPt.GetNetCO2());

            IList<NominalCashFlowValue> flows = econ.CashFlows(outputPt, aCase, existingDesign);
            outputPt.NominalCashFlows = flows;
            IList<NominalCashFlowValue> refFlows = refPt == outputPt ? flows : refPt.NominalCashFlows.OrderBy(f => f.Year).ToList();
            float[] net = flows.Select(Economics.NetCost).ToArray(), refNet = refFlows.Select(Economics.NetCost).ToArray();
            double lcc = econ.PresentValue(net);
            v["LifeCycleCost"] = lcc;
            v["AnnualizedCosts"] = econ.Annualize(lcc);
            v["NetPresentValue"] = econ.PresentValue(refNet) - lcc;
            v["LevelizedCostOfEnergySource"] = v["SourceEnergyUseAbs"] > 0 ? v["AnnualizedCosts"] / v["SourceEnergyUseAbs"] : double.NaN;

            double[] savings = net.Select((cost, y) => (double)(y < refNet.Length ? refNet[y] : 0) - cost).ToArray();
            v["InternalRateOfReturn"] = InternalRateOfReturn(savings);
            v["ModifiedInternalRateOfReturn"] = ModifiedInternalRateOfReturn(savings, econ.NominalDiscountRate);
            double extraFirstCost = FirstCost(flows) - FirstCost(refFlows);
            double billSavings = refFlows.Count > 1 && flows.Count > 1 ? refFlows[1].UtilityBill - flows[1].UtilityBill : 0;
            v["SimplePayback"] = extraFirstCost <= 0 ? 0 : billSavings > 0 ? extraFirstCost / billSavings : double.NaN;
            v["ModifiedPayback"] = Payback(savings);
            return v;
        }

        private static void AddEnergy(IDictionary<string, double> v, string name, double use, double refUse)
        {
            v[name + "UseAbs"] = use;
            v[name + "SavingsAbs"] = refUse - use;
            v[name + "SavingsPercent"] = refUse == 0 ? 0 : 100 * (refUse - use) / refUse;
        }

        /// <summary>
        /// The capital at year 0 (cash plus loan) less the rebates paid then.
        /// </summary>
        private static double FirstCost(IList<NominalCashFlowValue> flows)
        {
            return flows.Count == 0 ? 0 : flows[0].CashPayment + flows.Sum(f => f.LoanPrincipal) - flows[0].Incentives;
        }

        private static double InternalRateOfReturn(double[] savings)
        {
            Func<double, double> npv = r => savings.Select((s, y) => s / Math.Pow(1 + r, y)).Sum();
            double lo = -0.9, hi = 1;
            if (Math.Sign(npv(lo)) == Math.Sign(npv(hi))) return double.NaN;
            for (int i = 0; i < 60; i++)
            {
                double mid = (lo + hi) / 2;
                if (Math.Sign(npv(mid)) == Math.Sign(npv(lo))) lo = mid; else hi = mid;
            }
            return (lo + hi) / 2;
        }

        private static double ModifiedInternalRateOfReturn(double[] savings, double rate)
        {
            int n = savings.Length - 1;
            double costs = savings.Select((s, y) => Math.Min(s, 0) / Math.Pow(1 + rate, y)).Sum();
            double gains = savings.Select((s, y) => Math.Max(s, 0) * Math.Pow(1 + rate, n - y)).Sum();
            return n <= 0 || costs >= 0 || gains <= 0 ? double.NaN : Math.Pow(gains / -costs, 1.0 / n) - 1;
        }

        /// <summary>
        /// Years until the savings against the reference, summed from year 0, make up the extra cost.
        /// </summary>
        private static double Payback(double[] savings)
        {
            double sum = 0;
            for (int y = 0; y < savings.Length; y++)
            {
                if (sum + savings[y] >= 0) return sum < 0 ? y - 1 - sum / savings[y] : y;
                sum += savings[y];
            }
            return double.NaN;
        }
    }
}
