// An options graph metric: per category, the initial cost or the present value of the point's option costs.
using System.Collections.Generic;
using System.Linq;
using static MELTEBEX.BEopt.BEoptCommon.CommonEnums;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class OutputOptionsMetric : OutputMetric
    {
        public OutputOptionsMetric(EnumOptionsMetric id, string name, string displayName, string units, bool reprocessWhenRefBldgChanges)
            : base((int)id, name, displayName, units, reprocessWhenRefBldgChanges) { }

        /// <summary>
        /// Searches the project's registered options metrics for one whose int ID equals the enum
        /// value. Returns null when none is registered.
        /// </summary>
        public static OutputOptionsMetric GetMetricFromEnum(EnumOptionsMetric metric)
        {
            return BEoptProject.OutputOptionsMetrics.FirstOrDefault(m => m.ID == (int)metric);
        }

        public override void ProcessOutputPoint(OutputPoint outputPt, BEoptCase aCase, IList<EndUse> endUses, BEoptDesign existingDesign)
        {
            Economics econ = aCase.Economics;
            foreach (KeyValuePair<Category, float[]> costs in econ.CategoryCosts(outputPt, existingDesign))
            {
                float initialCost = costs.Value[0];
                // The first AnalysisPd + 1 entries (0 to AnalysisPd) are discounted together, and
                // then the entry at AnalysisPd + 1, discounted by DiscountFactor(AnalysisPd), is
                // subtracted. The array therefore needs at least AnalysisPd + 2 entries. With
                // AnalysisPd = 30, entries 0..30 are summed and entry 31 is subtracted.
                float presentValue = (float)(econ.PresentValue(costs.Value.Take(econ.AnalysisPd + 1)) - costs.Value[econ.AnalysisPd + 1] * econ.DiscountFactor(econ.AnalysisPd));
                // Values are matched to categories by ID rather than by reference. When no value
                // exists yet, one is added with both costs; otherwise only the field for this
                // metric's ID is updated.
                OptionsValue value = outputPt.OptionsValues.FirstOrDefault(v => v.Category.ID == costs.Key.ID);
                if (value == null)
                    outputPt.OptionsValues.Add(new OptionsValue(costs.Key, initialCost, presentValue, aCase));
                else if (ID == (int)EnumOptionsMetric.InitialCost)
                    value.InitialCost = initialCost;
                else
                    value.PresentValue = presentValue;
            }
        }
    }
}
