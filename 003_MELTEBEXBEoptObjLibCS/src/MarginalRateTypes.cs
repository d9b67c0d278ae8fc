/*
 * Six rate sources are numbered zero to five, and every later name is an alias with one of those
 * values. For example, Custom and National_Default equal US, so they compare equal and share one
 * switch case.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public enum MarginalRateTypes
    {
        User = 0,
        State = 1,
        Zone = 2,
        US = 3,
        OpenEI = 4,
        UserComplex = 5,
        Fixed = User, UserDefined = User, Simple_UserSpecified = User, Simple_Constant_ = User,
        State_Typical = State, State_Or_Utility_Average = State, Simple_StateAverage = State, Simple_State = State,
        Custom = US, National_Default = US, Simple_NationalAverage = US, Simple_National = US,
        Complex_OpenEI = OpenEI, ComplexOpenEI = OpenEI, Complex_Actual = UserComplex, ComplexUser = UserComplex
    }
}
