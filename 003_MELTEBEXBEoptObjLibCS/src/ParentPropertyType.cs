/*
 * Four parent property kinds, implicitly numbered zero to three in order.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum ParentPropertyType
    {
        Action,
        Option,
        Measure,
        None
    }
}
