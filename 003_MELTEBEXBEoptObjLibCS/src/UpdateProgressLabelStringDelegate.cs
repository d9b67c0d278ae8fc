/*
 * Progress-label callback that passes ready-made label text instead of a number.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public delegate void UpdateProgressLabelStringDelegate(string txt);
}
