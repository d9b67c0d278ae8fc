namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// Sources of marginal utility rates, with explicit values kept stable for storage.
    /// </summary>
    public enum MarginalRateTypes
    {
        User = 0,
        State = 1,
        Zone = 2,
        US = 3,
        OpenEI = 4,
        UserComplex = 5
    }
}
