/*
 * Defines three data classes. CategoryDisplayValue and OptionSimEngineFilter each keep an ID from
 * their constructor. On first access they look up the matching Category or PhysicalPropertyType in
 * BEoptProject.AllCategories and cache it; a setter can also supply that object directly.
 * EconomicDataset tracks a name, marking itself dirty on edits. It saves through the
 * DBLibrarySharedObject base with a name parameter, and drops itself from
 * BEoptProject.EconomicDatasets when it was marked deleted before saving.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using MELTEBEX.BEopt;
    using MELTEBEX.BEopt.BEoptCommon;
    using static MELTEBEX.BEopt.SimMgrNS.SimEngine;

    public class CategoryDisplayValue
    {
        /// <summary>
        /// Cache for the category property; stays null until the first successful lookup or an
        /// explicit set.
        /// </summary>
        private Category _category;
        #region Properties

        public int DisplayValueId { get; set; }

        public string Name { get; set; }
        public string Units { get; set; }
        public string Definition { get; set; }
        public string AutoCalcPythonFunctionName { get; set; }
        /// <summary>
        /// Settable only through the constructor, so the lazily resolved category follows the ID
        /// given at creation unless replaced through the category setter.
        /// </summary>
        public int CategoryId { get; private set; }

        public string DesignType { get; set; }
        public bool IsMultiOption { get; set; }

        public CategoryDisplayValue(int id, int catId, string name, string units, string definition, string autoCalcPythonFunctionName, string designType, bool isMultiOption)
        {
            DisplayValueId = id;
            CategoryId = catId;
            Name = name;
            Units = units;
            Definition = definition;
            AutoCalcPythonFunctionName = autoCalcPythonFunctionName;
            DesignType = designType;
            IsMultiOption = isMultiOption;
        }

        public override string ToString()
        {
            return string.Format("({0}, Units: {1})", Name, Units);
        }

        public Category category
        {
            get
            {
                if (_category == null)
                {
                    // Takes the first category whose ID equals CategoryId. If none matches, null
                    // is returned and, because the cache is still null, the scan runs again on the
                    // next get.
                    _category = BEoptProject.AllCategories.Where(c => c.ID == CategoryId).FirstOrDefault();
                }
                return _category;
            }
            set { _category = value; }
        }

        #endregion
    }
    public class OptionSimEngineFilter
    {
        /// <summary>
        /// Cache for PropType, filled on first access or by the setter.
        /// </summary>
        private PhysicalPropertyType _propType;

        #region Properties

        public int Id { get; set; }

        public SimEngineType SimEngine { get; set; }
        public int PropTypeID { get; set; }

        public string FilterWhenValueEquals { get; set; }
        public string FilterWhenValueNotEquals { get; set; }
        public string FilterWhenValueLess { get; set; }
        public string FilterWhenValueLessOrEquals { get; set; }
        public string FilterWhenValueGreater { get; set; }
        public string FilterWhenValueGreaterOrEquals { get; set; }

        public OptionSimEngineFilter(int id, int propTypeId, string filterWhenValueEquals, string filterWhenValueNotEquals, string filterWhenValueLess,
            string filterWhenValueLessOrEquals, string filterWhenValueGreater, string filterWhenValueGreaterOrEquals, SimEngineType simEngine)
        {
            Id = id;
            PropTypeID = propTypeId;
            FilterWhenValueEquals = filterWhenValueEquals;
            FilterWhenValueNotEquals = filterWhenValueNotEquals;
            FilterWhenValueLess = filterWhenValueLess;
            FilterWhenValueLessOrEquals = filterWhenValueLessOrEquals;
            FilterWhenValueGreater = filterWhenValueGreater;
            FilterWhenValueGreaterOrEquals = filterWhenValueGreaterOrEquals;
            SimEngine = simEngine;
        }

        public override string ToString()
        {
            // Reading PropType here can trigger the project-wide lookup, so printing a filter may
            // scan all categories.
            return string.Format("(SimEngine: {0}, PropType: {1})", this.SimEngine, this.PropType);
        }

        public PhysicalPropertyType PropType
        {
            get
            {
                if (_propType == null)
                {
                    // Pairs each category with each of its PhysicalPropertyTypes, then takes the
                    // first type whose PropertyTypeId equals PropTypeID. For example, with
                    // PropTypeID 7, it returns the first type with ID 7 found in any category. If
                    // no type matches, the result is null and the lookup repeats on the next
                    // access.
                    _propType = BEoptProject.AllCategories.SelectMany(c => c.PhysicalPropertyTypes, (c, t) => new { c, t })
                        .Where(a => a.t.PropertyTypeId == PropTypeID).Select(a => a.t).FirstOrDefault();
                }
                return _propType;
            }
            set { _propType = value; }
        }

        #endregion
    }
    public class EconomicDataset : DBLibrarySharedObject
    {
        #region Private Constants

        /// <summary>
        /// Table name passed to the base constructor, so every dataset is stored in the same table.
        /// </summary>
        private const string _tableName = "EconomicDataset";

        #endregion

        #region Private Fields

        private string _name;

        #endregion

        #region Properties

        /// <summary>
        /// This property indicates if the economic dataset is user-defined,
        /// which can be added, removed, or edited by the user.
        /// </summary>
        public bool IsUserDefined { get; private set; }

        #endregion

        #region Constructors

        /// <summary>
        /// EconomicDataset constructor
        /// </summary>
        /// <param name="economicDatasetId"></param>
        /// <param name="name"></param>
        /// <param name="isUserDefined"></param>
        public EconomicDataset(Guid economicDatasetId, string name, bool isUserDefined)
            : base(economicDatasetId, _tableName)
        {
            this._name = name;
            this.IsUserDefined = isUserDefined;
        }

        #endregion

        #region Methods

        public override string ToString()
        {
            return "(" + Name + ")";
        }

        #endregion

        #region Accessors

        public string Name
        {
            get { return this._name; }
            set
            {
                // Editing a record that is new or already deleted leaves the dirty flag unchanged;
                // only existing live records are flagged.
                if (!(this.IsNew || this.IsDeleted))
                {
                    base.IsDirty = true;
                }
                this._name = value;
            }
        }
        #endregion
        #region Public Functions

        public void Save()
        {
            // The deleted flag is captured before the base Save runs, and this captured value
            // decides whether the dataset is removed from the project list afterwards.
            var priorDeletedState = this.IsDeleted;

            // The name is the only column value sent; it pairs the column name with the current
            // name.
            var parameters = new System.Collections.Generic.List<Tuple<String, String>>
            {
                Tuple.Create("EconomicDatasetName", this._name)
            };

            Save(parameters);
            if (priorDeletedState)
            {
                // Removes the instance from the project-wide list so deleted datasets no longer
                // appear there after saving.
                BEoptProject.EconomicDatasets.Remove(this);
            }
        }
        #endregion region Public Functions
    }
}
