/*
 * Loads, holds and writes a utility rate as JSON with DataContractJsonSerializer. The constructor
 * either builds an empty rate with one GUID-labelled item or reads a file and fills gaps in its
 * first item. WriteToFile serializes the rate, then rewrites the text to drop empty or null
 * members. Rate, Items and EnergyRateStructureTier form the data contract the JSON maps onto,
 * reached through the Rate property.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Runtime.Serialization;
	using System.Runtime.Serialization.Json;
	using System.Text;
	
	public class OpenEIUtilityRate
	{
		private readonly Rate _rate;
		public OpenEIUtilityRate(string FileName = "")
		{
			if(string.IsNullOrEmpty(FileName))
			{
				_rate = new Rate();
				_rate.items.Add(new Items());
				
				_rate.items[0].label = Guid.NewGuid().ToString();
			}
			else 
			{
                var ser = new DataContractJsonSerializer(typeof(Rate));
                // ReadAllText decodes the file, and the text is re-encoded as UTF-16 bytes, an
                // encoding the JSON reader detects on its own.
                string temp = File.ReadAllText(FileName);
                using (MemoryStream ms = new MemoryStream(Encoding.Unicode.GetBytes(temp)))
                {
                    _rate = (Rate)ser.ReadObject(ms);
                    // Only items[0] is normalized, and a file with no items throws here. The
                    // serializer does not run field initializers, so absent members arrive null
                    // and are filled: schedules become twelve lists of 24 zeros, units become
                    // "$/month" and lists start empty.
                    if (_rate.items[0].energyratestructure != null)
                        _rate.items[0].energyratestructure = new List<IList<EnergyRateStructureTier>>(_rate.items[0].energyratestructure);
                    else
                        _rate.items[0].energyratestructure = new List<IList<EnergyRateStructureTier>>();
                    if (_rate.items[0].energyweekdayschedule == null)
                        _rate.items[0].energyweekdayschedule = Init_12_by_24_list();
                    if (_rate.items[0].energyweekendschedule == null)
                        _rate.items[0].energyweekendschedule = Init_12_by_24_list();
                    if (_rate.items[0].realtimepricing == null)
                        _rate.items[0].realtimepricing = new List<double>();
                    if (_rate.items[0].minchargeunits == null)
                        _rate.items[0].minchargeunits = "$/month";
                    if (_rate.items[0].fixedchargeunits == null)
                        _rate.items[0].fixedchargeunits = "$/month";
                    // A source beginning with "http" in any letter case is appended to the
                    // description as a reference, and a start date as an effective date. Both
                    // fields are then cleared, so a file saved by WriteToFile and loaded again
                    // does not get them appended a second time.
                    if (!string.IsNullOrEmpty(_rate.items[0].source))
                        if (_rate.items[0].source.ToUpper().Trim().StartsWith("HTTP"))
                            _rate.items[0].description += Environment.NewLine + Environment.NewLine + "Reference: " + _rate.items[0].source;
                    if (!string.IsNullOrEmpty(_rate.items[0].startdate))
                        _rate.items[0].description += Environment.NewLine + Environment.NewLine + "Effective Date: " + _rate.items[0].startdate;
                    _rate.items[0].source = string.Empty;
                    _rate.items[0].startdate = string.Empty;
                }
			}
		}
		
		public void WriteToFile(string FileName)
		{
			var ser = new DataContractJsonSerializer(typeof(Rate));
			// FileMode.Create truncates any existing file before the rate is written.
			using(FileStream fs = BEoptCommon.CommonMethods.NewFileStream(FileName, FileMode.Create, FileAccess.Write))
			{
				ser.WriteObject(fs, _rate);
			}
			Sanitize_json(FileName);
		}

        private IList<IList<int>> Init_12_by_24_list()
        {
            IList<IList<int>> rscheds = new List<IList<int>>();
            for (int i = 0; i < 12; i++)
            {
                rscheds.Add(new List<int>());
                for (int j = 0; j < 24; j++)
                {
                    rscheds[i].Add(0);
                }
            }
            return rscheds;
        }

        private void Sanitize_json(string FileName)
        {
            // DataContractJsonSerializer writes "/" as "\/" and emits null or empty members. These
            // replacements strip those members and restore "$/month". Each pattern includes the
            // trailing comma, so a matching member written last in its object stays.
            string temp = File.ReadAllText(FileName);
            temp = temp.Replace("\"realtimepricing\":null,", "");
            temp = temp.Replace("\"energyratestructure\":[],", "");
            temp = temp.Replace("\"energyweekdayschedule\":[],", "");
            temp = temp.Replace("\"energyweekendschedule\":[],", "");
            temp = temp.Replace("\"max\":null,", "");
            temp = temp.Replace("$\\/month", "$/month");
            BEoptCommon.CommonMethods.FileDeleteIfExists(FileName);
            File.WriteAllText(FileName, temp);
        }
        public Rate Rate
        {
            get { return _rate; }
        }
    }
    [DataContract]
    public class Rate
    {
        [DataMember]
        public IList<Items> items = new List<Items>();
    }

    [DataContract]
    public class Items
    {
        [DataMember]
        public string label = string.Empty;
        [DataMember]
        public string name = string.Empty;
        [DataMember]
        public string utility = string.Empty;
        [DataMember]
        public string sector = "Residential";
        [DataMember]
        public string description = string.Empty;
        [DataMember]
        public float fixedchargefirstmeter = 0.0f;
        [DataMember]
        public string fixedchargeunits = "$/month";
        [DataMember]
        public string source = string.Empty;
        [DataMember]
        public string startdate = string.Empty;
        [DataMember]
        public IList<IList<int>> energyweekdayschedule;
        [DataMember]
        public IList<IList<int>> energyweekendschedule;
        [DataMember]
        public IList<IList<EnergyRateStructureTier>> energyratestructure = new List<IList<EnergyRateStructureTier>>();
        [DataMember]
        public IList<double> realtimepricing;
        [DataMember]
        public float mincharge = 0.0f;
        [DataMember]
        public string minchargeunits = "$/month";
    }

    public class EnergyRateStructureTier
    {
        [DataMember]
        public float rate = 0.0f;
        [DataMember]
        public string unit = "kWh";
        [DataMember]
        public Nullable<float> max = null;
    }
}
