using System;

namespace MELTEBEX.BEopt.BEoptCommon
{
    /// <summary>
    /// Special event that includes information about which property was changed.
    /// </summary>
    public class CaseItemChangedEventArgs : EventArgs
    {
        public string PropertyName { get; set; }
        public object Value { get; set; }

        /// <summary>
        /// Value may be null; PropertyName is not checked against any real property.
        /// </summary>
        public CaseItemChangedEventArgs(string PropertyName, object Value)
        {
            this.Value = Value;
            this.PropertyName = PropertyName;
        }
    }
}
