/*
 * Two sellback rate types; the alias names equal Retail or UserSpecified.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum SellbackRateTypes
    {
        Retail,
        UserSpecified,
        FuelSameAsMarginalRate = Retail, Constant = Retail, TOU = UserSpecified
    }
}
