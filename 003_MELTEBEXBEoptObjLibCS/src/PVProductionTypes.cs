/*
 * Two PV production types; the alias names all equal NetMetering, zero.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum PVProductionTypes
    {
        NetMetering,
        FeedInTariff,
        NetMeteringWithSellback = NetMetering, RealEscalation = NetMetering
    }
}
