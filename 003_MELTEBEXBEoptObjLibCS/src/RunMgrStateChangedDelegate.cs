/*
 * Callback passing the new run-manager state and the user's autosave choice.
 */
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public delegate void RunMgrStateChangedDelegate(CommonEnums.RunMgrState state, bool UserWantsToAutosave);
}
