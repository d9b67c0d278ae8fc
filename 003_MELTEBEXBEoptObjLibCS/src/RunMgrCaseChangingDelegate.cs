/*
 * Callback before a case changes, passing whether the user wants autosave.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public delegate void RunMgrCaseChangingDelegate(bool UserWantsToAutosave);
}
