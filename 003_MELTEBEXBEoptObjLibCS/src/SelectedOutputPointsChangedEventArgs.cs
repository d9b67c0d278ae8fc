/*
 * Event data holding x and y cost-energy metrics, an options metric, and incremental-cost and
 * differences-only flags, all settable.
 */
using System;
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class SelectedOutputPointsChangedEventArgs : EventArgs
    {
        public CommonEnums.EnumCostEnergyMetric XMetric { get; set; }
        public CommonEnums.EnumCostEnergyMetric YMetric { get; set; }
        public CommonEnums.EnumOptionsMetric OptionsMetric { get; set; }
        public bool UseIncrementalCosts { get; set; }
        public bool ShowDifferencesOnly { get; set; }
    }
}
