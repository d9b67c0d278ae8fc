/*
 * Event data carrying one integer row number, set by the constructor and writable afterwards.
 */
using System;

namespace MELTEBEX.BEopt.OptionGrid
{
    public class ValueChangeEventArgs : EventArgs
    {
        public ValueChangeEventArgs(int rowNumber)
        {
            RowNumber = rowNumber;
        }

        public int RowNumber { get; set; }
    }
}
