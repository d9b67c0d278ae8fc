/*
 * Four sizing choices; marginalSize and Utility are aliases of autosize, value zero.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum HVACsizeType
    {
        autosize,
        sameAsExisting,
        fixedSize,
        none,
        marginalSize = autosize, Utility = autosize
    }
}
