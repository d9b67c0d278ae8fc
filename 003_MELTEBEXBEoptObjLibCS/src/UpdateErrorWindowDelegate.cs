/*
 * Callback passing a file name and the text for the error window.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    public delegate void UpdateErrorWindowDelegate(string filename, string txt);
}
