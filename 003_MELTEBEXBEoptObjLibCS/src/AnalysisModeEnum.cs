/*
 * Three analysis modes; BaseSingle is an alias with design's value, zero.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum AnalysisModeEnum
    {
        design,
        parametric,
        optimization,
        BaseSingle = design
    }
}
