/*
 * Holds one simulation's monthly use of a fuel type, flagged as consumption or not, plus an annual
 * TDV value, and persists it as a row against a reference simulation. A loaded row supplies all
 * twelve months directly. An instance built from output starts with all months at zero until
 * MonthlyValues is assigned, and that setter rounds each month to a whole number. AnnualValue is
 * not stored but summed from the months on each read. The fuel type is looked up lazily by ID from
 * BEoptProject.FuelTypes and cached.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class SimulationFuelUse : DBProjectOutputObject
    {
        #region Private Constants
        private const string _tableName = "BEoptSimulationFuelUseDiff";
        #endregion

        #region Private Variables
        private int _fuelTypeID;
        private FuelType _fuelType; //cached object
        private bool _isConsumption;
        private float _annualTDVValue;
        /// <summary>
        /// Index 0 holds month 1 and index 11 holds month 12; all entries default to zero.
        /// </summary>
        private float[] _monthlyValues = new float[12];
        #endregion
        
        #region Constructors
        //for project load
        public SimulationFuelUse(int id, int simID, int aFuelTypeID, bool aIsConsumption, float monthvalue1, float monthvalue2, float monthvalue3, float monthvalue4, float monthvalue5, float monthvalue6, float monthvalue7, float monthvalue8, float monthvalue9, float monthvalue10, float monthvalue11, float monthvalue12, float annualTDVValue) :
            base(id, _tableName, false)
        {
            _fuelTypeID = aFuelTypeID;
            _isConsumption = aIsConsumption;
            // Loaded months map in order, monthvalue1 to index 0 through monthvalue12 to index 11,
            // and are kept without rounding.
            _monthlyValues[0] = monthvalue1;
            _monthlyValues[1] = monthvalue2;
            _monthlyValues[2] = monthvalue3;
            _monthlyValues[3] = monthvalue4;
            _monthlyValues[4] = monthvalue5;
            _monthlyValues[5] = monthvalue6;
            _monthlyValues[6] = monthvalue7;
            _monthlyValues[7] = monthvalue8;
            _monthlyValues[8] = monthvalue9;
            _monthlyValues[9] = monthvalue10;
            _monthlyValues[10] = monthvalue11;
            _monthlyValues[11] = monthvalue12;
            _annualTDVValue = annualTDVValue;
        }

        //for outputs
        public SimulationFuelUse(Simulation sim, FuelType aFuelType, bool aIsConsumption, float annualTDVValue) :
            base(0, _tableName, false)//hard-coded to 0; not used
        {
            // Months stay at zero here until MonthlyValues is assigned.
            _fuelTypeID = aFuelType.ID;
            _fuelType = aFuelType;
            _isConsumption = aIsConsumption;
            _annualTDVValue = annualTDVValue;
        }
        #endregion
  
        #region Public Read-Write Properties
        public bool IsConsumption
        {
            get { return _isConsumption; }
            set
            {
                _isConsumption = value;
                IsDirty = true;
            }
        }
        public float[] MonthlyValues
        {
            // The getter hands out the internal array itself, so element edits made through it
            // change this object without setting IsDirty.
            get { return (float[])_monthlyValues; }
            set
            {
                // The caller's array is kept, not copied, and is rounded in place, so the caller
                // sees the rounded values too. Math.Round uses its default to-even rule, e.g. 2.5
                // becomes 2 and 3.5 becomes 4. Save reads indices 0 to 11, so the array needs at
                // least twelve entries.
                _monthlyValues = (float[])value;
                for (int i = 0; i < _monthlyValues.Count(); i++)
                    _monthlyValues[i] = (float)Math.Round(_monthlyValues[i]);
                IsDirty = true;
            }
        }
        /// <summary>
        /// Computed on every read, e.g. twelve months of 100 give 1200.
        /// </summary>
        public float AnnualValue { get { return _monthlyValues.Sum(); } }
        public float AnnualTDVValue
        {
            get { return _annualTDVValue; }
            set 
            {
                _annualTDVValue = value;
                IsDirty = true;
            }
        }
        #endregion

        #region Public Read-Only Properties
        /// <summary>
        /// Resolves the fuel type once and caches it; if no fuel type has this ID, the result is
        /// null and the lookup is repeated on each read.
        /// </summary>
        public FuelType FuelType { get { if (_fuelType == null) _fuelType = BEoptProject.FuelTypes.Where(f => f.ID == _fuelTypeID).FirstOrDefault(); return _fuelType; } }
        #endregion

        #region Public Methods
        public void Save(int SimID, Simulation RefSim)
        {
            // The reference simulation's own row, where SimID equals RefSim.ID, always takes the
            // else branch and is written.
            if (SimID != RefSim.ID && CommonMethods.ArraysEqual(MonthlyValues,RefSim.GetMonthlyFuelValues(_fuelTypeID,IsConsumption)) && _annualTDVValue != AnnualTDVValue)
            {
                //No difference, so don't save
                ResetState();
            }
            else
            {
                // IsConsumption is stored as the text 1 or 0. Every number is written with the
                // invariant culture so the decimal separator is a period regardless of locale.
                base.Save(new List<Tuple<string, string>> { 
                    Tuple.Create("SimulationID", SimID.ToString()),
                    Tuple.Create("FuelTypeID", _fuelTypeID.ToString()),
                    Tuple.Create("IsConsumption", IsConsumption ? "1" : "0"),
                    Tuple.Create("AnnualTDVValue", AnnualTDVValue.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                    Tuple.Create("MonthValue1", MonthlyValues[0].ToString(System.Globalization.CultureInfo.InvariantCulture)),
                    Tuple.Create("MonthValue2", MonthlyValues[1].ToString(System.Globalization.CultureInfo.InvariantCulture)),
                    Tuple.Create("MonthValue3", MonthlyValues[2].ToString(System.Globalization.CultureInfo.InvariantCulture)),
                    Tuple.Create("MonthValue4", MonthlyValues[3].ToString(System.Globalization.CultureInfo.InvariantCulture)),
                    Tuple.Create("MonthValue5", MonthlyValues[4].ToString(System.Globalization.CultureInfo.InvariantCulture)),
                    Tuple.Create("MonthValue6", MonthlyValues[5].ToString(System.Globalization.CultureInfo.InvariantCulture)),
                    Tuple.Create("MonthValue7", MonthlyValues[6].ToString(System.Globalization.CultureInfo.InvariantCulture)),
                    Tuple.Create("MonthValue8", MonthlyValues[7].ToString(System.Globalization.CultureInfo.InvariantCulture)),
                    Tuple.Create("MonthValue9", MonthlyValues[8].ToString(System.Globalization.CultureInfo.InvariantCulture)),
                    Tuple.Create("MonthValue10", MonthlyValues[9].ToString(System.Globalization.CultureInfo.InvariantCulture)),
                    Tuple.Create("MonthValue11", MonthlyValues[10].ToString(System.Globalization.CultureInfo.InvariantCulture)),
                    Tuple.Create("MonthValue12", MonthlyValues[11].ToString(System.Globalization.CultureInfo.InvariantCulture))        
                });
            }
        }
        #endregion
    }
}
