/*
 * Progress-bar callback that passes the current value and the maximum, both floats.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{ 
    public delegate void UpdateProgressBarDelegate(float value, float max);
}
