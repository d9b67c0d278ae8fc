/*
 * Pairs a display string with a stored value, but ToString returns Value rather than Display.
 */
namespace MELTEBEX.BEopt.BEoptCommon
{
    public class ComboBoxValue
    {
        public string Display { set; get; }
        public string Value { set; get; }
        public ComboBoxValue(string strDisplay, string strValue)
        {
            Display = strDisplay;
            Value = strValue;
        }

        public override string ToString() { return Value; }
    }
}
