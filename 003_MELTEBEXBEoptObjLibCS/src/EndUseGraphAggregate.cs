/*
 * Ways to group end-use graph data: none, by end use, or by fuel type.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum EndUseGraphAggregate
    {
        None,
        ByEndUse,
        ByFuelType
    }
}
