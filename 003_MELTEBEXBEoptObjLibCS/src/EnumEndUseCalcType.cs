/*
 * End-use calculation types with explicit values: Average is zero and Annualized is one.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum EnumEndUseCalcType
    {
        Average = 0,
        Annualized = 1
    }
}
