/*
 * Holds one simulation's cost multiplier for a category and display unit, saved as a row of a diff
 * table. Setting Value or DisplayUnits marks the object dirty. Save writes a row only for the
 * reference simulation, or when the value differs from the reference simulation's value for the
 * same category and units.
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
    public class SimulationCostMultiplier : DBProjectOutputObject
    {
        private const string _tableName = "BEoptSimulationCostMultiplierDiff";
        private readonly int _categoryID;
        private Category _category;
        private string _displayUnits;
        private float _value;

        /// <summary>
        /// Used for rows already stored. Only the category ID is known, and the Category property
        /// resolves it on first access.
        /// </summary>
        public SimulationCostMultiplier(int id, int aCategoryID, string displayUnits, float aValue)
            : base(id, _tableName, false)
        {
            _categoryID = aCategoryID;
            _displayUnits = displayUnits;
            _value = aValue;
        }

        /// <summary>
        /// Used for new multipliers: ID 0, with the category object known up front.
        /// </summary>
        public SimulationCostMultiplier(Category aCategory, string displayUnits, float aValue)
            : base(0, _tableName, false)
        {
            _categoryID = aCategory.ID;
            _category = aCategory;
            _displayUnits = displayUnits;
            _value = aValue;
        }

        public float Value
        {
            get { return _value; }
            set
            {
                _value = value;
                IsDirty = true;
            }
        }
        public string DisplayUnits
        {
            get { return _displayUnits; }
            set
            {
                _displayUnits = value;
                IsDirty = true;
            }
        }
        /// <summary>
        /// Looks the category up by ID in AllCategories on first use. If none matches, the result
        /// is null and the lookup is repeated on the next access.
        /// </summary>
        public Category Category
        {
            get
            {
                if (_category == null)
                {
                    _category = BEoptProject.AllCategories.Where(c => c.ID == _categoryID).FirstOrDefault();
                }
                return _category;
            }
        }
        /// <summary>
        /// The comparison is exact float equality. For a non-reference simulation, an equal value
        /// only resets state and stores nothing. The value is written with the invariant culture,
        /// so the decimal separator is a period in every locale.
        /// </summary>
        public void Save(int SimID, Simulation RefSim)
        {
            if (SimID != RefSim.ID && _value == RefSim.GetCostMultiplierForEconPropType(_categoryID, _displayUnits))
            {
                ResetState();
            }
            else
            {
            base.Save(new List<Tuple<string, string>>
                  {
                      Tuple.Create("SimulationID", SimID.ToString()),
                      Tuple.Create("CategoryID", _categoryID.ToString()),
                      Tuple.Create("DisplayUnits", _displayUnits.ToString()),
                      Tuple.Create("SimulationCostMultiplierValue", _value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                  });
            }
        }
    }
}
