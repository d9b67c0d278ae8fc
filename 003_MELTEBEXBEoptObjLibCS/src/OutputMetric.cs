// A metric shown on one of the output graphs; each works out its values for an output point from the point's simulations.
using System.Collections.Generic;
using System.Linq;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public abstract class OutputMetric
    {
        public int ID { get; private set; }
        public string Name { get; private set; }
        public string DisplayName { get; private set; }
        public string Units { get; private set; }
        public bool ReprocessWhenRefBldgChanges { get; private set; }

        protected OutputMetric(int id, string name, string displayName, string units, bool reprocessWhenRefBldgChanges)
        {
            ID = id;
            Name = name;
            DisplayName = displayName;
            Units = units;
            ReprocessWhenRefBldgChanges = reprocessWhenRefBldgChanges;
        }

        public bool GetReprocessWhenRefBldgChanges() { return ReprocessWhenRefBldgChanges; }

        public abstract void ProcessOutputPoint(OutputPoint outputPt, BEoptCase aCase, IList<EndUse> endUses, BEoptDesign existingDesign);

        /// <summary>
        /// End-use metrics come first: the cost/energy metrics read the point's energy use.
        /// </summary>
        public static IList<OutputMetric> GetAllMetrics()
        {
            return BEoptProject.OutputEndUseMetrics.Cast<OutputMetric>().Concat(BEoptProject.OutputOptionsMetrics).Concat(BEoptProject.OutputCostEnergyMetrics).ToList();
        }
    }
}
