/*
 * Holds the climate summary for one case's weather file and moves it between three forms:
 * constructor arguments, XML printed by an external weather.py script, and the site weather
 * sections of a bldgdesc object. The long constructor takes stored values directly and leaves the
 * owning case to be found later by CaseID. The (file, case) constructor calls setFile, which runs
 * the script through ScriptRunner, parses its XML into the properties and then updates the case's
 * designs. Monthly and daily temperature series are kept as comma-joined strings and exposed as
 * split arrays. State, Case, setFile and deepCopy mark the owning case dirty unless it is new.
 */
using System;
using System.Linq;
using System.Data.SQLite;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibVB;
using System.IO;
using System.Xml;

namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// Every property except State and Case has a private setter, so outside code changes an
    /// instance only through State, Case or setFile.
    /// </summary>
    public class WeatherFile
    {
        /// <summary>
        /// The constructor writes _state directly, which skips the dirty marking done by the State
        /// setter.
        /// </summary>
        private string _fileName, _state;
        /// <summary>
        /// When _case is null, the first read of Case fills it by looking up CaseID; setFile reads
        /// the field directly.
        /// </summary>
        private BEoptCase _case;

        /// <summary>
        /// CaseID links to the owning case when _case is null; the Case setter keeps it in step
        /// with the assigned case.
        /// </summary>
        public int CaseID { get; private set; }
        public string City { get; private set; }
        public string Country { get; private set; }
        public string WMO { get; private set; }
        public float Longitude { get; private set; }
        public float Latitude { get; private set; }
        public float Altitude { get; private set; }
        public string BAzone { get; private set; }
        public float Timezone { get; private set; }
        public string DataSource { get; private set; }
        public float AnnualClearness { get; private set; }
        public float SummerClearness { get; private set; }
        public float WinterClearness { get; private set; }
        public float AnnualAvgDrybulb { get; private set; }
        public float AnnualMinDrybulb { get; private set; }
        public float AnnualMaxDrybulb { get; private set; }
        public float AnnualAvgWindspeed { get; private set; }
        public float CDD50F { get; private set; }
        public float CDD65F { get; private set; }
        public float HDD50F { get; private set; }
        public float HDD64F { get; private set; }
        public float HDD65F { get; private set; }
        public float HDD66F { get; private set; }
        public float HeatDesignDrybulb { get; private set; }
        public float HeatDesignWindspeed { get; private set; }
        public float CoolDesignDrybulb { get; private set; }
        public float CoolDesignWetbulb { get; private set; }
        public float CoolDesignHumidRat { get; private set; }
        public float CoolDesignWindspeed { get; private set; }
        public float DehumidDesignDrybulb { get; private set; }
        public float DehumidDesignHumidRat { get; private set; }
        public float CoolingDirectNormal { get; private set; }
        public float CoolingDiffuseHorizontal { get; private set; }
        public float DailyTemperatureRange { get; private set; }
        public string IECCzone { get; private set; }
        /// <summary>
        /// These series are comma-joined strings; the matching Array properties split and join
        /// them, and ParseWeatherInfo fills them with 12 monthly or 365 daily values.
        /// </summary>
        public string MonthlyAvgDrybulbs { get; private set; }
        public string MonthlyAvgDailyHighDrybulbs { get; private set; }
        public string MonthlyAvgDailyLowDrybulbs { get; private set; }
        public string DailyAvgDrybulbs { get; private set; }
        public string DailyMaxDrybulbs { get; private set; }
        public string DailyMinDrybulbs { get; private set; }

        /// <summary>
        /// Rebuilds an instance from known values without running the weather script or marking any
        /// case dirty. _case stays null, so the owning case is looked up by caseID on the first
        /// read of Case. FileName still goes through its setter, so the stored path is re-rooted
        /// under the EPW directory.
        /// </summary>
        public WeatherFile(int caseID, string fileName, string state, string city, string country, string wmo,
                           float longitude, float latitude, float altitude, string bazone, float timezone, string dataSource,
                           float annualClearness, float summerClearness, float winterClearness,
                           float annualAvgDrybulb, float annualMinDrybulb, float annualMaxDrybulb,
                           string monthlyAvgDrybulbs, string monthlyAvgDailyHighDrybulbs, string monthlyAvgDailyLowDrybulbs,
                           float annualAvgWindspeed, float cDD50F, float cDD65F,
                           float hDD50F, float hDD64F, float hDD65F, float hDD66F,
                           float heatDesignDrybulb, float heatDesignWindspeed, float coolDesignDrybulb, float coolDesignWetbulb,
                           float coolDesignHumidRat, float coolDesignWindspeed, float dehumidDesignDrybulb, float dehumidDesignHumidRat,
                           string iecczone, float coolingDirectNormal, float coolingDiffuseHorizontal, float dailyTemperatureRange,
                           string dailyAvgDrybulbs, string dailyMaxDrybulbs, string dailyMinDrybulbs)
        {
            this.CaseID = caseID;
            this.FileName = fileName;
            this._state = state;
            this.City = city;
            this.Country = country;
            this.WMO = wmo;
            this.Longitude = longitude;
            this.Latitude = latitude;
            this.Altitude = altitude;
            this.BAzone = bazone;
            this.Timezone = timezone;
            this.DataSource = dataSource;
            this.AnnualClearness = annualClearness;
            this.SummerClearness = summerClearness;
            this.WinterClearness = winterClearness;

            this.AnnualAvgDrybulb = annualAvgDrybulb;
            this.AnnualMinDrybulb = annualMinDrybulb;
            this.AnnualMaxDrybulb = annualMaxDrybulb;
            this.MonthlyAvgDrybulbs = monthlyAvgDrybulbs;
            this.MonthlyAvgDailyHighDrybulbs = monthlyAvgDailyHighDrybulbs;
            this.MonthlyAvgDailyLowDrybulbs = monthlyAvgDailyLowDrybulbs;
            this.AnnualAvgWindspeed = annualAvgWindspeed;

            this.CDD50F = cDD50F;
            this.CDD65F = cDD65F;
            this.HDD50F = hDD50F;
            this.HDD64F = hDD64F;
            this.HDD65F = hDD65F;
            this.HDD66F = hDD66F;

            this.HeatDesignDrybulb = heatDesignDrybulb;
            this.HeatDesignWindspeed = heatDesignWindspeed;
            this.CoolDesignDrybulb = coolDesignDrybulb;
            this.CoolDesignWetbulb = coolDesignWetbulb;
            this.CoolDesignHumidRat = coolDesignHumidRat;
            this.CoolDesignWindspeed = coolDesignWindspeed;
            this.DehumidDesignDrybulb = dehumidDesignDrybulb;
            this.DehumidDesignHumidRat = dehumidDesignHumidRat;
            this.IECCzone = iecczone;
            this.CoolingDirectNormal = coolingDirectNormal;
            this.CoolingDiffuseHorizontal = coolingDiffuseHorizontal;
            this.DailyTemperatureRange = dailyTemperatureRange;

            this.DailyAvgDrybulbs = dailyAvgDrybulbs;
            this.DailyMaxDrybulbs = dailyMaxDrybulbs;
            this.DailyMinDrybulbs = dailyMinDrybulbs;
        }

        /// <summary>
        /// _case must be set before setFile, because setFile reads Case.IsNew and walks the case's
        /// designs. CaseID is still 0 here, so without the field set the getter would search for ID
        /// 0.
        /// </summary>
        public WeatherFile(string EPWfileName, BEoptCase aCase)
        {
            _case = aCase;
            setFile(EPWfileName);
        }

        public string FileName
        {
            get { return _fileName; }
            // Keeps only the file-name part of the value and joins it to the EPW directory
            // setting. For example, C:\old\City.epw with that setting at D:\epw becomes
            // D:\epw\City.epw. This setter does not touch the case's dirty flag.
            private set
            {
                _fileName = value;
                string myName = System.IO.Path.Combine(BEoptCommon.Properties.Settings.Default.EPWdir, System.IO.Path.GetFileName(_fileName));
                if (_fileName != myName)
                {
                    _fileName = myName;
                }
            }
        }
        public string State
        {
            get { return _state; }
            // Marks the owning case dirty unless it is new; Case must resolve to a case here,
            // since IsNew is read without a null check.
            set
            {
                _state = value;
                if (!Case.IsNew)
                {
                    Case.IsDirty = true;
                }
            }
        }
        public BEoptCase Case
        {
            // Lazily resolves the owning case from the project's case list by CaseID. If no case
            // matches, FirstOrDefault gives null and the lookup runs again on the next read.
            get
            {
                if (_case == null)
                {
                    _case = BEoptProject.Cases.Where(c => c.ID == CaseID).FirstOrDefault();
                }
                return _case;

            }
            // value must not be null: its ID becomes CaseID, and the new case is marked dirty
            // unless it is new.
            set
            {
                _case = value;
                CaseID = value.ID;
                if (!_case.IsNew)
                {
                    _case.IsDirty = true;
                }
            }
        }

        /// <summary>
        /// Split gives one entry per comma-separated item, so text with no commas gives a
        /// one-element array, and a null backing string makes the getter throw. The private setter
        /// joins with commas, and string.Join writes null entries as empty text.
        /// </summary>
        public string[] DailyAvgDrybulbsArray
        {
            get { return DailyAvgDrybulbs.Split(new char[] { ',' }); }
            private set { DailyAvgDrybulbs = string.Join(",", value); }
        }
        public string[] DailyMaxDrybulbsArray
        {
            get { return DailyMaxDrybulbs.Split(new char[] { ',' }); }
            private set { DailyMaxDrybulbs = string.Join(",", value); }
        }
        public string[] DailyMinDrybulbsArray
        {
            get { return DailyMinDrybulbs.Split(new char[] { ',' }); }
            private set { DailyMinDrybulbs = string.Join(",", value); }
        }
        /// <summary>
        /// When filled by ParseWeatherInfo the monthly series hold 12 entries; AddVarsToBldgObj
        /// reads exactly indices 0 to 11.
        /// </summary>
        public string[] MonthlyAvgDrybulbsArray
        {
            get { return MonthlyAvgDrybulbs.Split(new char[] { ',' }); }
            private set { MonthlyAvgDrybulbs = string.Join(",", value); }
        }
        public string[] MonthlyAvgDailyHighDrybulbsArray
        {
            get { return MonthlyAvgDailyHighDrybulbs.Split(new char[] { ',' }); }
            private set { MonthlyAvgDailyHighDrybulbs = string.Join(",", value); }
        }
        public string[] MonthlyAvgDailyLowDrybulbsArray
        {
            get { return MonthlyAvgDailyLowDrybulbs.Split(new char[] { ',' }); }
            private set { MonthlyAvgDailyLowDrybulbs = string.Join(",", value); }
        }

        /// <summary>
        /// True only when City begins with the text Climate Zone and State is exactly CA; both
        /// comparisons are case-sensitive, and City must not be null.
        /// </summary>
        public bool IsCAclimateZone
        {
            get
            {
                return City.StartsWith("Climate Zone") && State == "CA";
            }
        }
        

        /// <summary>
        /// Points this instance at a new weather file. It re-roots the path and marks the case
        /// dirty. Only if the re-rooted file exists does it run the script to refill the climate
        /// properties and then refresh each design of the case.
        /// </summary>
        public void setFile(string EPWfileName)
        {
            FileName = EPWfileName;

            // Reading Case here also loads _case by CaseID when it was null, and the design loop
            // below depends on that because it reads _case directly.
            if (!Case.IsNew)
            {
                Case.IsDirty = true;
            }

            // A missing file ends the call with FileName changed, every climate value left as
            // before, and the case already marked dirty.
            if (!File.Exists(FileName)) { return; }

            // The climate properties are replaced before the design loop starts. If the output is
            // not valid XML, LoadXml throws here and the designs are left untouched.
            CallWeatherPy(FileName);
            // Update the case's designs for the new location
            foreach (BEoptDesign aDesign in _case.Designs)
            {
                aDesign.SynchChildDesign(null);

                // Only reference designs get their benchmark option re-selected, and only when the
                // case's reference building is of the Benchmark type. The null check keeps the
                // Type read from failing on cases without a reference building.
                if (aDesign.DesignType == BEoptDesign.DesignTypeEnum.Reference &&
                    _case.ReferenceBuilding != null &&
                    _case.ReferenceBuilding.Type == RefBldgType.Benchmark)
                {
                    aDesign.SelectBenchmarkOption("2011-01-01");
                }
            }
        }
        /// <summary>
        /// Returns a copy attached to aCase. MemberwiseClone copies every field, including _case,
        /// and the Case setter then replaces that link and CaseID, so aCase must not be null.
        /// </summary>
        public WeatherFile deepCopy(BEoptCase aCase)
        {
            // Note: uses a shallow copy, ok because all fields are value types or immutable strings
            WeatherFile wthrFile = (WeatherFile)this.MemberwiseClone();
            wthrFile.Case = aCase;
            if (!wthrFile.Case.IsNew)
            {
                wthrFile.Case.IsDirty = true;
            }
            return wthrFile;
        }

        /// <summary>
        /// Builds the command line for weather.py, found in the modeling directory under the
        /// application's startup path, and runs it with the configured Python executable. It passes
        /// the EPW file's folder along to the runner and hands the single output text to
        /// ParseWeatherInfo as XML.
        /// </summary>
        private void CallWeatherPy(string EPWfilename)
        {
            ScriptRunner SR = new ScriptRunner();
            string ScriptArgs = null;
            string WeatherInfo = null;

            string ScriptFilename = System.IO.Path.Combine(System.IO.Path.Combine(ApplicationInfo.StartupPath, BEoptCommon.Properties.Settings.Default.ModelingDirectory), "weather.py");

            // Path to the python executable
            string PythonPath = System.IO.Path.Combine(ApplicationInfo.StartupPath, BEoptCommon.Properties.Settings.Default.PythonFile);

            // Both paths are wrapped in quotes so paths containing spaces stay single arguments;
            // for example, C:\app\model\weather.py and D:\epw\City.epw give
            // "C:\app\model\weather.py" "D:\epw\City.epw".
            ScriptArgs = "\"" + ScriptFilename + "\"" + " " + "\"" + EPWfilename + "\"";
            WeatherInfo = SR.RunSingleOutputScript(System.IO.Path.GetDirectoryName(EPWfilename), PythonPath, ScriptArgs, true, false);

            ParseWeatherInfo(WeatherInfo);
        }

        /// <summary>
        /// Expects XML rooted at weatherType with header, zones, design and data sections. If a
        /// named element is missing, SelectSingleNode returns null and the InnerText read throws.
        /// Convert.ToSingle parses with the current culture, so text it cannot read as a number
        /// throws FormatException.
        /// </summary>
        private void ParseWeatherInfo(string WeatherInfo)
        {
            if (!Case.IsNew)
            {
                Case.IsDirty = true;
            }

            XmlDocument doc = new XmlDocument();
            doc.LoadXml(WeatherInfo);

            // Assigning through the State setter marks the case dirty again, while the other
            // properties use their private setters. Each // step matches elements at any depth
            // below the named parent.
            State = doc.SelectSingleNode("//weatherType//header//State").InnerText;
            City = doc.SelectSingleNode("//weatherType//header//City").InnerText;
            Country = doc.SelectSingleNode("//weatherType//header//Country").InnerText;
            WMO = doc.SelectSingleNode("//weatherType//header//Station").InnerText;
            Latitude = Convert.ToSingle(doc.SelectSingleNode("//weatherType//header//Latitude").InnerText);
            Longitude = Convert.ToSingle(doc.SelectSingleNode("//weatherType//header//Longitude").InnerText);
            Altitude = Convert.ToSingle(doc.SelectSingleNode("//weatherType//header//Altitude").InnerText);
            Timezone = Convert.ToSingle(doc.SelectSingleNode("//weatherType//header//Timezone").InnerText);
            DataSource = doc.SelectSingleNode("//weatherType//header//DataSource").InnerText;
            BAzone = doc.SelectSingleNode("//weatherType//zones//BA").InnerText;
            IECCzone = doc.SelectSingleNode("//weatherType//zones//IECC").InnerText;
            HeatDesignDrybulb = Convert.ToSingle(doc.SelectSingleNode("//weatherType//design//HeatingDrybulb").InnerText);
            HeatDesignWindspeed = Convert.ToSingle(doc.SelectSingleNode("//weatherType//design//HeatingWindspeed").InnerText);
            CoolDesignDrybulb = Convert.ToSingle(doc.SelectSingleNode("//weatherType//design//CoolingDrybulb").InnerText);
            CoolDesignWetbulb = Convert.ToSingle(doc.SelectSingleNode("//weatherType//design//CoolingWetbulb").InnerText);
            CoolDesignHumidRat = Convert.ToSingle(doc.SelectSingleNode("//weatherType//design//CoolingHumidityRatio").InnerText);
            CoolDesignWindspeed = Convert.ToSingle(doc.SelectSingleNode("//weatherType//design//CoolingWindspeed").InnerText);
            DehumidDesignDrybulb = Convert.ToSingle(doc.SelectSingleNode("//weatherType//design//DehumidDrybulb").InnerText);
            DehumidDesignHumidRat = Convert.ToSingle(doc.SelectSingleNode("//weatherType//design//DehumidHumidityRatio").InnerText);
            CoolingDirectNormal = Convert.ToSingle(doc.SelectSingleNode("//weatherType//design//CoolingDirectNormal").InnerText);
            CoolingDiffuseHorizontal = Convert.ToSingle(doc.SelectSingleNode("//weatherType//design//CoolingDiffuseHorizontal").InnerText);
            DailyTemperatureRange = Convert.ToSingle(doc.SelectSingleNode("//weatherType//design//DailyTemperatureRange").InnerText);

            AnnualClearness = Convert.ToSingle(doc.SelectSingleNode("//weatherType//data//AnnualClearness").InnerText);
            SummerClearness = Convert.ToSingle(doc.SelectSingleNode("//weatherType//data//SummerClearness").InnerText);
            WinterClearness = Convert.ToSingle(doc.SelectSingleNode("//weatherType//data//WinterClearness").InnerText);
            AnnualAvgDrybulb = Convert.ToSingle(doc.SelectSingleNode("//weatherType//data//AnnualAvgDrybulb").InnerText);
            AnnualMinDrybulb = Convert.ToSingle(doc.SelectSingleNode("//weatherType//data//AnnualMinDrybulb").InnerText);
            AnnualMaxDrybulb = Convert.ToSingle(doc.SelectSingleNode("//weatherType//data//AnnualMaxDrybulb").InnerText);
            AnnualAvgWindspeed = Convert.ToSingle(doc.SelectSingleNode("//weatherType//data//AnnualAvgWindspeed").InnerText);
            CDD50F = Convert.ToSingle(doc.SelectSingleNode("//weatherType//data//CDD50F").InnerText);
            CDD65F = Convert.ToSingle(doc.SelectSingleNode("//weatherType//data//CDD65F").InnerText);
            HDD50F = Convert.ToSingle(doc.SelectSingleNode("//weatherType//data//HDD50F").InnerText);
            HDD64F = Convert.ToSingle(doc.SelectSingleNode("//weatherType//data//HDD64F").InnerText);
            HDD65F = Convert.ToSingle(doc.SelectSingleNode("//weatherType//data//HDD65F").InnerText);
            HDD66F = Convert.ToSingle(doc.SelectSingleNode("//weatherType//data//HDD66F").InnerText);

            // Monthly Average Drybulbs
            int i = 0;
            // Each series fills a fixed-size array in document order. More than 12 month nodes
            // throws IndexOutOfRangeException, and fewer leave trailing nulls that the setter
            // joins as empty text.
            string[] arr = new string[12];
            foreach (XmlNode aNode in doc.SelectNodes("//weatherType//data//MonthlyAvgDrybulbs//month"))
            {
                arr[i] = aNode.InnerText;
                i++;
            }
            MonthlyAvgDrybulbsArray = arr;

            // Monthly Average Daily High Drybulbs
            i = 0;
            arr = new string[12];
            foreach (XmlNode aNode in doc.SelectNodes("//weatherType//data//MonthlyAvgDailyHighDrybulbs//month"))
            {
                arr[i] = aNode.InnerText;
                i++;
            }
            MonthlyAvgDailyHighDrybulbsArray = arr;

            // Monthly Average Daily Low Drybulbs
            i = 0;
            arr = new string[12];
            foreach (XmlNode aNode in doc.SelectNodes("//weatherType//data//MonthlyAvgDailyLowDrybulbs//month"))
            {
                arr[i] = aNode.InnerText;
                i++;
            }
            MonthlyAvgDailyLowDrybulbsArray = arr;

            // Daily Average Drybulbs
            i = 0;
            // The same rules hold for the daily series, with 365 slots in place of 12.
            arr = new string[365];
            foreach (XmlNode aNode in doc.SelectNodes("//weatherType//data//DailyAvgDrybulbs//day"))
            {
                arr[i] = aNode.InnerText;
                i++;
            }
            DailyAvgDrybulbsArray = arr;

            // Daily Max Drybulbs
            i = 0;
            arr = new string[365];
            foreach (XmlNode aNode in doc.SelectNodes("//weatherType//data//DailyMaxDrybulbs//day"))
            {
                arr[i] = aNode.InnerText;
                i++;
            }
            DailyMaxDrybulbsArray = arr;

            // Daily Min Drybulbs
            i = 0;
            arr = new string[365];
            foreach (XmlNode aNode in doc.SelectNodes("//weatherType//data//DailyMinDrybulbs//day"))
            {
                arr[i] = aNode.InnerText;
                i++;
            }
            DailyMinDrybulbsArray = arr;
        }

        /// <summary>
        /// For California climate-zone cities, builds a per-zone CSV name from the two-digit zone
        /// number; for example, City "Climate Zone 3" puts CTZ03 in the name. Any other location
        /// gives an empty string.
        /// </summary>
        public string TDVfilename
        {
            get
            {
                if (IsCAclimateZone)
                {
                    return "TDV_2008_kBtu_CTZ" + WeatherFile.GetClimateZoneFromCity(City, true) + ".csv";
                }
                else
                {
                    return string.Empty;
                }
            }
        }

        /// <summary>
        /// Copies every climate value into the site weather sections of bldgObj, creating each
        /// missing section object first and overwriting values already there. EPWfilename gets only
        /// the bare file name. TDVfilename is written only for California climate zones, so any
        /// earlier value stays for other locations. The monthly and daily arrays are replaced with
        /// new float arrays parsed from the stored strings.
        /// </summary>
        public void AddVarsToBldgObj(ref bldgdesc bldgObj)
        {
            if (bldgObj.site == null) { bldgObj.site = new bldgdescSite(); }
            bldgObj.site.EPWfilename = System.IO.Path.GetFileName(this.FileName);
            if (IsCAclimateZone) { bldgObj.site.TDVfilename = TDVfilename; }
            if (bldgObj.site.weather == null) { bldgObj.site.weather = new bldgdescSiteWeather(); }
            if (bldgObj.site.weather.header == null) { bldgObj.site.weather.header = new bldgdescSiteWeatherHeader(); }
            bldgObj.site.weather.header.City = this.City;
            bldgObj.site.weather.header.State = this.State;
            bldgObj.site.weather.header.Country = this.Country;
            bldgObj.site.weather.header.DataSource = this.DataSource;
            bldgObj.site.weather.header.Station = this.WMO;
            bldgObj.site.weather.header.Latitude = this.Latitude;
            bldgObj.site.weather.header.Longitude = this.Longitude;
            bldgObj.site.weather.header.Altitude = this.Altitude;
            bldgObj.site.weather.header.Timezone = this.Timezone;
            if (bldgObj.site.weather.zones == null) { bldgObj.site.weather.zones = new bldgdescSiteWeatherZones(); }
            bldgObj.site.weather.zones.IECC = this.IECCzone;
            bldgObj.site.weather.zones.BA = this.BAzone;
            if (bldgObj.site.weather.design == null) { bldgObj.site.weather.design = new bldgdescSiteWeatherDesign(); }
            bldgObj.site.weather.design.HeatingDrybulb = this.HeatDesignDrybulb;
            bldgObj.site.weather.design.HeatingWindspeed = this.HeatDesignWindspeed;
            bldgObj.site.weather.design.CoolingDrybulb = this.CoolDesignDrybulb;
            bldgObj.site.weather.design.CoolingHumidityRatio = this.CoolDesignHumidRat;
            bldgObj.site.weather.design.CoolingWetbulb = this.CoolDesignWetbulb;
            bldgObj.site.weather.design.CoolingWindspeed = this.CoolDesignWindspeed;
            bldgObj.site.weather.design.DehumidDrybulb = this.DehumidDesignDrybulb;
            bldgObj.site.weather.design.DehumidHumidityRatio = this.DehumidDesignHumidRat;
            bldgObj.site.weather.design.CoolingDirectNormal = this.CoolingDirectNormal;
            bldgObj.site.weather.design.CoolingDiffuseHorizontal = this.CoolingDiffuseHorizontal;
            bldgObj.site.weather.design.DailyTemperatureRange = this.DailyTemperatureRange;
            if (bldgObj.site.weather.data == null) { bldgObj.site.weather.data = new bldgdescSiteWeatherData(); }
            bldgObj.site.weather.data.AnnualClearness = this.AnnualClearness;
            bldgObj.site.weather.data.SummerClearness = this.SummerClearness;
            bldgObj.site.weather.data.WinterClearness = this.WinterClearness;
            bldgObj.site.weather.data.AnnualAvgDrybulb = this.AnnualAvgDrybulb;
            bldgObj.site.weather.data.AnnualMinDrybulb = this.AnnualMinDrybulb;
            bldgObj.site.weather.data.AnnualMaxDrybulb = this.AnnualMaxDrybulb;
            bldgObj.site.weather.data.AnnualAvgWindspeed = this.AnnualAvgWindspeed;
            bldgObj.site.weather.data.CDD50F = this.CDD50F;
            bldgObj.site.weather.data.CDD65F = this.CDD65F;
            bldgObj.site.weather.data.HDD50F = this.HDD50F;
            bldgObj.site.weather.data.HDD64F = this.HDD64F;
            bldgObj.site.weather.data.HDD65F = this.HDD65F;
            bldgObj.site.weather.data.HDD66F = this.HDD66F;

            // Monthly
            bldgObj.site.weather.data.MonthlyAvgDrybulbs = new float[12];
            bldgObj.site.weather.data.MonthlyAvgDailyHighDrybulbs = new float[12];
            bldgObj.site.weather.data.MonthlyAvgDailyLowDrybulbs = new float[12];
            // Each stored series must hold at least 12 numeric entries: an empty entry makes
            // Convert.ToSingle throw, a shorter array fails on the index, and entries past 12 are
            // ignored.
            for (int i = 0; i < 12; i++)
            {
                bldgObj.site.weather.data.MonthlyAvgDrybulbs[i] = System.Convert.ToSingle(MonthlyAvgDrybulbsArray[i]);
                bldgObj.site.weather.data.MonthlyAvgDailyHighDrybulbs[i] = System.Convert.ToSingle(MonthlyAvgDailyHighDrybulbsArray[i]);
                bldgObj.site.weather.data.MonthlyAvgDailyLowDrybulbs[i] = System.Convert.ToSingle(MonthlyAvgDailyLowDrybulbsArray[i]);
            }

            // Daily
            bldgObj.site.weather.data.DailyAvgDrybulbs = new float[365];
            bldgObj.site.weather.data.DailyMaxDrybulbs = new float[365];
            bldgObj.site.weather.data.DailyMinDrybulbs = new float[365];
            // The daily series follow the same rule with 365 entries; an empty entry, left by too
            // few day nodes during parsing, throws here.
            for (int i = 0; i < 365; i++)
            {
                bldgObj.site.weather.data.DailyAvgDrybulbs[i] = System.Convert.ToSingle(DailyAvgDrybulbsArray[i]);
                bldgObj.site.weather.data.DailyMaxDrybulbs[i] = System.Convert.ToSingle(DailyMaxDrybulbsArray[i]);
                bldgObj.site.weather.data.DailyMinDrybulbs[i] = System.Convert.ToSingle(DailyMinDrybulbsArray[i]);
            }
        }

        /// <summary>
        /// Extracts the zone number that follows the text Climate Zone. For example, "Climate Zone
        /// 03" trims to 03, loses its leading zero to become 3, and with force_two_digits becomes
        /// 03 again; "Climate Zone 12" stays 12 either way. If nothing is left after the prefix,
        /// Substring throws.
        /// </summary>
        public static string GetClimateZoneFromCity(string city, bool force_two_digits = false)
        {
            string czNum = city.Replace("Climate Zone", "").Trim();
            if (czNum.Substring(0, 1) == "0") { czNum = czNum.Substring(1, czNum.Length - 1); }  // Strip leading zero
            if (force_two_digits && czNum.Length == 1) { czNum = "0" + czNum; } // Add zero back to one-digit zones
            return czNum;
        }
    }
}
