/*
 * Pairs an economic property with an option and a type, and passes a nullable number through to
 * that property. When no property is wrapped, reads return null and writes are dropped.
 */
using System;
using MELTEBEX.BEopt.ObjLibCS;

namespace MELTEBEX.BEopt.UICS
{
    internal class GridOptEcoProp
    {
        internal EconomicProperty BaseProp { get; private set; }
        internal Option Option { get; private set; }
        internal EconomicPropertyType Type { get; private set; }

        internal GridOptEcoProp(EconomicProperty baseProp, Option opt, EconomicPropertyType type)
        {
            BaseProp = baseProp;
            Option = opt;
            Type = type;
        }

        internal float? Value
        {
            get { return BaseProp != null ? (float?)BaseProp.Value : null; }
            set { if (BaseProp != null)
                {
                    // A number first revives a deleted property and then stores the value; null
                    // sets only the deleted flag, so the previous number stays on the property.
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
