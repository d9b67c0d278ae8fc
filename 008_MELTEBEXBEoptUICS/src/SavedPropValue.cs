/*
 * Holds a string value keyed by an option type ID and a property type ID; the IDs are fixed at
 * construction, while the value stays writable.
 */
using MELTEBEX.BEopt.ObjLibCS;

namespace MELTEBEX.BEopt.UICS
{
    internal class SavedPropValue
    {
        internal int OptTypeID { get; private set; }
        internal int PropTypeID { get; private set; }
        internal string Value { get; set; }

        internal SavedPropValue(int optTypeID, int propTypeID, string value)
        {
            OptTypeID = optTypeID;
            PropTypeID = propTypeID;
            Value = value;
        }
    }
}
