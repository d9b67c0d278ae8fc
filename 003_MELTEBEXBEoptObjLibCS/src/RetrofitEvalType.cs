/*
 * Three explicitly numbered evaluation types; Equivalent is an alias of EvalWearOut, value one.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum RetrofitEvalType
    {
        EvalToday = 0,
        EvalWearOut = 1,
        EvalEither = 2,
        Equivalent = EvalWearOut
    }
}
