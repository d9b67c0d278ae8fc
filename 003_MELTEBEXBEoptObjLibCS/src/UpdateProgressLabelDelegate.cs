/*
 * Progress-label callback that passes the current iteration number as an integer.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public delegate void UpdateProgressLabelDelegate(int iterationNum);
}
