/*
 * Models one selectable option inside a category and keeps its stored state consistent with the
 * measures, economic properties, physical properties and performance levels that depend on it.
 * Setters for the library and project flags call ReRunRules before cascading. That method copies
 * the local library database into a rules database, loads this option and its category's project
 * rows into it, and runs an external script. It then reads back the measures and levels the script
 * produced and reconciles them with the in-memory lists. Save persists the option and its
 * children. When a non-new option has been renamed, Save moves everything that points at it,
 * including design options in the shared BEoptProject cases, from the old GUID to _newId, and
 * switches the option's own ID last.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using System.Data.SQLite;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.ObjLibVB;
using System.IO;

namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// Every mutating setter checks its guard conditions before calling IsDirty or touching base
    /// state, so a thrown exception leaves the object unchanged except where a setter explicitly
    /// resets base.IsDeleted.
    /// </summary>
    public class Option : DBLibraryIsolatedObject
    {
        /// <summary>
        /// Passed to the base constructor as the table name, and the column/value tuples built in
        /// Save name the columns of this table.
        /// </summary>
        private const string _tableName = "Option";
        private int _optionTypeId;
        private int _displayOrder;
        private bool _isNewProjectDefault;
        private string _name;
        /// <summary>
        /// Starts equal to ID. The Name setter replaces it for options that are not new, and Save
        /// compares ID with _newId to decide whether every reference has to be re-keyed before
        /// base.SetNewID runs.
        /// </summary>
        private Guid _newId;  // Used for user-defined objects only...to give them a new ID every time they change.
        private Category _category;
        private OptionType _optionType;
        private readonly bool _runInSimulationtests;
        /// <summary>
        /// Set by the IsNewProjectDefault setter and cleared only after Save writes the row. It
        /// forces that row write even for system options, which otherwise skip it.
        /// </summary>
        private bool _isNewProjectDefaultChanged = false;
        /// <summary>
        /// Same role for DisplayOrder: it makes Save write the row and is reset only after the
        /// write.
        /// </summary>
        private bool _displayOrderChanged = false;
        /// <summary>
        /// Compared with the lowercased XmlName of each property type in PVSizeProperty, so the
        /// match ignores case.
        /// </summary>
        private const string pvSizePropertyTypeName = "pvsizeinkw";

        /// <summary>
        /// Assigned only in the constructor. When true, the Name, IsNewProjectDefault,
        /// SaveToLibrary and SaveToProject setters throw; DisplayOrder stays editable.
        /// </summary>
        public bool IsRequiredByProject { get; private set; }
        /// <summary>
        /// Key used by the lazy Category getter to find the category in BEoptProject.AllCategories.
        /// It must be set before anything reads Category.
        /// </summary>
        public int CategoryId { get; private set; }
        public IList<PhysicalProperty> Properties { get; private set; }
        public IList<EconomicProperty> EconProperties { get; private set; }
        public IList<PerformanceLevel> PerformanceLevels { get; private set; }

        public bool IsUserDefined { get; private set; }  
        public bool SuppressUserDefinedCheck { get; set; } // This prop is to allow deletion of objects
        /// <summary>
        /// True for new options and after changes to the type or save flags. ReRunRules does real
        /// work only while this is true and clears it only after a complete reconciliation.
        /// </summary>
        public bool IsRuleDirty { get; set; }
        public bool IsVisible { get; set; }
        /// <summary>
        /// False for new options, true for loaded ones. ReRunRules sets it false on entry and to
        /// its success result on exit, and the SaveToLibrary and SaveToProject setters cascade to
        /// children only when it is true; otherwise they roll back.
        /// </summary>
        public bool AreMeasuresValid { get; private set; }
        /// <summary>
        /// When true, the constructor does not seed one blank PhysicalProperty per category
        /// property type. DeepCopy relies on this so that only the copied properties end up in the
        /// new option.
        /// </summary>
        public bool SuppressPropertyListPopulation { get; set; }

        /// <summary>
        /// Runs the main constructor first and then assigns the base save flags directly. This
        /// bypasses the Option setters, so no required-option check, rule run or child cascade
        /// happens here.
        /// </summary>
        public Option(Guid optionID, bool isInLibrary, bool isInProject, bool isRequired, bool isUserDefined, int catID, int optType, string name, bool isNewProjDefault, int displayOrder, bool runInSimulationTests, bool suppressPropertyListPopulation, bool saveToLibrary, bool saveToProject)
            :
            this(optionID, isInLibrary, isInProject,  isRequired, isUserDefined,  catID,  optType,  name,  isNewProjDefault,  displayOrder,  runInSimulationTests, suppressPropertyListPopulation)
        {
            base.SaveToLibrary = saveToLibrary;
            base.SaveToProject = saveToProject;
        }

        /// <summary>
        /// Builds an option with empty child lists. The boolean flags decide whether the name is
        /// made unique, whether blank physical properties are created, and whether rules are
        /// considered stale.
        /// </summary>
        public Option(Guid optionID, bool isInLibrary, bool isInProject, bool isRequired, bool isUserDefined, int catID, int optType, string name, bool isNewProjDefault, int displayOrder, bool runInSimulationTests, bool suppressPropertyListPopulation = false)
            :
            base(optionID, isInLibrary, isInProject, _tableName)
        {
            // Need both a regular ID and a secondary ID for user-defined objects, which are given a new ID every time the object state changes (but remains associated with previous state).
            _newId = ID;

            // CategoryId is assigned before the name line because GetNewName reads Category, which
            // resolves lazily from this ID.
            this.CategoryId = catID;
            this.IsRequiredByProject = isRequired;
            this.SuppressPropertyListPopulation = suppressPropertyListPopulation;
            // For a new option the requested name is passed with all sibling names to GetNewName,
            // so it does not collide with an existing option. A loaded option keeps its stored
            // name unchanged.
            this._name = (IsNew ? CommonMethods.GetNewName(name, this.Category.Options.Select(o => o.Name).ToList()) : name);
            this._optionTypeId = optType;
            this._isNewProjectDefault = isNewProjDefault;
            this._runInSimulationtests = runInSimulationTests;
            this.IsVisible = true;

            _displayOrder = displayOrder;

            this.IsUserDefined = isUserDefined;
            this.SuppressUserDefinedCheck = false; // This prop is to allow deletion of objects

            Properties = new List<PhysicalProperty>();
            EconProperties = new List<EconomicProperty>();
            PerformanceLevels = new List<PerformanceLevel>();

            // Loaded options are assumed to have valid measures already. New ones must pass
            // ReRunRules before the save-flag setters will cascade to children.
            this.AreMeasuresValid = !IsNew;

            // Add property objects for each property type
            if (!SuppressPropertyListPopulation && IsNew)
            {
                // Adds one placeholder per property type of the category, with an empty GUID and
                // an empty value. Until every value is filled in,
                // AreAllPhysicalPropertiesPopulated is false and ReRunRules returns without
                // running.
                foreach (PhysicalPropertyType pt in Category.PhysicalPropertyTypes)
                {
                    // Will set the values later as needed
                    Properties.Add(new PhysicalProperty(Guid.Empty, string.Empty, pt.PropertyTypeId, ID, IsInLibrary, IsInProject));
                }
            }

            // New options start rule-dirty so that the first ReRunRules call builds their
            // measures.
            IsRuleDirty = IsNew;
        }

        /// <summary>
        /// Changing the type marks both the row and the rules dirty and refreshes the cached
        /// OptionType.
        /// </summary>
        public int OptionTypeId
        {
            get { return _optionTypeId; }
            set
            {
                // An option selected in any case that already has output cannot change type;
                // OptionLockedMsg is reused as the message.
                if (UsedInCaseWithOutput)
                    throw new Exception(BEoptProject.OptionLockedMsg);

                IsDirty = true;
                _optionTypeId = value;
                // Re-resolves the cached type from the category. It becomes null if the category
                // has no type with this ID.
                _optionType = Category.OptionTypes.Where(ot => ot.OptionTypeId == _optionTypeId).FirstOrDefault();
                IsRuleDirty = true;
            }
        }

        public bool IsNewProjectDefault
        {
            get { return _isNewProjectDefault; }
            set
            {
                if (IsRequiredByProject)
                    throw new Exception("You can't modify options that are required by the project.");

                SuppressUserDefinedCheck = true; // to allow new-project default to be marked as dirty if the option isn't user-defined
                IsDirty = true;
                SuppressUserDefinedCheck = false; // revert to normal condition
                // Unlike the save flags, this change does not rerun rules. The changed flag makes
                // Save write the row on its next call.
                _isNewProjectDefault = value;
                _isNewProjectDefaultChanged = true;
            }
        }
        public bool RunInSimulationTests
        {
            get { return _runInSimulationtests; }
        }
        
        public string Name
        {
            get { return _name; }
            set
            {
                // If IsRequired, can't change anything except displayorder
                if (IsRequiredByProject && SuppressUserDefinedCheck == false)
                    throw new Exception("You can't modify options that are required by the project.");

                // Check for unique names
                if (SuppressUserDefinedCheck == false && this.Category.Options.Where(o => o.Name == value && o.ID != ID).Select(o => o.Name).Count() > 0)
                    throw new Exception("The name '" + value + "' is already used by another option.");

                IsDirty = true;
                _name = value;

                // Each rename of a stored option draws a fresh GUID, so two renames before a Save
                // leave only the last one in _newId; Save then re-keys from ID to that value. New
                // options keep their ID.
                if (!IsNew)
                {
                    this._newId = Guid.NewGuid();
                }
            }
        }
        public string FullName
        {
            get
            {
                // Joins the category name and the option name with " - ". For example, category
                // "Walls" and option "R-13" give "Walls - R-13".
                return Category.Name + " - " + _name;
            }
        }
        /// <summary>
        /// Has no IsRequiredByProject check, so required options can still be reordered. The
        /// changed flag makes Save persist the new order.
        /// </summary>
        public int DisplayOrder
        {
            get { return _displayOrder; }
            set
            {
                SuppressUserDefinedCheck = true; // to allow displayorder to be marked as dirty if the option isn't user-defined
                IsDirty = true;
                SuppressUserDefinedCheck = false; // revert to normal condition
                
                _displayOrder = value;
                _displayOrderChanged = true;
            }
        }
        /// <summary>
        /// Declared without override, so the cascade below runs only when the property is reached
        /// through an Option-typed reference.
        /// </summary>
        public bool IsInLibrary
        {
            get
            {
                return base.IsInLibrary;
            }
            set
            {
                // The base value is stored first so that the measure checks below read the new
                // state.
                base.IsInLibrary = value;
                // Update associated measures
                foreach (Measure m in AssociatedMeasures)
                {
                    // A measure stays in the library only if this option is in it and its other
                    // endpoint is too. When this is the AfterOption and the measure has no
                    // BeforeOption, only this option counts. Every other associated measure is
                    // taken out of the library.
                    if (base.IsInLibrary &&
                        (((m.AfterOption.ID == ID) && ((m.BeforeOption == null) || m.BeforeOption.IsInLibrary))
                        || ((m.BeforeOption.ID == ID) && m.AfterOption.IsInLibrary)))
                    {
                        if (!m.IsInLibrary)
                            m.IsInLibrary = true;
                    }
                    else if (m.IsInLibrary)
                        m.IsInLibrary = false;
                }

                // Update associated econ properties
                foreach (EconomicProperty ep in EconProperties)
                {
                    // Economic and physical properties simply mirror the option's flag. They are
                    // written only when they differ, so properties that are already in sync are
                    // left untouched.
                    if (ep.IsInLibrary != base.IsInLibrary)
                        ep.IsInLibrary = base.IsInLibrary;
                }

                foreach (PhysicalProperty pp in Properties)
                {
                    if (pp.IsInLibrary != base.IsInLibrary)
                        pp.IsInLibrary = base.IsInLibrary;
                }
            }
        }
        public bool IsInProject
        {
            get { return base.IsInProject; }
            set
            {
                // Same cascade as IsInLibrary, applied to the project flag: base first, then
                // measures by the endpoint rule, then both property lists.
                base.IsInProject = value;
                // Update associated measures
                foreach (Measure m in AssociatedMeasures)
                {
                    if (base.IsInProject &&
                        (((m.AfterOption.ID == ID) && ((m.BeforeOption == null) || m.BeforeOption.IsInProject))
                        || ((m.BeforeOption.ID == ID) && m.AfterOption.IsInProject)))
                    {
                        if (!m.IsInProject)
                            m.IsInProject = true;
                    }
                    else if (m.IsInProject)
                        m.IsInProject = false;
                }

                // Update associated econ properties
                foreach (EconomicProperty ep in EconProperties)
                {
                    if (ep.IsInProject != base.IsInProject)
                        ep.IsInProject = base.IsInProject;
                }

                foreach (PhysicalProperty pp in Properties)
                {
                    if (pp.IsInProject != base.IsInProject)
                        pp.IsInProject = base.IsInProject;
                }
            }
        }
        public bool SaveToLibrary
        {
                get
                {
                    return base.SaveToLibrary;
                }
            set
            {
                // Snapshots of the flag and dirty state, used to undo the change if rule rerunning
                // does not validate the measures.
                bool origSaveToLib = base.SaveToLibrary;
                bool origIsDirty = base.IsDirty;

                // If IsRequired, can't change anything except displayorder
                if (IsRequiredByProject)
                    throw new Exception("You can't modify options that are required by the project.");

                IsDirty = true;
                base.SaveToLibrary = value;
                // The change is applied before rules run, so ReRunRules sees the new SaveToLibrary
                // value when it decides whether rule-produced measures qualify for the library.
                this.IsRuleDirty = true;
                this.ReRunRules();

                // Update associated measures
                if (AreMeasuresValid)
                {
                    foreach (Measure m in AssociatedMeasures)
                    {
                        // Uses the same endpoint rule as IsInLibrary, this time applied to the
                        // SaveToLibrary flags of the measure's options.
                        if (base.SaveToLibrary &&
                            (((m.AfterOption.ID == ID) && ((m.BeforeOption == null) || m.BeforeOption.SaveToLibrary))
                            || ((m.BeforeOption.ID == ID) && m.AfterOption.SaveToLibrary)))
                        {
                            if (!m.SaveToLibrary)
                                m.SaveToLibrary = true;
                        }
                        else if (m.SaveToLibrary)
                            m.SaveToLibrary = false;
                    }

                    // Update associated econ properties
                    foreach (EconomicProperty ep in EconProperties)
                    {
                        if (ep.SaveToLibrary != base.SaveToLibrary)
                            ep.SaveToLibrary = base.SaveToLibrary;
                        // Marked dirty even when the flag was already equal, so
                        // HasDirtyEconomicProperties makes the next Save write them.
                        ep.IsDirty = true;
                    }

                    foreach (PhysicalProperty pp in Properties)
                    {
                        if (pp.SaveToLibrary != base.SaveToLibrary)
                            pp.SaveToLibrary = base.SaveToLibrary;
                    }

                    // Performance levels follow the save flag here, although the IsInLibrary and
                    // IsInProject setters do not touch them.
                    foreach (PerformanceLevel pl in PerformanceLevels)
                    {
                        if (pl.SaveToLibrary != base.SaveToLibrary)
                            pl.SaveToLibrary = base.SaveToLibrary;
                    }
                }
                else
                {
                    // The rollback writes back the previous values, so a failed rule run leaves no
                    // visible change apart from the rules database state.
                    IsDirty = origIsDirty;
                    base.SaveToLibrary = origSaveToLib;
                }
            }
        }
        public bool SaveToProject
        {
            get
            {
                return base.SaveToProject;
            }
            set
            {
                bool origSaveToProj = base.SaveToProject;
                bool origIsDirty = base.IsDirty;

                // If IsRequired, can't change anything except displayorder
                if (IsRequiredByProject)
                    throw new Exception("You can't modify options that are required by the project.");

                // Adding to the project is always allowed. Removing is refused while a case with
                // output has this option selected.
                if (UsedInCaseWithOutput && !value)
                    throw new Exception(BEoptProject.OptionLockedMsg);

                this.SuppressUserDefinedCheck = true; // to allow saveToProject to be marked as dirty if the option isn't user-defined
                IsDirty = true;
                this.SuppressUserDefinedCheck = false; // revert to normal condition
                base.SaveToProject = value;
                this.IsRuleDirty = true;
                // As in SaveToLibrary, rules run after the new value is stored. Success decides
                // whether the children follow or the change is undone.
                this.ReRunRules();

                // Update associated measures
                if (AreMeasuresValid)
                {
                    foreach (Measure m in AssociatedMeasures)
                    {
                        if (base.SaveToProject &&
                            (((m.AfterOption.ID == ID) && ((m.BeforeOption == null) || m.BeforeOption.SaveToProject))
                            || ((m.BeforeOption.ID == ID) && m.AfterOption.SaveToProject)))
                        {
                            if (!m.SaveToProject)
                                m.SaveToProject = true;
                        }
                        else if (m.SaveToProject)
                            m.SaveToProject = false;
                    }
                    // Update associated econ properties
                    foreach (EconomicProperty ep in EconProperties)
                    {
                        if (ep.SaveToProject != base.SaveToProject)
                            ep.SaveToProject = base.SaveToProject;
                        ep.IsDirty = true;
                    }

                    foreach (PhysicalProperty pp in Properties)
                    {
                        if (pp.SaveToProject != base.SaveToProject)
                            pp.SaveToProject = base.SaveToProject;
                    }

                    foreach (PerformanceLevel pl in PerformanceLevels)
                    {
                        if (pl.SaveToProject != base.SaveToProject)
                            pl.SaveToProject = base.SaveToProject;
                    }
                }
                else
                {
                    // The dirty state is restored under the suppression flag, matching how it was
                    // set, so the restore is not blocked for system options.
                    SuppressUserDefinedCheck = true; // to allow saveToProject to be marked as dirty if the option isn't user-defined
                    IsDirty = origIsDirty;
                    this.SuppressUserDefinedCheck = false; // revert to normal condition
                    base.SaveToProject = origSaveToProj;
                }
            }
        }

        public bool IsDeleted
        {
            get
            {
                return base.IsDeleted;
            }
            set
            {
                // System options can be deleted only while SuppressUserDefinedCheck is true. On
                // refusal, base.IsDeleted is forced back to false before throwing.
                if (IsUserDefined == false && value && !SuppressUserDefinedCheck)
                {
                    base.IsDeleted = false;
                    throw new Exception("You can't delete an item that came with the system.");
                }

                if (value)
                {
                    // An option referenced as the category's new-construction or retrofit default
                    // cannot be deleted. Setting false skips this check and the lock check below.
                    if (this.Category.NewConstructionDefaultOptionId == this.ID ||
                        this.Category.RetrofitDefaultOptionId == this.ID)
                    {
                        base.IsDeleted = false;
                        throw new Exception("You can't delete an option that is the category default for new construction or retrofits.");
                    }
                }

                if (value && UsedInCaseWithOutput)
                {
                    base.IsDeleted = false;
                    throw new Exception(BEoptProject.OptionLockedMsg);
                }

                base.IsDeleted = value;

                // Update important related objects
                if (IsDeleted)
                {
                    // Associated Measures
                    foreach (Measure m in AssociatedMeasures)
                    {
                        m.IsDeleted = true;
                    }
                    // Associated Econ Properties
                    foreach (EconomicProperty ep in EconProperties)
                    {
                        ep.IsDeleted = true;
                    }
                    // Associated Physical Properties
                    foreach (PhysicalProperty pp in Properties)
                    {
                        pp.IsDeleted = true;
                    }
                }
            }
        }
        public Category Category
        {
            // Resolved on first use from BEoptProject.AllCategories. It stays null when no
            // category has CategoryId, and then Category-dependent members throw.
            get
            {
                // Perform lazy initialization
                if (_category == null)
                    _category = BEoptProject.AllCategories.Where(c => c.ID == CategoryId).FirstOrDefault();
                return _category;
            }
            set { _category = value; }
        }

        public IList<Measure> AssociatedMeasures
        {
            get
            {
                // Builds a new list on each read. It is ordered with measures that have no
                // BeforeOption first (key 0), then those where this option is the after side (1),
                // then those where it is the before side (2).
                return this.Category.Measures.Where(m => m.BeforeOptionId == this.ID || m.AfterOptionId == this.ID).OrderBy(m => (m.BeforeOption == null ? 0 : (m.BeforeOptionId == this.ID ? 2 : 1))).ToList();
            }
        }

        public IList<EconomicProperty> CostEconProperties
        {
            get
            {
                // Filtered on every read, so it reflects later changes to EconProperties and their
                // types.
                return EconProperties.Where(e => e.Type.Type == EconomicType.Cost).ToList();
            }
        }

        public IList<EconomicProperty> LifeEconProperties
        {
            get
            {
                return EconProperties.Where(e => e.Type.Type == EconomicType.Lifetime).ToList();
            }
        }

        public bool UsedInCaseWithOutput
        {
            get
            {
                // True when some case with output owns a design whose design option for this ID is
                // selected. The back-reference checks (design.Case and designOption.Design)
                // exclude objects attached to another parent.
                if (BEoptProject.Cases
                    .Where(c => c.HasOutput)
                    .SelectMany(c => c.Designs, (c, d) => new { c, d })
                    .Where(a => a.d.Case == a.c)
                    .SelectMany(a => a.d.DesignOptions, (a, dopt) => new { a, dopt })
                    .Where(a => a.dopt.Design == a.a.d && a.dopt.Option.ID == this.ID && a.dopt.Selected == true)
                    .Select(a => a.dopt.Option.ID).Count() > 0)
                {
                    return true;
                }
                return false;
            }
        }

        public bool UsedInNewConstructionCaseWithOutput
        {
            get
            {
                // Same search limited to cases whose application type is new construction.
                if (BEoptProject.Cases
                    .Where(c => c.HasOutput && c.ApplicationType == BEoptCase.ApplicationTypeEnum.newConstruction)
                    .SelectMany(c => c.Designs, (c, d) => new { c, d })
                    .Where(a => a.d.Case == a.c)
                    .SelectMany(a => a.d.DesignOptions, (a, dopt) => new { a, dopt })
                    .Where(a => a.dopt.Design == a.a.d && a.dopt.Option.ID == this.ID && a.dopt.Selected == true)
                    .Select(a => a.dopt.Option.ID).Count() > 0)
                {
                    return true;
                }
                return false;
            }
        }

        public bool UsedInExistingDesignWithOutput
        {
            get
            {
                // Limited to retrofit cases and to their designs whose type is Existing.
                if (BEoptProject.Cases
                    .Where(c => c.HasOutput && c.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit)
                    .SelectMany(c => c.Designs, (c, d) => new { c, d })
                    .Where(a => a.d.Case == a.c && a.d.DesignType == BEoptDesign.DesignTypeEnum.Existing)
                    .SelectMany(a => a.d.DesignOptions, (a, dopt) => new { a, dopt })
                    .Where(a => a.dopt.Design == a.a.d && a.dopt.Option.ID == this.ID && a.dopt.Selected == true)
                    .Select(a => a.dopt.Option.ID).Count() > 0)
                {
                    return true;
                }
                return false;
            }
        }

        public bool UsedInNonExistingDesignWithOutput
        {
            get
            {
                // Retrofit cases again, but only designs that are not of type Existing.
                if (BEoptProject.Cases
                    .Where(c => c.HasOutput && c.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit)
                    .SelectMany(c => c.Designs, (c, d) => new { c, d })
                    .Where(a => a.d.Case == a.c && a.d.DesignType != BEoptDesign.DesignTypeEnum.Existing)
                    .SelectMany(a => a.d.DesignOptions, (a, dopt) => new { a, dopt })
                    .Where(a => a.dopt.Design == a.a.d && a.dopt.Option.ID == this.ID && a.dopt.Selected == true)
                    .Select(a => a.dopt.Option.ID).Count() > 0)
                {
                    return true;
                }
                return false;
            }
        }

        public OptionType OptionType
        {
            get
            {
                // Resolved lazily from the category's option types. It may stay null if no type
                // matches OptionTypeId.
                if (_optionType == null)
                    _optionType = Category.OptionTypes.Where(ot => ot.OptionTypeId == OptionTypeId).FirstOrDefault();
                return _optionType;
            }
        }

        public bool AreAllPhysicalPropertiesPopulated
        {
            get
            {
                // True when no property value is null or empty. An option with no properties
                // counts as fully populated.
                return (Properties.Where(p => string.IsNullOrEmpty(p.Value)).Select(p => p.ID).Count() <= 0);
            }
        }

        public bool IsOptionDirty
        {
            get
            {
                // Covers the option row only. Save also checks HasDirtyEconomicProperties before
                // deciding there is nothing to do.
                if (IsDirty || IsNew || IsDeleted)
                {
                    return true;
                }
                return false;
            }
        }

        public bool HasDirtyEconomicProperties
        {
            get
            {
                // Looks first at the option's own economic properties and then at those of every
                // associated measure. Any deleted, dirty or new entry in either place makes the
                // result true.
                if (EconProperties.Where(p => p.IsDeleted || p.IsDirty || p.IsNew).Select(p => p.ID).Count() == 0) // no dirty props directly associated with option
                {
                    if (AssociatedMeasures.SelectMany(m => m.EconProperties, (m, p) => new { m, p }).Where(a => a.p.IsDeleted || a.p.IsDirty || a.p.IsNew).Select(a => a.p.ID).Count() == 0)
                    {
                        return false;
                    }
                }
                return true;
            }
        }

        public PhysicalProperty PVSizeProperty
        {
            // Returns the first property whose type XmlName equals the constant ignoring case, or
            // null if none matches.
            get { return Properties.Where(p => p.PhysicalPropertyType.XmlName.ToLower() == pvSizePropertyTypeName).FirstOrDefault(); }
        }

        public bool IsNone
        {
            get
            {
                // Compares against the category's designated none-option ID, so the result changes
                // when Save re-keys that option.
                return ID == Category.NoneOptionId;
            }
        }
        
        public void SetUserDefined(bool isUserDefined)
        {
          IsUserDefined = isUserDefined;
        }

        public IList<DesignOption> GetCorrespondingDesignOptionsInCategory(BEoptDesign aDesign)
        {
            IList<DesignOption> designOptions = new List<DesignOption>();
            // Returns a copy of the design's selected options for this whole category, not only
            // the one that refers to this option.
            foreach (DesignOption dop in aDesign.SelectedDesignOptionsInCategory(Category)) designOptions.Add(dop);
            return designOptions;
        }
        public override string ToString()
        {
            return string.Format("({0}, Category: {1})", Name, Category == null ? "Null" : Category.ToString());
        }
        public string PropertyValueForPropertyType(PhysicalPropertyType propType)
        {
            foreach (PhysicalProperty pp in this.Properties)
            {
                // Types are compared by reference. A missing type yields an empty string rather
                // than an exception.
                if (pp.PhysicalPropertyType == propType)
                    return pp.Value;
            }
            return string.Empty;
        }
        public float FloatPropertyValueForPropertyType(PhysicalPropertyType propType)
        {
            string s = PropertyValueForPropertyType(propType);
            // Any casing of "NA" reads as 0. Other text goes to float.Parse with the current
            // culture, so an empty result from a missing type throws FormatException.
            if (s.ToUpper() == "NA")
                return 0f;
            return float.Parse(s);
        }

        public DesignOption GetCorrespondingDesignOption(BEoptDesign aDesign)
        {
            foreach (DesignOption dop in aDesign.DesignOptions)
            {
                // Matches by object reference, not by ID, and throws when the design has no entry
                // for this option.
                if (dop.Option == this)
                    return dop;
            }
            throw (new Exception("Cannot find corresponding design option in design."));
        }
        public DesignOption GetCorrespondingExistingDesignOption(BEoptCase aCase, BEoptDesign existingDesign)
        {
            // For retrofit cases it returns the first selected design option of this category in
            // the existing design, whichever option that is, and throws if there is none. For
            // other application types it returns null.
            if (aCase.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit)
            {
                foreach (DesignOption dop in existingDesign.SelectedDesignOptionsInCategory(Category))
                    return dop;
                throw (new Exception("Cannot find corresponding existing design option."));
            }
            else
                return null;
        }
        public string GetPropertyValue(PhysicalPropertyType propType)
        {
            // Works like PropertyValueForPropertyType but throws when no property has the
            // requested type instead of returning an empty string.
            foreach (PhysicalProperty pp in Properties)
            {
                if (pp.PhysicalPropertyType == propType)
                    return pp.Value;
            }
            throw new Exception("Cannot find property value for this option.");
        }
        public Option DeepCopy(string newName, bool ExactCopy = false)
        {
            // Specify new ID if ExactCopy is false--use same ID otherwise
            bool origSuppressProperties = SuppressPropertyListPopulation;
            // An exact copy keeps ID, name, display order and the required flag. Any other copy
            // gets Guid.Empty as its ID, the given name and the category's highest display order
            // plus one. Both copies are marked user-defined, are not a new-project default, and
            // suppress property seeding.
            Option newOpt = new Option(ExactCopy ? this.ID : Guid.Empty, this.IsInLibrary, this.IsInProject, ExactCopy && this.IsRequiredByProject, true, this.CategoryId, this.OptionTypeId,
                ExactCopy ? this.Name : newName, false,
                ExactCopy ? DisplayOrder : (Category.MaxOptionDisplayOrderValue + 1), false, true, this.SaveToLibrary, this.SaveToProject);
            // Only non-exact copies join the category's option list. An exact copy stays detached,
            // which keeps sibling lists free of duplicate IDs.
            if (ExactCopy == false)
                Category.Options.Add(newOpt);

            foreach (PhysicalProperty pp in this.Properties)
            {
                // Each property copy receives the new option's ID and a reference to it, so later
                // saves attach it to the copy.
                newOpt.Properties.Add(pp.DeepCopy(newOpt.ID, ExactCopy, newOpt));
            }
            newOpt.SuppressPropertyListPopulation = true;
            // Cleared before copying, so the copy ends up with exactly the source's economic
            // properties and nothing else.
            newOpt.EconProperties.Clear();
            foreach (EconomicProperty ep in this.EconProperties)
            {
                EconomicProperty newProp = ep.DeepCopy(ExactCopy, newOpt);
                newOpt.EconProperties.Add(newProp);
            }
            newOpt.SuppressPropertyListPopulation = origSuppressProperties;
            foreach (PerformanceLevel pl in this.PerformanceLevels) newOpt.PerformanceLevels.Add(pl.DeepCopy(newOpt.ID, ExactCopy, newOpt));
            if (ExactCopy)
            {
                // An exact copy also mirrors the new and dirty state. The suppression flag lets
                // IsDirty be set even after SetUserDefined turns the copy back into a system
                // option.
                newOpt.IsNew = this.IsNew;
                newOpt.SuppressUserDefinedCheck = true;
                newOpt.IsDirty = this.IsDirty;
                newOpt.SuppressUserDefinedCheck = false;
                // The constructor was told the copy is user-defined, so a copy of a system option
                // has to be switched back here.
                if (!IsUserDefined)
                    newOpt.SetUserDefined(false);
            }

            return newOpt;
        }
        public void Save()
        {
            // These states are captured before anything is written, because the row save, the
            // re-keying and SetNewID below can change them while later steps still need the
            // original values.
            bool wasNew = IsNew;
            bool isDeleted = IsDeleted;
            bool wasSaveToProject = this.SaveToProject;
            bool wasInProject = this.IsInProject;

            // Nothing is written when neither the option nor any related economic property has
            // changed.
            if (IsOptionDirty == false && HasDirtyEconomicProperties == false)
                return;

            // System options write their row only when a library or project move is pending, when
            // a default or order change is flagged, or when economic properties are dirty.
            // User-defined options always write it.
            if (IsUserDefined || this.IsInLibrary != this.SaveToLibrary
                || this.IsInProject != this.SaveToProject || this._isNewProjectDefaultChanged ||
                this._displayOrderChanged || this.HasDirtyEconomicProperties)
            {
                // Column/value pairs for the Option row. Booleans are stored as "1" or "0", and
                // numbers use ToString.
                var newIds = new List<Tuple<string, string>>();
                newIds.Add(Tuple.Create("CategoryID", CategoryId.ToString()));
                newIds.Add(Tuple.Create("CategoryOptionTypeID", _optionTypeId.ToString()));
                newIds.Add(Tuple.Create("OptionName", _name));
                newIds.Add(Tuple.Create("DisplayOrder", _displayOrder.ToString()));
                newIds.Add(Tuple.Create("IsNewProjectDefault", _isNewProjectDefault ? "1" : "0"));
                newIds.Add(Tuple.Create("IsRequiredByProject", IsRequiredByProject ? "1" : "0"));
                newIds.Add(Tuple.Create("IsUserDefined", IsUserDefined ? "1" : "0"));
                newIds.Add(Tuple.Create("RunInSimulationTests", RunInSimulationTests ? "1" : "0"));
                // The row is written under _newId. After a rename this means a new row for the
                // same option while ID still holds the old key.
                this.Save(newIds, this._newId);
                this._isNewProjectDefaultChanged = false;
                this._displayOrderChanged = false;

                if (!isDeleted)
                {
                    // Need to save all associated user-defined things with new ID
                    if (ID != this._newId && IsUserDefined)
                    {
                        foreach (PhysicalProperty pp in Properties)
                        {
                            pp.OptionId = this._newId;
                        }
                        foreach (EconomicProperty ep in EconProperties)
                        {
                            ep.OptionId = this._newId;
                        }
                        foreach (Measure m in Category.Measures)
                        {
                            if (m.BeforeOptionId == this.ID)
                                m.BeforeOptionId = this._newId;
                            if (m.AfterOptionId == this.ID)
                                m.AfterOptionId = this._newId;
                        }
                        foreach (PerformanceLevel pl in PerformanceLevels)
                        {
                            pl.OptionId = this._newId;
                        }
                        if (wasSaveToProject)
                        {
                            foreach (BEoptCase c in BEoptProject.Cases)
                            {
                                foreach (BEoptDesign ds in c.Designs)
                                {
                                    foreach (DesignOption dopt in ds.DesignOptions)
                                    {
                                        if (dopt.OptionID == this.ID)
                                            dopt.UpdateOptionID(this._newId);
                                    }
                                }
                            }
                        }
                    }

                    // Save associated PhysicalProperties. They may have a nonstandard ID to allow new-project copy/deepcopy.
                    for (int i = Properties.Count - 1; i >= 0; i--)
                    {
                        Properties[i].Save();
                    }
                    // Save associated PerformanceLevels
                    for (int i = PerformanceLevels.Count - 1; i >= 0; i--)
                    {
                        PerformanceLevels[i].Save();
                    }
                }
            }
            if (isDeleted)
            {
                // The foreach runs over a fresh list from AssociatedMeasures, so removing from
                // Category.Measures inside the loop does not disturb the enumeration.
                foreach (Measure m in AssociatedMeasures)
                {
                    this.Category.Measures.Remove(m);
                }
            }
            else
            {
                // Save associated EconomicProperties
                for (int i = EconProperties.Count - 1; i >= 0; i--)
                {
                    EconProperties[i].Save();
                }
                // Save associated non-deleted Measures -- only if this is AfterOption, or BeforeOption and AfterOption is saved
                for (int i = AssociatedMeasures.Count - 1; i >= 0; i--)
                {
                    // A measure whose before side is still waiting to enter the library or the
                    // project, or is new, is skipped here.
                    if (AssociatedMeasures[i].AfterOptionId == this.ID && AssociatedMeasures[i].BeforeOption != null && 
                        ((AssociatedMeasures[i].BeforeOption.SaveToLibrary && (AssociatedMeasures[i].BeforeOption.IsInLibrary == false)) || 
                        (AssociatedMeasures[i].BeforeOption.SaveToProject && (AssociatedMeasures[i].BeforeOption.IsInProject == false))
                        || AssociatedMeasures[i].BeforeOption.IsNew))
                        continue;

                    // The mirror case: when this is the before side, the measure waits while its
                    // after option still has a pending library or project move.
                    if (AssociatedMeasures[i].BeforeOptionId == this.ID && ((AssociatedMeasures[i].AfterOption.SaveToLibrary && (AssociatedMeasures[i].AfterOption.IsInLibrary == false)) || 
                        (AssociatedMeasures[i].AfterOption.SaveToProject && (AssociatedMeasures[i].AfterOption.IsInProject == false))))
                        continue;

                    // Measures whose after option is new are not saved here. Each index re-reads
                    // AssociatedMeasures, which rebuilds the list on every access.
                    if (AssociatedMeasures[i].AfterOption.IsNew == false)
                        AssociatedMeasures[i].Save(); // saves all associated econproperties automatically
                }
            }
            // Design options need updating when the option was headed for the project, or when its
            // project membership is about to change in either direction.
            if (wasSaveToProject || wasSaveToProject != wasInProject)
            {

                // Update all projects that reference this option
                if ((wasNew && IsUserDefined) || (wasInProject == false && wasSaveToProject == true))
                {
                    foreach (BEoptCase aCase in BEoptProject.Cases)
                    {
                        foreach (BEoptDesign design in aCase.Designs)
                        {
                            DesignOption designOpt = new DesignOption(design, this);
                            designOpt.AgesNeedToBeReset = true;
                            design.DesignOptions.Add(designOpt); // Needed for the following SelectedDesignOptionsInCategory
                            if (design.IsNew == false)
                                designOpt.Save();
                        }
                    }
                }
                // A deleted user-defined option, or one leaving the project, is removed from each
                // design. At most one matching entry is removed per design.
                if ((isDeleted && IsUserDefined) || (wasInProject == true && wasSaveToProject == false))
                {
                    foreach (BEoptCase aCase in BEoptProject.Cases)
                    {
                        foreach (BEoptDesign design in aCase.Designs)
                        {
                            for (int i = design.DesignOptions.Count - 1; i >= 0; i--)
                            {
                                if (design.DesignOptions[i].Option == this)
                                {
                                    design.DesignOptions.RemoveAt(i);
                                    break;
                                }
                            }
                        }
                    }

                    // Now update all designs so that their new counterparts belong
                    IList<BEoptDesign> dirtyList = BEoptProject.Cases.SelectMany(c1 => c1.Designs, (c1, d1) => d1).Except(
                        BEoptProject.Cases.SelectMany(c => c.Designs, (c, d) => new { c, d })
                            .SelectMany(a => a.d.DesignOptions, (a, dop) => new { a, dop })
                            .Where(a => a.dop.Selected == true && a.dop.Option.CategoryId == this.CategoryId)
                            .Select(a => a.dop.Design)).ToList();
                    foreach (BEoptDesign design in dirtyList)
                    {
                        design.MassSelect = true;
                        design.ResetSelectedDesignOptionsForCategory(Category);
                        design.MassSelect = false; // to prevent the save below from doing this mass select for every category in the project...
                    }
                    // Saves the replacement selections, but only in designs that are already
                    // stored, since new designs save their options themselves.
                    foreach (DesignOption dop in (from d1 in dirtyList
                                                  where d1.IsNew == false
                                                  from dop in d1.DesignOptions
                                                  where dop.Selected == true && dop.Option.CategoryId == this.CategoryId
                                                  select dop).ToList())
                    {
                        dop.Save();
                    }
                }
            }

            if (isDeleted == false)
            {
                // Re-keying runs only after a rename of a stored option. Every lookup below still
                // compares against the old ID, so base.SetNewID has to come last.
                if (ID != this._newId)
                {
                    if (IsUserDefined)
                    {
                        if (wasSaveToProject)
                        {
                            SQLiteParameter[] myParams = new SQLiteParameter[]
                            {
                                new SQLiteParameter("@OldID", ID.ToString()),
                                new SQLiteParameter("@NewID", _newId.ToString())
                            };
                            // Stored output rows that refer to the old GUID are moved to the new
                            // one, so results of earlier runs stay linked to the option.
                            DBManagement.SaveObject(DBManagement.OutputTempDBCommand, myParams,
                                "UPDATE BEoptOutputPointOptionDiff SET OptionGUID = @NewID WHERE OptionGUID = @OldID");
                        }
                    }
                    // Update category no-upgrade options
                    if (Category.NoneOptionId == this.ID)
                        Category.SetNoneOption(this._newId);
                    if (Category.RetrofitDefaultOptionId == this.ID)
                        Category.RetrofitDefaultOptionId = this._newId;
                    if (Category.NewConstructionDefaultOptionId == this.ID)
                        Category.NewConstructionDefaultOptionId = this._newId;

                    Category.Save();

                    // Update associated design options
                    foreach (DesignOption dopt in BEoptProject.Cases.SelectMany(c => c.Designs, (c, ds) => new { c, ds }).SelectMany(a => a.ds.DesignOptions, (a, d) => d).ToList())
                    {
                        if (dopt.OptionID == this.ID)
                            dopt.UpdateOptionID(this._newId);
                    }

                    // Update ID of this Option
                    base.SetNewID(this._newId);
                }
            }
            // Only user-defined options leave the in-memory category list. A deleted system option
            // stays in Category.Options.
            if (isDeleted && IsUserDefined)
            {
                Category.Options.Remove(this);
            }
        }
        /// <summary>
        /// BaseOption is optional. When given, new measures created from rule output take their
        /// economic values from the matching measures of BaseOption.
        /// </summary>
        public void ReRunRules(Option BaseOption = null)
        {
            bool success = false;
            bool otherIsProject;
            bool otherIsLib;

            string cmd = string.Empty;
            string rulesScriptPath;
            string RulesScriptFile;

            var parameters = new List<SQLiteParameter>();
            IList<TempMeasure> beopt1Measures = new List<TempMeasure>();
            IList<TempLevel> beopt1Levels = new List<TempLevel>();

            Option otherOption = null;
            SQLiteCommand myCommand = null;

            IList<TempMeasure> beopt2Measures = new List<TempMeasure>();

            Measure foundMeas = null;
            float? val;

            // Any early return below leaves this false, which makes the save-flag setters roll
            // back.
            this.AreMeasuresValid = false;

            if (this.IsRuleDirty)
            {
                // Skip rule running if option has invalid property values
                if (!AreAllPhysicalPropertiesPopulated)
                {
                    // Rules are not run while a physical property is empty. IsRuleDirty stays
                    // true, so a later call tries again.
                    return;
                }
                // Make new connection to Rules sqlite db (for safety)
                if (File.Exists(DBManagement.RulesDBPath))
                {
                    DBManagement.CloseRulesConnection();
                    CommonMethods.FileDeleteIfExists(DBManagement.RulesDBPath);
                }
                CommonMethods.FileCopy(DBManagement.LocalLibraryDBPath, DBManagement.RulesDBPath, false);
                // Modify local project library db based on this option, then re-run rules against updated db.
                rulesScriptPath = BEoptCommon.Properties.Settings.Default.RulesScriptPath;

                // A setting of the form "Rules\" plus a single file name is resolved against the
                // startup directory. For example, "Rules\run.py" becomes StartupPath\Rules\run.py.
                // Other paths are used as they are.
                if (rulesScriptPath.Substring(0, 6) == "Rules\\" &&
                    rulesScriptPath.Substring(7).Contains("\\") == false)
                {
                    rulesScriptPath = Path.Combine(ApplicationInfo.StartupPath, rulesScriptPath);
                }

                myCommand = DBManagement.RulesDBCommand;
                // The rules command object is shared, so leftover parameters from earlier calls
                // are cleared before the parameterized delete.
                myCommand.Parameters.Clear();
                myCommand.Parameters.Add(new SQLiteParameter("@OptionID", ID.ToString()));
                // Any library copy of this option is removed first, so the insert below holds its
                // current in-memory values.
                myCommand.CommandText = "DELETE FROM Option WHERE OptionGUID = @OptionID;";
                myCommand.ExecuteNonQuery();

                cmd =
                    "INSERT INTO Option (OptionGUID, CategoryID, CategoryOptionTypeID, OptionName, DisplayOrder, IsNewProjectDefault, IsRequiredByProject, IsUserDefined, RunInSimulationTests) " +
                    "SELECT @OptionID, @Category, @Type, @Name, @DisplayOrder, @IsDefault, @IsRequired, @IsUserDefined, @RunInSimulationTests;";
                parameters.Clear();
                parameters.Add(new SQLiteParameter("@OptionID", ID.ToString()));
                parameters.Add(new SQLiteParameter("@Category", CategoryId));
                parameters.Add(new SQLiteParameter("@Type", OptionTypeId));
                parameters.Add(new SQLiteParameter("@Name", Name));
                parameters.Add(new SQLiteParameter("@DisplayOrder", DisplayOrder));
                parameters.Add(new SQLiteParameter("@IsDefault", IsNewProjectDefault ? 1 : 0));
                parameters.Add(new SQLiteParameter("@IsRequired", IsRequiredByProject ? 1 : 0));
                parameters.Add(new SQLiteParameter("@IsUserDefined", IsUserDefined ? 1 : 0));
                parameters.Add(new SQLiteParameter("@RunInSimulationTests", RunInSimulationTests ? 1 : 0));
                DBManagement.SaveObject(myCommand, parameters, cmd);
                
                cmd =
                    "INSERT INTO PhysicalProperty (PhysicalPropertyGUID, OptionGUID, PhysicalPropertyTypeID, PhysicalPropertyValue) " +
                    "SELECT @ID, @OptionID, @Type, @Value;";
                parameters.Clear();
                // One parameter set is reused for every property and only its values are rebound.
                // The command binds by name, so the order in the list does not matter.
                parameters.Add(new SQLiteParameter("@ID"));
                parameters.Add(new SQLiteParameter("@Value"));
                parameters.Add(new SQLiteParameter("@OptionID"));
                parameters.Add(new SQLiteParameter("@Type"));
                foreach (PhysicalProperty pp in Properties)
                {
                    parameters[0].Value = pp.ID.ToString();
                    parameters[1].Value = pp.Value;
                    parameters[2].Value = pp.OptionId.ToString();
                    parameters[3].Value = pp.PhysicalPropertyTypeId;
                    DBManagement.SaveObject(myCommand, parameters, cmd);
                }

                // Single quotes in the path are doubled so the file name stays a valid SQL string
                // literal. The finally block makes sure the database is detached even if an insert
                // fails.
                myCommand.CommandText = "ATTACH '" + DBManagement.TempProjectDBPath.Replace("'", "''") + "' AS PROJECTDB;";
                myCommand.ExecuteNonQuery();
                try
                {
                    // Add options from PROJECTDB to new Option table
                    myCommand.CommandText =
                        "INSERT INTO main.Option (OptionGUID, CategoryID, CategoryOptionTypeID, OptionName, DisplayOrder, IsNewProjectDefault, IsRequiredByProject, IsUserDefined, RunInSimulationTests) " +
                        "SELECT OptionGUID, CategoryID, CategoryOptionTypeID, OptionName, DisplayOrder, IsNewProjectDefault, IsRequiredByProject, IsUserDefined, RunInSimulationTests " +
                        "FROM PROJECTDB.Option " +
                        "WHERE CategoryID = @CategoryID AND OptionGUID NOT IN (SELECT OptionGUID FROM main.Option);";
                    myCommand.Parameters.Clear();
                    myCommand.Parameters.Add(new SQLiteParameter("@CategoryID", CategoryId));
                    myCommand.ExecuteNonQuery();

                    myCommand.CommandText =
                        "INSERT INTO main.PhysicalProperty (PhysicalPropertyGUID, OptionGUID, PhysicalPropertyTypeID, PhysicalPropertyValue) " +
                        "SELECT pp.PhysicalPropertyGUID, pp.OptionGUID, pp.PhysicalPropertyTypeID, pp.PhysicalPropertyValue " +
                        "FROM PROJECTDB.PhysicalProperty pp JOIN PROJECTDB.Option po ON pp.OptionGUID = po.OptionGUID " +
                        "WHERE po.CategoryID = @CategoryID AND pp.PhysicalPropertyGUID NOT IN (SELECT PhysicalPropertyGUID FROM main.PhysicalProperty);";
                    myCommand.Parameters.Clear();
                    myCommand.Parameters.Add(new SQLiteParameter("@CategoryID", CategoryId));
                    myCommand.ExecuteNonQuery();

                    myCommand.CommandText =
                        "INSERT INTO main.PerformanceLevel (PerformanceLevelGUID, PerformanceLevelTypeID, OptionGUID, HowClose, FilterByPhysicalPropertyTypeID, PerformanceLevelDate) " +
                        "SELECT pp.PerformanceLevelGUID, pp.PerformanceLevelTypeID, pp.OptionGUID, pp.HowClose, pp.FilterByPhysicalPropertyTypeID, pp.PerformanceLevelDate " +
                        "FROM PROJECTDB.PerformanceLevel pp JOIN PROJECTDB.Option po ON pp.OptionGUID = po.OptionGUID " +
                        "WHERE po.CategoryID = @CategoryID AND pp.PerformanceLevelGUID NOT IN (SELECT PerformanceLevelGUID FROM main.PerformanceLevel);";
                    myCommand.Parameters.Clear();
                    myCommand.Parameters.Add(new SQLiteParameter("@CategoryID", CategoryId));
                    myCommand.ExecuteNonQuery();
                }
                finally
                {
                    myCommand.CommandText = "DETACH PROJECTDB;";
                    myCommand.ExecuteNonQuery();
                }

                // Run rules
                ScriptRunner RulesRunner = new ScriptRunner();

                // The command line is "/C", the configured executable, execute_python_script, then
                // the quoted script path, the lowercase option ID and the rules database path.
                string executableName = BEoptCommon.Properties.Settings.Default.OpenStudioExe;
                RulesScriptFile = String.Format("\"{0}\"", rulesScriptPath);
                string parameters2 = string.Format("\"{0}\"", this.ID.ToString().ToLower()); 
                string parameters3 = string.Format("\"{0}\"", DBManagement.RulesDBPath);
                cmd = "/C " + executableName + " execute_python_script " + RulesScriptFile + ' ' + parameters2 + ' ' + parameters3;

                // Every backslash in the command is doubled before it goes to the runner. Only a
                // true result lets the output be read back.
                success = RulesRunner.RunMultiOutputScript(ApplicationInfo.StartupPath, "cmd", cmd.Replace(@"\", @"\\"), false);

                /***
                 * Read SQLite db 
                 */
                if (success)
                {
                    // Read measures and levels -- will be used to update WPF project objects
                    myCommand.CommandText =
                        "SELECT IFNULL(BeforeOptionGUID, '" + Guid.Empty.ToString() + "') AS BeforeOptionGUID, AfterOptionGUID, IFNULL(ActionID, 0) AS ActionID " +
                        "FROM main.Measure " +
                        "WHERE IFNULL(BeforeOptionGUID, " + Guid.Empty.ToString() + ") = @OptionID OR AfterOptionGUID = @OptionID;";
                    myCommand.Parameters.Clear();
                    myCommand.Parameters.Add(new SQLiteParameter("@OptionID", ID.ToString()));
                    using (var measReader = myCommand.ExecuteReader())
                    {                  
                        if (measReader.HasRows)
                            while (measReader.Read())
                            {
                                beopt1Measures.Add(new TempMeasure(measReader.GetGuid(0), measReader.GetGuid(1), measReader.GetInt32(2)));
                            }
                    }

                    // A null filter type is mapped to -1 so GetInt32 always has a value.
                    myCommand.CommandText = "SELECT PerformanceLevelTypeID, PerformanceLevelDate, HowClose, IFNULL(FilterByPhysicalPropertyTypeID, -1) AS FilterID FROM main.PerformanceLevel WHERE OptionGUID = @OptionID;";
                    myCommand.Parameters.Clear();
                    myCommand.Parameters.Add(new SQLiteParameter("@OptionID", ID.ToString()));
                    using (var levelReader = myCommand.ExecuteReader())
                    {
                        if (levelReader.HasRows)
                            while (levelReader.Read())
                            {
                                beopt1Levels.Add(new TempLevel(this.ID, levelReader.GetInt32(0), levelReader.GetString(1), levelReader.GetString(2), levelReader.GetInt32(3)));
                            }
                    }

                    /*** 
                     * Update this option according to sqlite table 
                     */

                    // First update BEopt1 measures based on Beopt2. If something was removed (or changed), the BEopt1 measure will store the information for potentially reactivating it.
                    foreach (Measure measure in AssociatedMeasures)
                    {
                        otherIsProject = false;
                        foreach (TempMeasure m in beopt1Measures)
                        {
                            // Check other relationships
                            if (m.ActionID == measure.ActionId && m.AfterOptionID == measure.AfterOptionId && m.BeforeOptionID == measure.BeforeOptionId)
                            {
                                otherIsProject = true;
                                break;
                            }
                        }
                        if (!otherIsProject)
                        {
                            if (!measure.IsDeleted)
                                measure.IsDeleted = true;
                        }
                        else
                        {
                            if (measure.IsDeleted)
                            {
                                measure.IsDeleted = false;
                                foreach (EconomicProperty ep in measure.EconProperties)
                                {
                                    if (ep.IsDeleted && ep.IsDeletedByParent)
                                    {
                                        ep.IsDeleted = false;
                                        ep.IsDeletedByParent = false;
                                    }
                                }
                            }
                        }
                    }

                    // Next update BEopt1 levels based on Beopt2
                    foreach (PerformanceLevel pl in PerformanceLevels)
                    {
                        otherIsProject = false;
                        foreach (TempLevel m in beopt1Levels)
                        {
                            // Check other relationships
                            if (m.OptionID == pl.OptionId && m.TypeID == pl.TypeId && m.LevelDate == pl.PerformanceLevelDate)
                            {
                                otherIsProject = true;
                                break;
                            }
                        }
                        if (!otherIsProject)
                        {
                            if (!pl.IsDeleted)
                                pl.IsDeleted = true;
                        }
                        else
                        {
                            if (pl.IsDeleted)
                                pl.IsDeleted = false;
                        }
                    }

                    // Make list of non-deleted measures from BEopt1.
                    foreach (Measure m in AssociatedMeasures)
                    {
                        if (!m.IsDeleted)
                            beopt2Measures.Add(new TempMeasure(m.BeforeOptionId, m.AfterOptionId, 0));
                    }

                    // Next update BEopt1 measures based on Beopt2
                    foreach (TempMeasure beopt1Meas in beopt1Measures)
                    {
                        otherIsProject = false;
                        foreach (Measure measure in AssociatedMeasures)
                        {
                            // Check other relationships
                            if (beopt1Meas.ActionID == measure.ActionId && beopt1Meas.AfterOptionID == measure.AfterOptionId && beopt1Meas.BeforeOptionID == measure.BeforeOptionId)
                            {
                                otherIsProject = true;
                                break;
                            }
                        }
                        if (!otherIsProject)
                        {
                            // The other endpoint is whichever side is not this option. If no
                            // option in the category has that ID, for example the Guid.Empty
                            // placeholder for a missing before side, this option's own save flags
                            // decide on their own.
                            otherOption = Category.Options.Where(o => o.ID == (beopt1Meas.BeforeOptionID == ID ? beopt1Meas.AfterOptionID : beopt1Meas.BeforeOptionID)).FirstOrDefault();
                            if (otherOption != null)
                            {
                                otherIsProject = this.SaveToProject && otherOption.SaveToProject;
                                otherIsLib = this.SaveToLibrary && otherOption.SaveToLibrary;
                            }
                            else
                            {
                                otherIsProject = this.SaveToProject;
                                otherIsLib = this.SaveToLibrary;
                            }
                            // A rule measure counts only if it would be saved to the project or
                            // the library, meaning both endpoints carry that flag.
                            if (otherIsProject || otherIsLib)
                            {
                                beopt2Measures.Add(new TempMeasure(beopt1Meas.BeforeOptionID, beopt1Meas.AfterOptionID, 0));
                            }
                        }
                    }

                    // Check for duplicated entries; skip this option if there are any
                    for (int i = 0; i < beopt2Measures.Count; i++)
                    {
                        for (int j = i + 1; j < beopt2Measures.Count; j++)
                        {
                            if (beopt2Measures[i].BeforeOptionID == beopt2Measures[j].BeforeOptionID
                                && beopt2Measures[i].AfterOptionID == beopt2Measures[j].AfterOptionID)
                            {
                                return;
                            }
                        }
                    }

                    // Next update BEopt2 measures based on Beopt1
                    foreach (TempMeasure beopt1Meas in beopt1Measures)
                    {
                        otherIsProject = false;
                        foreach (Measure measure in AssociatedMeasures)
                        {
                            // Check other relationships
                            if (beopt1Meas.ActionID == measure.ActionId && beopt1Meas.AfterOptionID == measure.AfterOptionId && beopt1Meas.BeforeOptionID == measure.BeforeOptionId)
                            {
                                otherIsProject = true;
                                break;
                            }
                        }
                        if (!otherIsProject)
                        {
                            otherOption = Category.Options.Where(o => o.ID == (beopt1Meas.BeforeOptionID == ID ? beopt1Meas.AfterOptionID : beopt1Meas.BeforeOptionID)).FirstOrDefault();
                            if (otherOption != null)
                            {
                                otherIsProject = this.SaveToProject && otherOption.SaveToProject;
                                otherIsLib = this.SaveToLibrary && otherOption.SaveToLibrary;
                            }
                            else
                            {
                                otherIsProject = this.SaveToProject;
                                otherIsLib = this.SaveToLibrary;
                            }
                            if (otherIsProject || otherIsLib)
                            {
                                // The new measure gets an empty GUID and its library and project
                                // flags from the endpoint check above.
                                Measure newMeasure = new Measure(Guid.Empty, otherIsLib, otherIsProject, CategoryId, beopt1Meas.BeforeOptionID, beopt1Meas.AfterOptionID, beopt1Meas.ActionID);
                                if (BaseOption != null)
                                {
                                    // The counterpart in BaseOption has the same action and shares
                                    // the other endpoint, with BaseOption standing in for this
                                    // option on the corresponding side.
                                    foundMeas = BaseOption.AssociatedMeasures.Where(m => (m.BeforeOption == newMeasure.BeforeOption && m.AfterOptionId == BaseOption.ID && m.Action == newMeasure.Action)
                                        || (m.AfterOption == newMeasure.AfterOption && m.BeforeOptionId == BaseOption.ID && m.Action == newMeasure.Action)).FirstOrDefault();
                                    if (foundMeas != null)
                                    {
                                        foreach (EconomicProperty ep in newMeasure.EconProperties)
                                        {
                                            // Values are matched by economic property type. A type
                                            // missing from the counterpart yields null, and the
                                            // new measure keeps its own value.
                                            val = foundMeas.EconProperties.Where(bp => bp.EconomicPropertyTypeId == ep.EconomicPropertyTypeId).Select(bp => bp.Value).FirstOrDefault();
                                            if (val != null)
                                                ep.Value = (float)val;
                                        }
                                    }
                                }
                                Category.Measures.Add(newMeasure);
                            }
                        }
                    }

                    // Next update BEopt2 levels based on Beopt1
                    foreach (TempLevel beopt1Pl in beopt1Levels)
                    {
                        otherIsProject = false;
                        foreach (PerformanceLevel pl in PerformanceLevels)
                        {
                            // Check other relationships
                            if (beopt1Pl.OptionID == pl.OptionId && beopt1Pl.TypeID == pl.TypeId && beopt1Pl.LevelDate == pl.PerformanceLevelDate)
                            {
                                otherIsProject = true;
                                break;
                            }
                        }
                        if (!otherIsProject)
                        {
                            // Levels produced by the rules but missing in memory are added with
                            // this option's current save flags.
                            PerformanceLevel newLevel = new PerformanceLevel(Guid.Empty, beopt1Pl.TypeID, beopt1Pl.FilterID, beopt1Pl.OptionID, beopt1Pl.HowClose,
                                beopt1Pl.LevelDate, SaveToLibrary, SaveToProject);
                            PerformanceLevels.Add(newLevel);
                        }
                    }
                    // Cleared only here, after every reconciliation step has finished. The
                    // duplicate-check return and a failed script leave the rules dirty.
                    IsRuleDirty = false;
                }
            }
            else
            {
                // With no pending rule changes, the existing measures are treated as valid.
                success = true; // Was already up to date
            }

            AreMeasuresValid = success;
        }
    }
}
