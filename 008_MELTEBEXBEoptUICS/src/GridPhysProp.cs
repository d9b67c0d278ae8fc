/*
 * Wraps a physical property with its option, type, a comparison string and a display flag, and
 * passes the property's text value and editability through. When no property is wrapped, the value
 * reads as an empty string, editability reads as false, and writes are ignored.
 */
using System;
using MELTEBEX.BEopt.ObjLibCS;

namespace MELTEBEX.BEopt.UICS
{
    internal class GridPhysProp
    {
        internal PhysicalProperty BaseProp { get; private set; }
        internal Option Option { get; private set; }
        internal PhysicalPropertyType Type { get; private set; }
        internal string CompareValue { get; private set; }
        internal bool Display { get; private set; }

        internal GridPhysProp(PhysicalProperty baseProp, Option opt, PhysicalPropertyType type, string compareValue, bool display)
        {
            BaseProp = baseProp;
            Option = opt;
            Type = type;
            CompareValue = compareValue;
            Display = display;
        }

        internal bool IsEditable
        {
            get { return BaseProp != null ? BaseProp.IsEditable : false; }
        }

        internal string Value
        {
            get { return BaseProp != null ? BaseProp.Value : string.Empty; }
            set { if (BaseProp != null) BaseProp.Value = value; }
        }
    }
}
