/*
 * Callback passing a file name and its new simulation status.
 */
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public delegate void SimStateChangedDelegate(string FileName, CommonEnums.SimulationStatus status);
}
