/*
 * Handler for maximize-state changes, receiving the control and event arguments.
 */
using System;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public delegate void MaximizeStateChangedEventHandler(object control, EventArgs e);    
}
