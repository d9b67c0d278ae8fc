/*
 * Holds a settable name, index and type. DeepCopy returns a new instance built from the same three
 * values.
 */
using System;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class RefBldg
    {
        public string Name { get; set; }
        public int Index { get; set; }
        public RefBldgType Type { get; set; }

        public RefBldg(string aName, int aIndex, RefBldgType type)
        {
            this.Name = aName;
            this.Index = aIndex;
            this.Type = type;
        }

        public RefBldg DeepCopy()
        {
            return new RefBldg(Name, Index, Type);
        }
    }
}
