/*
 * Holds one end-use value, rounded to two decimals, for one metric and one end use within a case,
 * and saves it to the BEoptOutputPointEndUseGraphDiff table through the base class. The metric and
 * end use are kept as ids and are looked up from the project's lists when first read. Save skips
 * the write when the value matches the case's reference output point.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MELTEBEX.BEopt.BEoptCommon;
using Tuple = System.Tuple;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class EndUseValue : DBProjectOutputObject
    {
        private const string _tableName = "BEoptOutputPointEndUseGraphDiff";

        private readonly int _metricID;
        private readonly int _endUseID;
        private OutputEndUseMetric _metric;
        private EndUse _endUse;
        private float _value;
        private readonly BEoptCase _case;

        public EndUseValue(int id, int metricId, int endUseId, float value, BEoptCase aCase)
            : base(id, _tableName, false)
        {
            this._metricID = metricId;
            this._endUseID = endUseId;
            this._value = value;
            this._case = aCase;
        }

        public EndUseValue(OutputEndUseMetric metric, EndUse endUse, float value, BEoptCase aCase)
            : base(0, _tableName, false)
        {
            this._metricID = metric.ID;
            this._endUseID = endUse.ID;
            this._metric = metric;
            this._endUse = endUse;
            this._value = (float)Math.Round(value, 2);
            this._case = aCase;
        }

        public float Value { get { return this._value; } set { this._value = (float)Math.Round(value, 2); this.IsDirty = true; } }
        /// <summary>
        /// Looked up on first read by matching the stored id in the project's metric list. If
        /// nothing matches, null is returned and the search runs again on the next read.
        /// </summary>
        public OutputEndUseMetric Metric { get { if (this._metric == null) { this._metric = BEoptProject.OutputEndUseMetrics.Where(m => m.ID == _metricID).FirstOrDefault(); } return this._metric; } }
        public EndUse EndUse { get { if (this._endUse == null) { this._endUse = BEoptProject.EndUses.Where(e => e.ID == _endUseID).FirstOrDefault(); } return this._endUse; } }

        public override string ToString()
        {
            return string.Format("(EndUseValue, EndUse: {0}, Metric: {1}, Value: {2})", EndUse, Metric, Value);
        }

        /// <summary>
        /// The reference output point itself is always written. For any other point, an exactly
        /// equal float value calls ResetState and writes nothing. _case and its RefOutputPoint must
        /// be non-null, or the comparison throws.
        /// </summary>
        public void Save(int OutputPointID)
        {
            // Optimize db writes by restoring state if the same as in base case.
            if (OutputPointID != _case.RefOutputPoint.ID && this._value == _case.RefOutputPoint.EndUseValueForMetricAndEndUseAndUnit(_metricID, _endUseID).Value)
            {
                ResetState();
                return;
            }
            base.Save(new List<Tuple<string, string>>()
            {
                Tuple.Create<string, string>("OutputPointID", OutputPointID.ToString()),
                Tuple.Create<string, string>("EndUseGraphMetricID", this._metricID.ToString()),
                Tuple.Create<string, string>("EndUseID", this._endUseID.ToString()),
                Tuple.Create<string, string>("OutputPointEndUseGraphValue", this._value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            });
        }
    }
}
