/*
 * Wraps an economic property together with its measure, type and an optional comparison value, and
 * passes a nullable number through to that property. When no property is wrapped, reads return
 * null and writes are dropped.
 */
using System;
using MELTEBEX.BEopt.ObjLibCS;

namespace MELTEBEX.BEopt.UICS
{
    internal class GridMeasEcoProp
    {
        internal EconomicProperty BaseProp { get; private set; }
        internal Measure Measure { get; private set; }
        internal EconomicPropertyType Type { get; private set; }
        internal float? CompareValue { get; private set; }

        internal GridMeasEcoProp(EconomicProperty baseProp, Measure meas, EconomicPropertyType type, float? compareValue)
        {
            BaseProp = baseProp;
            Measure = meas;
            Type = type;
            CompareValue = compareValue;
        }

        internal float? Value
        {
            get { return BaseProp != null ? (float?)BaseProp.Value : null; }
            set { if (BaseProp != null)
                {
                    // A number clears the deleted flag and stores the number, so 3.5 is stored as
                    // 3.5; null only sets the flag and leaves the old number in place.
                    if (value.HasValue)
                    {
                        BaseProp.IsDeleted = false;
                        BaseProp.Value = (float)value;
                    }
                    else
                    {
                        BaseProp.IsDeleted = true;
                    }
                }
            }
        }
    }
}
