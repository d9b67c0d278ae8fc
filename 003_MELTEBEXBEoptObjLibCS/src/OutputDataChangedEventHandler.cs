/*
 * Callback signature that takes the BEoptCase whose output data changed.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public delegate void OutputDataChangedEventHandler(BEoptCase CurrCase);
}
