/*
 * Holds one simulation's avoided cost for a fuel type and year, and persists it as a row that
 * differs from a reference simulation. An instance is built either from a stored row or from
 * freshly computed output, which is rounded to two decimals. The fuel type is resolved lazily from
 * BEoptProject.FuelTypes by ID and cached. Save compares against the reference simulation before
 * deciding whether to write.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class SimulationAvoidedCost : DBProjectOutputObject
    {
        #region Private Constants
        private const string _tableName = "BEoptSimulationAvoidedCostDiff";
        #endregion

        #region Private Variables
        private int _fuelTypeID;
        private FuelType _fuelType; //cached object
        private int _year;
        private float _value;
        #endregion

        #region Constructors
        //for project load
        public SimulationAvoidedCost(int id, int simID, int aFuelTypeID, int aYear, float aValue) :
            base(id, _tableName, false)
        {
            _fuelTypeID = aFuelTypeID;
            _year = aYear;
            // A loaded value is kept exactly as read, with no rounding.
            _value = aValue;
        }

        //for outputs
        public SimulationAvoidedCost(Simulation sim, FuelType aFuelType, int aYear, float aValue) :
            base(0, _tableName, false)//hard-coded to 0; not used
        {
            _fuelTypeID = aFuelType.ID;
            _fuelType = aFuelType;
            _year = aYear;
            // Rounding to two decimals, e.g. 3.14159 to 3.14, lets Save's equality test against
            // the reference ignore tiny float differences.
            _value = (float)Math.Round(aValue, 2);
        }
        #endregion

        #region Public ReadWrite Properties
        public float Value
        {
            get { return _value; }
            set
            {
                // The setter rounds the same way as the output constructor and marks the object
                // dirty so it is written on the next save.
                _value = (float)Math.Round(value, 2);
                IsDirty = true;
            }
        }
        public int Year
        {
            get { return _year; }
            set
            {
                _year = value;
                IsDirty = true;
            }
        }
        #endregion

        #region Public ReadOnly Properties
        /// <summary>
        /// Looks the fuel type up once and caches it; if no fuel type has this ID, the result is
        /// null and the lookup is repeated on each read.
        /// </summary>
        public FuelType FuelType { get { if (_fuelType == null) _fuelType = BEoptProject.FuelTypes.Where(f => f.ID == _fuelTypeID).FirstOrDefault();  return _fuelType; } }
        #endregion
        
        #region Public Methods
        public void Save(int SimID, Simulation RefSim)
        {
            // A non-reference simulation whose value equals the reference's value for this fuel
            // and year writes nothing and only resets its state. The reference simulation itself,
            // where SimID equals RefSim.ID, is always written.
            if (SimID != RefSim.ID && Value == RefSim.GetAvoidedCost(_fuelTypeID,Year))
            {
                //No difference, so don't save
                ResetState();
            }
            else
            {
                // Values are written with the invariant culture so the decimal separator is a
                // period in every locale.
                base.Save(new List<Tuple<string, string>> { 
                    Tuple.Create("SimulationID", SimID.ToString()),
                    Tuple.Create("FuelTypeID", _fuelTypeID.ToString()),
                    Tuple.Create("Year", Year.ToString()),
                    Tuple.Create("SimulationAvoidedCostValue", Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                });
            }
        }
        #endregion
    }
}
