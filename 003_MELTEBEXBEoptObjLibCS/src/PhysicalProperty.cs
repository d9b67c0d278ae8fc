/*
 * Holds one option's physical property as a string value and saves it as an option GUID, a
 * property type ID and that value. The parent Option and the defining PhysicalPropertyType are
 * looked up lazily from the project's categories and then cached, and the type is reached through
 * the option's category. Setting Value refuses locked options, marks this property and its option
 * dirty, checks the new text against the type's data type, possible values and bounds, and stores
 * any message in PropertyValidationErrors for IsPropertyValueValid. DeepCopy either keeps the ID
 * and state or produces a new, unsaved record.
 */
using MELTEBEX.BEopt.BEoptCommon;
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Linq;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class PhysicalProperty : DBLibraryIsolatedObject
    {
        #region Constructors
        private const string _tableName = "PhysicalProperty";
        private string _value;
        private Guid _optionId;
        private Option _option;
        private PhysicalPropertyType _type;

        public int PhysicalPropertyTypeId { get; private set; }

        public string PropertyValidationErrors { get; private set; }

        /// <summary>
        /// When opt is passed, it is cached as the parent so the Option getter skips the
        /// project-wide search.
        /// </summary>
        public PhysicalProperty(Guid id, string value, int type, Guid optionID, bool isInLibrary, bool isInProject, Option opt=null) : 
            base(id, isInLibrary, isInProject, _tableName)
        {
            PhysicalPropertyTypeId = type;
            _optionId = optionID;
            _value = value;

            if (opt != null)
                _option = opt;
        }

        public override string ToString()
        {
            return string.Format("(PhysicalProperty, Type: {0}, Option: {1}, Value: {2})",
                PhysicalPropertyType == null ? "Null" : PhysicalPropertyType.ToString(),
                Option == null ? "Null" : Option.ToString(),
                Value);
        }
        #endregion

        #region Properties
        public string Value
        {
            get { return _value; }
            set 
            {
                // An unchanged value returns at once, so it skips the lock check, the dirty flags
                // and revalidation.
                if (value == _value)
                    return;

                // The lock check runs before anything is assigned, so a rejected edit leaves the
                // old value in place.
                if (Option != null && Option.UsedInCaseWithOutput)
                    throw new Exception(BEoptProject.OptionLockedMsg);

                // The value is stored even when the property type is not editable, but only
                // editable types mark it dirty, flag the option and revalidate.
                if (IsEditable)
                    IsDirty = true;
                _value = value;
                if (IsEditable)
                {
                    //This is setting the rule changed flag.
                    //It's a hack to prevent us from having to rerun the rules engine every time they select an Option.
                    Option.IsRuleDirty = true;
                    Option.IsDirty = true;

                    // Errors are cleared on every editable assignment, so only the latest value's
                    // problems remain.
                    PropertyValidationErrors = string.Empty;
                    bool isValid = false;
                    // Only exact upper-case "FLOAT" and "BIGINT" get numeric checks and only
                    // "VARCHAR" and "VARCHAR(5)" get list checks; any other data type, such as a
                    // schedule string, leaves the errors empty.
                    if ((PhysicalPropertyType.DataType == "FLOAT") || (PhysicalPropertyType.DataType == "BIGINT"))
                    {
                        float val;
                        // Text that does not parse as a number is accepted only if the type lists
                        // it among PossibleValues.
                        if (!float.TryParse(_value, out val))
                        {
                            if (!(PhysicalPropertyType.PossibleValues.Contains(_value)))
                            {
                                isValid = true;
                            }
                        }
                        else
                        {
                            // The bounds are tried in order and the first one that fails sets the
                            // flag; for example, with MinInclude 0 the value -1 fails, and with
                            // MinExclude 0 the value 0 fails.
                            if (PhysicalPropertyType.MinInclude != null && val < (float)PhysicalPropertyType.MinInclude)
                            {
                                isValid = true;
                            }
                            else if (PhysicalPropertyType.MinExclude != null && val <= (float)PhysicalPropertyType.MinExclude)
                            {
                                isValid = true;
                            }
                            else if (PhysicalPropertyType.MaxInclude != null && val > (float)PhysicalPropertyType.MaxInclude)
                            {
                                isValid = true;
                            }
                            else if (PhysicalPropertyType.MaxExclude != null && val >= (float)PhysicalPropertyType.MaxExclude)
                            {
                                isValid = true;
                            }
                        }
                    }
                    else if ((PhysicalPropertyType.DataType == "VARCHAR") || (PhysicalPropertyType.DataType == "VARCHAR(5)"))
                    {
                        if (!PhysicalPropertyType.PossibleValues.Contains(_value))
                        {
                            isValid = true;
                        }
                    }
                    // A message is built only when the type's Definition contains the restriction
                    // prefix, so a flagged value on a type without that prefix still counts as
                    // valid.
                    if (isValid == true && PhysicalPropertyType.Definition.Contains(BEoptCommon.Properties.Resources.ValueRestrictionPrefix))
                    {
                        PropertyValidationErrors += "Property '" + PhysicalPropertyType.Name + "' has an invalid value of '" + _value + "'.";
                        // The appended text runs from the prefix to the end of Definition, with
                        // literal "\n" sequences removed.
                        PropertyValidationErrors += Environment.NewLine + Environment.NewLine + PhysicalPropertyType.Definition.Substring(PhysicalPropertyType.Definition.IndexOf(BEoptCommon.Properties.Resources.ValueRestrictionPrefix)).Replace("\\n", "");
                        PropertyValidationErrors += Environment.NewLine + Environment.NewLine;
                    }
                }
            }
        }

        /// <summary>
        /// True when no message was ever built, including before any value has been set.
        /// </summary>
        public bool IsPropertyValueValid { get { return string.IsNullOrEmpty(PropertyValidationErrors); } } 

        public bool IsEditable { get { return Option.OptionType.PhysicalPropertyTypeIsEditable[PhysicalPropertyTypeId]; } }

        public Guid OptionId
        {
            get { return _optionId; }
            internal set
            {
                IsDirty = true;
                _optionId = value;
            }
        }
        /// <summary>
        /// <see cref="Option"/> parent to this <see cref="PhysicalProperty"/>
        /// </summary>
        public Option Option
        {
            get
            {
                // The search covers all options in all categories by OptionId and is cached;
                // NullOutOption clears the cache so the next access searches again.
                if (_option == null)
                    _option = BEoptProject.AllCategories.SelectMany(c => c.Options,
                        (c, o) => new { c, o }).Where(a => a.o.ID == OptionId).Select(a => a.o).FirstOrDefault();
                return _option;
            }
        }

        /// <summary>
        /// <see cref="PhysicalPropertyType"/> defining type. <br/>
        /// This defines details of what the physical property represents (display name, range of values, etc.)
        /// </summary>
        public PhysicalPropertyType PhysicalPropertyType
        {
            get
            {
                // Depends on Option being resolvable, since the type is looked up in the option's
                // category by PhysicalPropertyTypeId.
                if (_type == null)
                    _type = Option.Category.PhysicalPropertyTypes.Where(p => p.PropertyTypeId == PhysicalPropertyTypeId).FirstOrDefault();
                return _type;
            }
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Perform a deep copy of the <see cref="PhysicalProperty"/>
        /// </summary>
        /// <param name="newOptionID">Guid of <see cref="Option"/> to insert the deep-copied property into</param>
        /// <param name="ExactCopy">Whether it is an exact copy or not; base.ID will be reassigned if it is not
        /// an exact copy</param>
        /// <param name="newOption"><see cref="Option"/> to insert the deep-copied property into</param>
        /// <returns>Deep-copied <see cref="PhysicalProperty"/></returns>
        public PhysicalProperty DeepCopy(Guid newOptionID, bool ExactCopy = false, Option newOption=null)
        {
            // A non-exact copy gets Guid.Empty as its ID and is marked new; an exact copy keeps
            // the ID, IsNew and IsDirty.
            PhysicalProperty newProp = new PhysicalProperty(
                ExactCopy ? ID : Guid.Empty,
                Value,
                PhysicalPropertyTypeId,
                newOption==null ? newOptionID : newOption.ID, //If newOption is provided, override the newOptionID (if it was provided)
                IsInLibrary,
                IsInProject,
                newOption)
            {
                IsNew = !ExactCopy || IsNew,
                SaveToLibrary = SaveToLibrary,
                SaveToProject = SaveToProject
            };
            if (ExactCopy)
                newProp.IsDirty = IsDirty;
            return newProp;
        }

        public void Save()
        {
            // IsDeleted is read before base.Save, so whether the property leaves its option's
            // Properties list follows the state at the start of the save.
            bool wasDeleted = IsDeleted;

            base.Save(new List<Tuple<string, string>>()
            {
                Tuple.Create("OptionGUID", OptionId.ToString()),
                Tuple.Create("PhysicalPropertyTypeID", PhysicalPropertyTypeId.ToString()),
                Tuple.Create("PhysicalPropertyValue", Value.ToString())
            }, ID);

            // After a deletion is saved, the property is removed from its parent option's
            // Properties list.
            if (wasDeleted)
                Option.Properties.Remove(this);
        }

        public void NullOutOption()
        {
            _option = null;
        }
        #endregion
    }
}
