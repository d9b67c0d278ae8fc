/*
 * Holds one case's cost and emissions settings for a single fuel, stored as a row of the
 * BEoptCaseFuel table. Rows come either from the database through the full constructor or from a
 * FuelType's defaults through the short one. Most property setters flag the object dirty, and Save
 * turns every field into text columns. AddVarsToBldgObj copies the settings into a shared bldgdesc
 * object under the matching fuel node, and electricity also gets rate-file, net metering and PV
 * fee choices. Case and FuelType resolve lazily from the project collections and are cached.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    using MELTEBEX.BEopt.BEoptCommon;
	using NLog;
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Data.SQLite;
	using System.IO;
	using System.Linq;
	using System.Windows.Forms;
	using BEopt.ObjLibVB;
	
	/// <summary>
	/// Note: This doesn't strictly (as BEoptObject) adhere to the same interface as all of the others since it was first created before that.  But, CaseItems don't currently "see" any of these attributes, so it is (or should be) fine.
	/// </summary>
	public class CaseFuel : DBProjectObject
	{
		#region Private Fields
		private const string _tableName = "BEoptCaseFuel";
		private float _sourceToSiteRatio;
		private CO2eTypes _co2eType;
		private float _co2eFactor;
		private string _co2eFile;
		private float _avgRate;
		private float _monthlyFixedCharge;
		private float _sellbackRate;
		private float _realEscalationRate;
		private MarginalRateTypes _marginalRateType;
		private SellbackRateTypes _sellbackRateType;
		private PVProductionTypes _pVProductionType;
		private string _openEIfilename;
		private string _customRateFilename;
		private float _feedInTariffHourlyValue;
		private float _feedInTariffEscalationRate;
		private float _pvConnectionFee;
		private float _pvConnectionFeePerkW;
		
		private BEoptCase _case;
		private FuelType _fuelType;
		private float _marginalRate;
		#endregion Private Fields
		
		#region Public Properties
		public int CaseID { get; private set; }
		public int FuelTypeID { get; private set; }
        /// <summary>
        /// Kept as a string and written to the row unchanged by Save.
        /// </summary>
        public string BTUPerGalConversionFactor
        {
            get;
            private set;
        }

        #region Non-Database

        /// <summary>
        /// Set only by the constructors, yet Save still writes both flags as "1" or "0".
        /// </summary>
        public bool HasFixedCharge { get; private set; }
        public bool HasSellbackRate { get; private set;}
        #endregion Non-Database
		#endregion Public Properties
		
		/// <summary>
		/// Apart from the CO2e file path, every argument lands in its field exactly as given.
		/// </summary>
		public CaseFuel(int id, int caseID, int fuelTypeID, MarginalRateTypes marginalRateType, SellbackRateTypes sellbackRateType, float sourceToSiteRatio, 
			            CO2eTypes co2eType, float co2eFactor, string co2eFile, string btuPerGalConversionFactor, float avgRate, float marginalRate, bool hasFixedCharge,
						float monthlyFixedCharge, bool hasSellbackRate, float sellbackRate, float realEscalationRate, string openEIfilename, 
						string customRateFilename, PVProductionTypes pvProductionType, float feedInTariffHourlyValue, float feedInTariffEscalationRate, 
						float pvFee, float pvFeePerkW)
			: base(id, _tableName, false)
		{
			this.CaseID = caseID;
			this.FuelTypeID = fuelTypeID;
			_marginalRateType = marginalRateType;
			_sellbackRateType = sellbackRateType;
			_sourceToSiteRatio = sourceToSiteRatio;
			_co2eType = co2eType;
			_co2eFactor = co2eFactor;
			// always ignore path from file, and always assume file is in settings directory (hacky)
			_co2eFile = Path.Combine(BEoptCommon.Properties.Settings.Default.EmissionsDir, Path.GetFileName(co2eFile));
			this.BTUPerGalConversionFactor = btuPerGalConversionFactor;
			_avgRate = avgRate;
			_marginalRate = marginalRate;
			this.HasFixedCharge = hasFixedCharge;
			_monthlyFixedCharge = monthlyFixedCharge;
			this.HasSellbackRate = hasSellbackRate;
			_sellbackRate = sellbackRate;
			_realEscalationRate = realEscalationRate;
			_openEIfilename = openEIfilename;
			_customRateFilename = customRateFilename;
			_pVProductionType = pvProductionType;
			_feedInTariffHourlyValue = feedInTariffHourlyValue;
			_feedInTariffEscalationRate = feedInTariffEscalationRate;
			_pvConnectionFee = pvFee;
			_pvConnectionFeePerkW = pvFeePerkW;
		}
		
		/// <summary>
		/// Creates a CaseFuel with the defaults for the specified fuel type.
		/// </summary>
		/// <param name="aCase">The case for which this CaseFuel applies.</param>
		/// <param name="ft">The fuel type.</param>
		public CaseFuel(BEoptCase aCase, FuelType ft)
			: base(0, _tableName, false)
		{
			this.CaseID = aCase.ID;
			_case = aCase;
			this.FuelTypeID = ft.ID;
			_fuelType = ft;
			
			_marginalRateType = ft.DefaultMarginalRateType;
			_sourceToSiteRatio = ft.DefaultSourceToSiteRatio;
			// A new fuel starts with the annual CO2e factor, but _co2eFile is still set to the
			// default CSV in the emissions directory, so choosing DetailedFile later has a path to
			// emit.
			_co2eType = CO2eTypes.AnnualFactor;
			_co2eFactor = ft.DefaultCO2eFactor;
			_co2eFile = Path.Combine(BEoptCommon.Properties.Settings.Default.EmissionsDir, BEoptCommon.Properties.Settings.Default.defaultCambiumCSV);
			this.BTUPerGalConversionFactor = ft.DefaultBTUPerGalConversionFactor;
			_avgRate = ft.DefaultAvgRate;
			_marginalRate = ft.DefaultMarginalRate;
			this.HasFixedCharge = ft.DefaultHasFixedCharge;
			_monthlyFixedCharge = ft.DefaultMonthlyFixedCharge;
			this.HasSellbackRate = ft.DefaultHasSellbackRate;
			// When the fuel type defaults to having a sellback rate, a fixed 0.03 user-specified
			// rate replaces the fuel's own sellback defaults.
			if (HasSellbackRate)
			{// Sell back w/ a default
				_sellbackRate = 0.03f;
				_sellbackRateType = SellbackRateTypes.UserSpecified; // For lack of a better default
			}
			else
			{// Sell at marginal rate
				_sellbackRate = ft.DefaultSellbackRate;
				_sellbackRateType = ft.DefaultSellbackRateType;
			}
			_realEscalationRate = ft.DefaultRealEscalationRate;
			_pVProductionType = PVProductionTypes.NetMetering;
			// The feed-in tariff starts from the fuel's default sellback rate, whichever branch
			// above ran.
			_feedInTariffHourlyValue = ft.DefaultSellbackRate;
			_feedInTariffEscalationRate = 0.0f;
			// AddVarsToBldgObj writes the flat connection fee only when it is above zero, so this
			// start value of -1 leaves pv_grid_connection_fee out of the building object.
			_pvConnectionFee = -1.0f; // Hack to link beopt to osm through xml
			_pvConnectionFeePerkW = 0.0f;
			
			// Only the Electricity fuel gets the default OpenEI utility file; for other fuels
			// _openEIfilename stays null and Save passes it as null.
			if (this.FuelType == FuelType.GetFuelType(BEoptProject.FuelTypes, "Electricity"))
			{
				_openEIfilename = BEoptCommon.Properties.Settings.Default.defaultOpenEIutilityFile;
			}
		}
		
		
		#region Database Properties
		public float SourceToSiteRatio
		{
			get { return _sourceToSiteRatio; }
			set
			{
				_sourceToSiteRatio = value;
				this.IsDirty = true;
			}
		}
		
		public CO2eTypes CO2eType
		{
			get { return _co2eType; }
			set
			{
				_co2eType = value;
				this.IsDirty = true;
			}
		}
		
		public float CO2eFactor
		{
			get { return _co2eFactor; }
			set
			{
				_co2eFactor = value;
				this.IsDirty = true;
			}
		}
		
		public string CO2eFile
		{
			get { return _co2eFile; }
			set
			{
				_co2eFile = value;
				this.IsDirty = true;
			}
		}
		
		public float AvgRate
		{
			get { return _avgRate; }
			set
			{
				_avgRate = value;
				this.IsDirty = true;
			}
		}

		public float MonthlyFixedCharge
		{
			get { return _monthlyFixedCharge; }
			set
			{
				_monthlyFixedCharge = value;
				this.IsDirty = true;
			}
		}
		
		public float SellbackRate
		{
			get { return _sellbackRate; }
			set
			{
                _sellbackRate = value;
                // Unlike the other setters, this one leaves IsDirty alone while IsNew is true.
                if (!this.IsNew)
                {
                    IsDirty = true;
                }
			}
		}

		public float RealEscalationRate
		{
			get { return _realEscalationRate; }
			set
			{
				_realEscalationRate = value;
				this.IsDirty = true;
			}
		}

        public MarginalRateTypes MarginalRateType
        {
            get { return _marginalRateType; }
            set
            {
                _marginalRateType = value;
                this.IsDirty = true;
            }
        }

        public SellbackRateTypes SellbackRateType
        {
            get { return _sellbackRateType; }
            set
            {
                _sellbackRateType = value;
                this.IsDirty = true;
            }
        }

        public string OpenEIfilename
        {
            get { return _openEIfilename; }
            set
            {
                _openEIfilename = value;
                this.IsDirty = true;
            }
        }

        public string CustomRateFilename
        {
            get { return _customRateFilename; }
            set
            {
                _customRateFilename = value;
                this.IsDirty = true;
            }
        }

        public float MarginalRate
        {
            get { return _marginalRate; }
            set
            {
                _marginalRate = value;
                // While the sellback type is FuelSameAsMarginalRate the sellback rate follows this
                // one: setting 0.12 here also sets SellbackRate to 0.12. Changing SellbackRateType
                // later copies nothing back.
                if (this.SellbackRateType == SellbackRateTypes.FuelSameAsMarginalRate)
                {
                    this.SellbackRate = value;
                }
                this.IsDirty = true;
            }
        }

        public PVProductionTypes PVProductionType
        {
            get { return _pVProductionType; }
            set
            {
                _pVProductionType = value;
                this.IsDirty = true;
            }
        }

        public float FeedInTariffHourlyValue
        {
            get { return _feedInTariffHourlyValue; }
            set
            {
                _feedInTariffHourlyValue = value;
                this.IsDirty = true;
            }
        }

        public float PVConnectionFee
        {
            get { return _pvConnectionFee; }
            set
            {
                _pvConnectionFee = value;
                this.IsDirty = true;
            }
        }

        public float PVConnectionFeePerkW
        {
            get { return _pvConnectionFeePerkW; }
            set
            {
                _pvConnectionFeePerkW = value;
                this.IsDirty = true;
            }
        }

		public float FeedInTariffEscalationRate
		{
			get { return _feedInTariffEscalationRate; }
			set
			{
				_feedInTariffEscalationRate = value;
				this.IsDirty = true;
			}
		}
		#endregion
		
		#region Object Tree Navigation
		/// <summary>
		/// Resolved lazily by CaseID from the project's cases; a miss returns null and is retried
		/// on the next read. The setter reads value.ID, so it needs a non-null case.
		/// </summary>
		public BEoptCase Case
		{
			get
			{
				if (_case == null)
				{
					_case = BEoptProject.Cases.Where(c => c.ID == CaseID).FirstOrDefault();
				}
				return _case;
			}
			set
			{
				_case = value;
				this.CaseID = value.ID;
				this.IsDirty = true;
			}
		}
		
		/// <summary>
		/// Same lazy lookup as Case, against the project's fuel types by FuelTypeID; the setter
		/// likewise needs a non-null value.
		/// </summary>
		public FuelType FuelType
		{
			get
			{
				if (_fuelType == null)
				{
					_fuelType = BEoptProject.FuelTypes.Where(ft => ft.ID == FuelTypeID).FirstOrDefault();
				}
				return _fuelType;
			}
			set
			{
				_fuelType = value;
				this.FuelTypeID = value.ID;
				this.IsDirty = true;
			}
		}
		#endregion
		#region Public Methods
		// Supersedes CCalc
        // Adds variables to the generic bldgdesc object needed for energy cost calculations
        public void AddVarsToBldgObj(ref bldgdesc bldgObj)
        {
            // bldgObj is filled in place. The site and fuel nodes are created only when missing,
            // so calls for different fuels share one fuel node and each adds its own branch.
            if (bldgObj.site == null)
            {
                bldgObj.site = new bldgdescSite();
            }
            if (bldgObj.site.fuel == null)
            {
                bldgObj.site.fuel = new bldgdescSiteFuel();
            }

			// The switch replaces this fuel's node outright, so earlier values for the same fuel
			// are lost, and any name other than the four listed throws. Gas, oil and propane get
			// the CO2e factor, source-to-site ratio, monthly fixed charge, MarginalRate as flat
			// rate and the escalation rate. Electricity gets only its CO2e data here and the rest
			// below.
			switch (this.FuelType.Name)
			{
				case "Electricity":
					bldgObj.site.fuel.electric = new bldgdescSiteFuelElectric();
					bldgObj.site.fuel.electric.utility_rate = new bldgdescSiteFuelElectricUtility_rate();
					// Electricity emits either the annual factor or the detailed file path, never
					// both; any other CO2e type emits neither.
					if (this._co2eType == MELTEBEX.BEopt.ObjLibCS.CO2eTypes.AnnualFactor)
					{
						bldgObj.site.fuel.electric.co2e_factorSpecified = true;
						bldgObj.site.fuel.electric.co2e_factor = this.CO2eFactor;
					}
					else if (_co2eType == MELTEBEX.BEopt.ObjLibCS.CO2eTypes.DetailedFile)
					{
						bldgObj.site.fuel.electric.co2e_fileSpecified = true;
						bldgObj.site.fuel.electric.co2e_file = this.CO2eFile;
					}
					break;
				case "Natural gas":
					bldgObj.site.fuel.gas = new bldgdescSiteFuelGas();
					bldgObj.site.fuel.gas.utility_rate = new bldgdescSiteFuelGasUtility_rate();
					bldgObj.site.fuel.gas.co2e_factorSpecified = true;
					bldgObj.site.fuel.gas.co2e_factor = this.CO2eFactor;
					bldgObj.site.fuel.gas.source_site_ratioSpecified = true;
					bldgObj.site.fuel.gas.source_site_ratio = this.SourceToSiteRatio;
					bldgObj.site.fuel.gas.utility_rate.fixed_monthly_charge = this.MonthlyFixedCharge;
					bldgObj.site.fuel.gas.utility_rate.flat_rate = this.MarginalRate;
					bldgObj.site.fuel.gas.utility_rate.fuel_escalation_rate_real = Convert.ToSingle(this.RealEscalationRate);
					break;
				case "Oil":
					bldgObj.site.fuel.oil = new bldgdescSiteFuelOil();
					bldgObj.site.fuel.oil.utility_rate = new bldgdescSiteFuelOilUtility_rate();
					bldgObj.site.fuel.oil.co2e_factorSpecified = true;
					bldgObj.site.fuel.oil.co2e_factor = this.CO2eFactor;
					bldgObj.site.fuel.oil.source_site_ratioSpecified = true;
					bldgObj.site.fuel.oil.source_site_ratio = this.SourceToSiteRatio;
					bldgObj.site.fuel.oil.utility_rate.fixed_monthly_charge = this.MonthlyFixedCharge;
					bldgObj.site.fuel.oil.utility_rate.flat_rate = this.MarginalRate;
					bldgObj.site.fuel.oil.utility_rate.fuel_escalation_rate_real = Convert.ToSingle(this.RealEscalationRate);
					break;
				case "Propane":
					bldgObj.site.fuel.propane = new bldgdescSiteFuelPropane();
					bldgObj.site.fuel.propane.utility_rate = new bldgdescSiteFuelPropaneUtility_rate();
					bldgObj.site.fuel.propane.co2e_factorSpecified = true;
					bldgObj.site.fuel.propane.co2e_factor = this.CO2eFactor;
					bldgObj.site.fuel.propane.source_site_ratioSpecified = true;
					bldgObj.site.fuel.propane.source_site_ratio = this.SourceToSiteRatio;
					bldgObj.site.fuel.propane.utility_rate.fixed_monthly_charge = this.MonthlyFixedCharge;
					bldgObj.site.fuel.propane.utility_rate.flat_rate = this.MarginalRate;
					bldgObj.site.fuel.propane.utility_rate.fuel_escalation_rate_real = Convert.ToSingle(this.RealEscalationRate);
					break;
				default:
					throw new Exception("Invalid fuel type.");
			}
			
			if(this.FuelType.Name == "Electricity")
			{
				bldgObj.site.fuel.electric.source_site_ratioSpecified = true;
				bldgObj.site.fuel.electric.source_site_ratio = this.SourceToSiteRatio;
				// OpenEI and UserComplex both point urdb_filename at a rate file, taken from
				// different fields; every other marginal rate type writes a flat rate and monthly
				// fixed charge instead.
				if (this.MarginalRateType == MarginalRateTypes.OpenEI)
				{
					bldgObj.site.fuel.electric.utility_rate.urdb_filename = this.OpenEIfilename;
				}
				else if (this.MarginalRateType == MarginalRateTypes.UserComplex)
				{
					bldgObj.site.fuel.electric.utility_rate.urdb_filename = this.CustomRateFilename;
				}
				else
				{
					bldgObj.site.fuel.electric.utility_rate.fixed_monthly_chargeSpecified = true;
					bldgObj.site.fuel.electric.utility_rate.fixed_monthly_charge = this.MonthlyFixedCharge;
					bldgObj.site.fuel.electric.utility_rate.flat_rateSpecified = true;
					bldgObj.site.fuel.electric.utility_rate.flat_rate = this.MarginalRate;
				}
				
				if (this.PVProductionType == PVProductionTypes.NetMetering)
				{
					// The cast goes through int, so PVProductionTypes and the bldgdesc enum must
					// keep the same numeric values for NetMetering.
					bldgObj.site.fuel.electric.utility_rate.pv_production_type = (bldgdescSiteFuelElectricUtility_ratePv_production_type)(int)PVProductionType;
					bldgObj.site.fuel.electric.utility_rate.pv_production_typeSpecified = true;
					// Sellback types other than the two handled here leave the excess sellback
					// fields unset.
					if (this.SellbackRateType == SellbackRateTypes.FuelSameAsMarginalRate)
					{
						bldgObj.site.fuel.electric.utility_rate.net_metering_excess_sellback_type = bldgdescSiteFuelElectricUtility_rateNet_metering_excess_sellback_type.MonthlyAverage;
						bldgObj.site.fuel.electric.utility_rate.net_metering_excess_sellback_typeSpecified = true;
						bldgObj.site.fuel.electric.utility_rate.net_metering_user_excess_sellback_rateSpecified = false;
					}
					else if (this.SellbackRateType == SellbackRateTypes.UserSpecified)
					{
						bldgObj.site.fuel.electric.utility_rate.net_metering_excess_sellback_type = bldgdescSiteFuelElectricUtility_rateNet_metering_excess_sellback_type.UserSpecified;
						bldgObj.site.fuel.electric.utility_rate.net_metering_excess_sellback_typeSpecified = true;
						bldgObj.site.fuel.electric.utility_rate.net_metering_user_excess_sellback_rate = this.SellbackRate;
						bldgObj.site.fuel.electric.utility_rate.net_metering_user_excess_sellback_rateSpecified = true;
					}
				}
				else
				{
					// Any production type other than NetMetering is written as FeedInTariff with
					// the hourly value.
					bldgObj.site.fuel.electric.utility_rate.pv_production_type = bldgdescSiteFuelElectricUtility_ratePv_production_type.FeedInTariff;
					bldgObj.site.fuel.electric.utility_rate.pv_production_typeSpecified = true;
					bldgObj.site.fuel.electric.utility_rate.feed_in_tariff_hourly_value = this.FeedInTariffHourlyValue;
					bldgObj.site.fuel.electric.utility_rate.feed_in_tariff_hourly_valueSpecified = true;
				}
				// The per-kW fee takes precedence over the flat fee. With PVConnectionFeePerkW 0
				// and PVConnectionFee 50 only the flat 50 is written, and with both at 0 or below
				// neither is written.
				if (this.PVConnectionFeePerkW > 0.0f)
				{
					bldgObj.site.fuel.electric.utility_rate.pv_grid_connection_fee_per_kw = this.PVConnectionFeePerkW;
					bldgObj.site.fuel.electric.utility_rate.pv_grid_connection_fee_per_kwSpecified = true;
				}
				else if (this.PVConnectionFee > 0.0f)
				{
					bldgObj.site.fuel.electric.utility_rate.pv_grid_connection_fee = this.PVConnectionFee;
					bldgObj.site.fuel.electric.utility_rate.pv_grid_connection_feeSpecified = true;
				}
				bldgObj.site.fuel.electric.utility_rate.fuel_escalation_rate_real = Convert.ToSingle(this.RealEscalationRate);
			}
		}
		
		/// <summary>
		/// Linear, case-insensitive search by fuel type name that returns the first match, or null
		/// when none matches; for example "electricity" finds the Electricity entry. Reading
		/// c.FuelType runs each element's lazy lookup.
		/// </summary>
		public static CaseFuel GetFuel(IList<CaseFuel> theCollection, string lookingFor)
		{
			foreach (CaseFuel c in theCollection)
			{
				if (string.Equals(lookingFor, c.FuelType.Name, StringComparison.InvariantCultureIgnoreCase))
		            return c;
		    }
            
			return null;
        }
		
		public CaseFuel DeepCopy(BEoptCase aCase)
		{
			// The shallow clone shares every field with the original, including the cached _case
			// and _fuelType, until Case is set to aCase, which also updates CaseID.
			var copy = (CaseFuel)this.MemberwiseClone();
			copy.FlagAsNew();
			copy.Case = aCase;
			
			// The check is needed because the FuelType setter reads value.ID.
			if (this.FuelType != null)
				copy.FuelType = this.FuelType;
			
			copy.FlagAsNew();
			return copy;
		}
		
		public void Save()
		{
			// Floats are formatted with the invariant culture, so a SourceToSiteRatio of 3.15 is
			// stored as "3.15" even under a comma-decimal locale. Booleans become "1" or "0" and
			// enums their integer values.
			List<Tuple<String, String>> fs = new List<Tuple<string, string>>()
			{
				Tuple.Create("CaseID",this.CaseID.ToString()),
				Tuple.Create("FuelTypeID", this.FuelTypeID.ToString()),
				Tuple.Create("MarginalRateTypeID", ((int)_marginalRateType).ToString()),
				Tuple.Create("SellbackRateTypeID", ((int)_sellbackRateType).ToString()),
				Tuple.Create("SourceToSiteRatio", _sourceToSiteRatio.ToString(System.Globalization.CultureInfo.InvariantCulture)),
				Tuple.Create("CO2eType", ((int)_co2eType).ToString()),
				Tuple.Create("CO2eFactor", _co2eFactor.ToString(System.Globalization.CultureInfo.InvariantCulture)),
				Tuple.Create("CO2eFile", this._co2eFile),
				Tuple.Create("BtuPerGalConversionFactor", this.BTUPerGalConversionFactor),
				Tuple.Create("AvgRate", _avgRate.ToString(System.Globalization.CultureInfo.InvariantCulture)),
				Tuple.Create("MarginalRate", _marginalRate.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create("HasFixedCharge", (this.HasFixedCharge == true) ? "1" : "0"),
                Tuple.Create("MonthlyFixedCharge", _monthlyFixedCharge.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create("HasSellbackRate", (this.HasSellbackRate == true) ? "1" : "0"),
                Tuple.Create("SellbackRate", _sellbackRate.ToString(System.Globalization.CultureInfo.InvariantCulture)),
				Tuple.Create("RealEscalationRate", _realEscalationRate.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create("OpenEIfilename", this._openEIfilename),
                Tuple.Create("CustomRateFilename", this._customRateFilename),
                Tuple.Create("PVProductionType", ((int)_pVProductionType).ToString()),
                Tuple.Create("FeedInTariffHourlyValue", _feedInTariffHourlyValue.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create("FeedInTariffEscalationRate", _feedInTariffEscalationRate.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create("PVGridConnectionFee", _pvConnectionFee.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create("PVGridConnectionFeePerkW", _pvConnectionFeePerkW.ToString(System.Globalization.CultureInfo.InvariantCulture))
			};
			
			Save(fs);
		}
		#endregion

	}
}
