/*
 * Reference building choices numbered from zero; Design is an alias of UserDesign, value three.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum RefBldgType
    {
        FirstSelectedOption,
        UserDefined,
        Existing,
        UserDesign,
        Benchmark, AllExistingMFBlockAvg, HPWH, Standard,
        Design = UserDesign
    }
}
