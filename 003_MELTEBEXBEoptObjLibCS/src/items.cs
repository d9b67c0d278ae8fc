/*
 * Declares a data-contract record of text fields, two float charges and nested lists, each marked
 * as a data member so a DataContract serializer reads and writes it.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Windows.Forms;

namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// DataContractSerializer does not run field initializers when deserializing, so defaults such
    /// as "Residential" apply only to objects built with new.
    /// </summary>
    [DataContract()]
    public class items
    {
        [DataMember()]
        public string label = string.Empty;

        [DataMember()]
        public string name = string.Empty;
        [DataMember()]
        public string utility = string.Empty;
        [DataMember()]
        public string sector = "Residential";
        [DataMember()]
        public string description = string.Empty;
        [DataMember()]
        public float fixedchargefirstmeter;
        [DataMember()]
        public string fixedchargeunits = "$/month";
        [DataMember()]
        public IList<IList<EnergyRateStructureTier>> energyratestructure = new List<IList<EnergyRateStructureTier>>();
        [DataMember()]
        public string source = string.Empty;
        [DataMember()]
        public string startdate = string.Empty;
        [DataMember()]
        public float mincharge;
        [DataMember()]
        public string minchargeunits = "$/month";
        [DataMember()]
        public IList<IList<int>> energyweekdayschedule;
        [DataMember()]
        public IList<IList<int>> energyweekendschedule;
        [DataMember()]
        public IList<double> realtimepricing;
    }
}
