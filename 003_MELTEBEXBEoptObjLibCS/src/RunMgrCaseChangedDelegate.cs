/*
 * Callback on a case change, receiving an integer argument named _caseTabNums.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public delegate void RunMgrCaseChangedDelegate(int _caseTabNums);
}
