/*
 * Two CO2e factor kinds; the other names are aliases of AnnualFactor or DetailedFile.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum CO2eTypes
    {
        AnnualFactor,
        DetailedFile,
        StaticFactor = AnnualFactor, Constant = AnnualFactor, TimeSeries = DetailedFile
    }
}
