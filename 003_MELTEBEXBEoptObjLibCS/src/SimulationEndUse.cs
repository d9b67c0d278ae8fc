/*
 * Holds one simulation's annual site, source and CO2e values for one end use, saved as a row of a
 * diff table. Values set through the EndUse constructor or the setters are rounded to two
 * decimals, and each setter marks the object dirty. SiteNonMBtuAnnualValue converts the site value
 * out of MBtu using the end use's fuel type. Save skips rows that match the reference simulation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using System.Data.SQLite;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class SimulationEndUse : DBProjectOutputObject
    {
        private const string _tableName = "BEoptSimulationEndUseDiff";
        private readonly int _endUseID;
        private EndUse _endUse;
        private float _annualValue;
        private float _annualSourceValue;
        private float _annualCO2eValue;

        /// <summary>
        /// Used for stored rows; unlike the other constructor, it keeps the three values exactly as
        /// given.
        /// </summary>
        public SimulationEndUse(int id, int aEndUseID, float aAnnualValue, float aAnnualSourceValue, float aAnnualCO2eValue)
            : base(id, _tableName, false)
        {
            _endUseID = aEndUseID;
            _annualValue = aAnnualValue;
            _annualSourceValue = aAnnualSourceValue;
            _annualCO2eValue = aAnnualCO2eValue;
        }

        /// <summary>
        /// Used for new results. Each value is rounded to two decimals, e.g. 3.14159 becomes 3.14,
        /// so later comparisons with rounded reference values can match.
        /// </summary>
        public SimulationEndUse(EndUse aEndUse, float aAnnualValue, float aAnnualSourceValue, float aAnnualCO2eValue)
            : base(0, _tableName, false)
        {
            _endUseID = aEndUse.ID;
            _endUse = aEndUse;
            _annualValue = (float)Math.Round(aAnnualValue,2);
            _annualSourceValue = (float)Math.Round(aAnnualSourceValue,2);
            _annualCO2eValue = (float)Math.Round(aAnnualCO2eValue,2);
        }

        public float AnnualValue
        {
            get { return _annualValue; }
            set
            {
                _annualValue = (float)Math.Round(value,2);
                IsDirty = true;
            }
        }
        public float AnnualSourceValue
        {
            get { return _annualSourceValue; }
            set
            {
                _annualSourceValue = (float)Math.Round(value,2);
                IsDirty = true;
            }
        }
        public float AnnualCO2eValue
        {
            get { return _annualCO2eValue; }
            set
            {
                _annualCO2eValue = (float)Math.Round(value,2);
                IsDirty = true;
            }
        }
        /// <summary>
        /// The end use is looked up by ID in BEoptProject.EndUses on first use. It is null if none
        /// matches, and the lookup is repeated on the next access.
        /// </summary>
        public EndUse EndUse
        {
            get
            {
                if (_endUse == null)
                {
                    _endUse = BEoptProject.EndUses.Where(e => e.ID == _endUseID).FirstOrDefault();
                }
                return _endUse;
            }
        }
        /// <summary>
        /// Throws for end uses that are not site energy. The fuel type's conversion factor is
        /// stored as text; if parsing fails, float.TryParse leaves 0, and that 0 is passed to the
        /// conversion.
        /// </summary>
        public float SiteNonMBtuAnnualValue()
        {
            if (!EndUse.IsSiteEnergy)
                throw new Exception("Cannot convert non-energy value to non-MBtu site energy.");
            float Buperunit;
            float.TryParse(EndUse.FuelType.DefaultBTUPerGalConversionFactor, out Buperunit);
            return UnitConversion.GetSiteEnergyNonMBtuFromMBtu(EndUse.FuelType.FuelSiteUnits, Buperunit, AnnualValue);
        }
        /// <summary>
        /// A non-reference simulation writes a row only if at least one of the three values differs
        /// exactly from the reference simulation's value. The reference simulation's own rows are
        /// always saved, with invariant-culture numbers.
        /// </summary>
        public void Save(int SimID, Simulation RefSim)
        {
            if (SimID != RefSim.ID &&
                this._annualValue == RefSim.GetEndUseAnnualValue(this._endUseID) &&
                this._annualSourceValue == RefSim.GetEndUseAnnualSourceValue(this._endUseID) &&
                this._annualCO2eValue == RefSim.GetEndUseAnnualCO2eValue(this._endUseID))
            {
                ResetState();
            }
            else
            {
            base.Save(new List<Tuple<string, string>>
                  {      
                      Tuple.Create("SimulationID", SimID.ToString()),
                      Tuple.Create("EndUseID", _endUseID.ToString()),
                      Tuple.Create("AnnualValue", AnnualValue.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                      Tuple.Create("AnnualSourceValue", AnnualSourceValue.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                      Tuple.Create("AnnualCO2eValue", AnnualCO2eValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
                  });
            }
        }
    }
}
