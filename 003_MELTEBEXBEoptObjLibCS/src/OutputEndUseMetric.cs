// An end-use graph metric: per end use, the yearly simulation value averaged (or bills annualized) over the analysis period.
using System.Collections.Generic;
using System.Linq;

namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// Per end use, ProcessOutputPoint writes one value of this metric onto the point: Includes
    /// picks the end uses, and Value either averages YearValue over the years of the point's output
    /// periods or discounts BillOfYear and annualizes it.
    /// </summary>
    public class OutputEndUseMetric : OutputMetric
    {
        /// <summary>
        /// Metrics listed here take the end uses whose names start with their prefix.
        /// </summary>
        private static readonly IDictionary<EnumEndUseMetric, string> EndUseNamePrefixes = new Dictionary<EnumEndUseMetric, string>
        {
            { EnumEndUseMetric.LoadsNotMet, "Loads Not Met - " }, { EnumEndUseMetric.Loads, "Loads - " }, { EnumEndUseMetric.HVACCapacities, "Capacity - " },
            { EnumEndUseMetric.HeatingComponentLoads, "Heating Loads - " }, { EnumEndUseMetric.CoolingComponentLoads, "Cooling Loads - " },
            { EnumEndUseMetric.DesignLoads, "Design Loads - " }, { EnumEndUseMetric.HeatingComponentDesignLoads, "Heating Design Loads - " },
            { EnumEndUseMetric.CoolingComponentDesignLoads, "Cooling Design Loads - " }, { EnumEndUseMetric.ResilienceBattery, "Resilience - " }
        };

        public FuelType FuelType { get; private set; }
        public EnumEndUseCalcType CalcType { get; private set; }

        public OutputEndUseMetric(EnumEndUseMetric id, string name, string displayName, string units, FuelType fuelType, EnumEndUseCalcType calcType, bool reprocessWhenRefBldgChanges)
            : base((int)id, name, displayName, units, reprocessWhenRefBldgChanges)
        {
            FuelType = fuelType;
            CalcType = calcType;
        }

        public static OutputEndUseMetric GetMetricFromEnum(EnumEndUseMetric metric)
        {
            return BEoptProject.OutputEndUseMetrics.FirstOrDefault(m => m.ID == (int)metric);
        }

        public override void ProcessOutputPoint(OutputPoint outputPt, BEoptCase aCase, IList<EndUse> endUses, BEoptDesign existingDesign)
        {
            // Values of this metric already on the point are dropped, so reprocessing replaces
            // them rather than repeating them.
            List<EndUseValue> values = outputPt.AllEndUseValues.Where(v => v.Metric != this).ToList();
            foreach (EndUse endUse in endUses.Where(Includes))
                values.Add(new EndUseValue(this, endUse, (float)Value(outputPt, aCase, endUse), aCase));
            outputPt.AllEndUseValues = values;
        }

        private bool Includes(EndUse endUse)
        {
            EnumEndUseMetric metric = (EnumEndUseMetric)ID;
            if (EndUseNamePrefixes.ContainsKey(metric)) return endUse.Name.StartsWith(EndUseNamePrefixes[metric]);
            // Utility bills take the end uses measured in $/yr.
            if (metric == EnumEndUseMetric.UtilityBills) return endUse.Units == "$/yr";
            // Other metrics take site-energy end uses of the metric's fuel, or of any fuel when
            // the metric has none.
            return endUse.IsSiteEnergy && (FuelType == null || (endUse.FuelType != null && endUse.FuelType.ID == FuelType.ID));
        }

        private double Value(OutputPoint outputPt, BEoptCase aCase, EndUse endUse)
        {
            double total = 0;
            int years = 0;
            foreach (OutputPeriod period in outputPt.OutputPeriods)
            {
                SimulationEndUse simEndUse = period.Sim.EndUses.FirstOrDefault(s => s.EndUse.ID == endUse.ID);
                // Years are counted even when the period's simulation lacks the end use, which
                // then counts as 0: 100 in years 1 to 10 and nothing in 11 to 30 average 1000 / 30
                // = 33.3.
                for (int year = period.StartYear; year <= period.EndYear; year++, years++)
                    if (simEndUse != null)
                        total += CalcType == EnumEndUseCalcType.Annualized ? BillOfYear(simEndUse, aCase, year) * aCase.Economics.DiscountFactor(year) : YearValue(simEndUse);
            }
            // Bills discounted to present value are spread by Annualize; other values are averaged
            // over at least one year, so no periods give 0.
            return CalcType == EnumEndUseCalcType.Annualized ? aCase.Economics.Annualize(total) : total / System.Math.Max(years, 1);
        }

        private double YearValue(SimulationEndUse simEndUse)
        {
            switch ((EnumEndUseMetric)ID)
            {
                case EnumEndUseMetric.SourceEnergy: return simEndUse.AnnualSourceValue;
                case EnumEndUseMetric.CO2Emissions: return simEndUse.AnnualCO2eValue;
                // Metrics with a fuel report that fuel's non-MBtu site value, others the plain
                // annual value.
                default: return FuelType != null ? simEndUse.SiteNonMBtuAnnualValue() : simEndUse.AnnualValue;
            }
        }

        private static double BillOfYear(SimulationEndUse simEndUse, BEoptCase aCase, int year)
        {
            CaseFuel fuel = CaseFuel.GetFuel(aCase.Fuels, simEndUse.EndUse.FuelType.Name);
            // Consumption end uses are charged and production end uses credited, using the case
            // fuel matched by the end use's fuel name.
            return simEndUse.EndUse.IsConsumption ? SimulationUtilityBill.AnnualChargeOfYear(year, aCase, simEndUse.AnnualValue, fuel)
                : SimulationUtilityBill.AnnualCreditOfYear(year, aCase, simEndUse.AnnualValue, fuel);
        }
    }
}
