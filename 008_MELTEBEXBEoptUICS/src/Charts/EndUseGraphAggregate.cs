/*
 * Defines three grouping choices for end-use graph data: None, EndUse, FuelType.
 */
using System.Windows.Forms;
using NLog;

namespace MELTEBEX.BEopt.UICS.Charts {
    public enum EndUseGraphAggregate { None, EndUse, FuelType };
}
