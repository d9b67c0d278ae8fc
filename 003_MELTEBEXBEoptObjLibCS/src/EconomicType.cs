/*
 * Two economic inputs; Installation is an alias with Cost's value, zero.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum EconomicType
    {
        Cost,            
        Lifetime,
        Installation = Cost
    }
}
