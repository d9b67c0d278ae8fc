/*
 * Holds one design of a case: its name, order, type, HVAC sizing settings and one DesignOption per
 * option in the project, each with its own selection flag. Changes to selections go through the
 * properties and selection methods. Setting MassSelect back to false pushes this design's
 * selections into its child designs (SynchChildDesign) and rebuilds the case geometry string
 * (RefreshGeometry). The child designs are the case's Reference and Start designs, which
 * RefreshChildDesigns attaches according to the case's reference building and this design's type.
 * The Case property loads the owning case lazily by CaseID. Save writes the scalar fields through
 * the base class and then saves each DesignOption.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MELTEBEX.BEopt.BEoptCommon;
using System.IO;
using System.Windows.Forms;
using System.Data.SQLite;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class BEoptDesign : DBProjectObject
    {
        /// <summary>
        /// Each alias shares the number of the member it names, so Retrofit compares equal to
        /// Existing and Base to Start. Save stores the integer, which runs from 0 (Design) to 8
        /// (Multiple).
        /// </summary>
        public enum DesignTypeEnum
        {
            Design = 0,
            Reference,
            Start,
            Parametric,
            Optimization,
            Existing,
            OptimalManual, Upgrade2, Multiple,
            UserDesign = Design, Normal = Design, EndUse = Design, Default = Design, NotSet = Design,
            ReferenceBuilding = Reference, Base = Start, Param = Parametric, Opt = Optimization, Optimal = Optimization,
            ExistingBuilding = Existing, Retrofit = Existing
        }

        private const string _tableName = "BEoptDesign";
        public int CaseID { get; private set; }
        private int _displayOrder;
        private string _name;
        private bool _hasOutput;
        private HVACsizeType _coolingSizeType;
        private HVACsizeType _heatingSizeType;
        private HVACsizeType _supplHeatingSizeType;
        /// <summary>
        /// These sizes are nullable. A design built without a source design starts them as null,
        /// alongside autosize sizing types.
        /// </summary>
        private float? _fixedCoolingSizeTons;
        private float? _fixedHeatingSizekBtuh;
        private float? _fixedSupplHeatingSizekBtuh;
        /// <summary>
        /// Stays null until RefreshChildDesigns runs. SynchChildDesign returns at once while it is
        /// null, so selection changes made during construction reach no child.
        /// </summary>
        private IList<BEoptDesign> _childDesigns;
        DesignTypeEnum _designTypeCode;
        private IList<DesignOption> _designOptions;
        /// <summary>
        /// While true, selection changes don't sync children or geometry. Each change from true or
        /// false to false runs SynchChildDesign and RefreshGeometry once.
        /// </summary>
        private bool _massSelect = false;
        private BEoptCase _case = null; //cache
        /// <summary>
        /// Loads a stored design. The option list starts empty, the case is left unresolved for the
        /// Case getter, and the child list stays null.
        /// </summary>
        public BEoptDesign(int id, int dispOrder, string nm, int caseID, bool hasOutput, DesignTypeEnum desType,
                            HVACsizeType postRetrofitCoolingType, HVACsizeType postRetrofitHeatingType, HVACsizeType postRetrofitSupplHeatingType,
                            float? fixedCoolingSizeTons, float? fixedHeatingSizekBtuh, float? fixedSupplHeatingSizekBtuh)
            : base(id, _tableName, false)
        {
            _displayOrder = dispOrder;
            _name = nm;
            CaseID = caseID;
            _hasOutput = hasOutput;
            _designTypeCode = desType;

            _coolingSizeType = postRetrofitCoolingType;
            _heatingSizeType = postRetrofitHeatingType;
            _supplHeatingSizeType = postRetrofitSupplHeatingType;
            _fixedCoolingSizeTons = fixedCoolingSizeTons;
            _fixedHeatingSizekBtuh = fixedHeatingSizekBtuh;
            _fixedSupplHeatingSizekBtuh = fixedSupplHeatingSizekBtuh;
            _designOptions = new List<DesignOption>();
        }
        /// <summary>
        /// Creates an unsaved design (ID 0) in aCase. It either holds a fresh option set with
        /// default selections, or a deep copy of sourceDesign's options and sizing.
        /// </summary>
        public BEoptDesign(BEoptCase aCase, string name, BEoptDesign sourceDesign = null, DesignTypeEnum designType = DesignTypeEnum.Design)
            : base(0, _tableName,false)
        {
            _name = name;
            _hasOutput = false;
            _designTypeCode = designType;
            _case = aCase;
            CaseID = aCase.ID;

            // Places the new design after the case's current designs. For example, display orders
            // 0, 1 and 3 give 4. With no designs the order stays 0.
            if (Case.Designs.Count > 0)
                _displayOrder = Case.Designs.Select(d => d.DisplayOrder).Max() + 1;

            _designOptions = new List<DesignOption>();
            // Without a source, every option of every category in every group gets a DesignOption,
            // so each category is represented in DesignOptions.
            if (sourceDesign == null)
            {
                foreach (Group g in BEoptProject.Groups)
                    foreach (Category c in g.Categories)
                        foreach (Option d in c.Options)
                            _designOptions.Add(new DesignOption(this, d));

                _coolingSizeType = HVACsizeType.autosize;
                _heatingSizeType = HVACsizeType.autosize;
                _supplHeatingSizeType = HVACsizeType.autosize;
                _fixedCoolingSizeTons = null;
                _fixedHeatingSizekBtuh = null;
                _fixedSupplHeatingSizekBtuh = null;
            }
            else
            {
                // Each copy is owned by this design, so selections on the copy leave sourceDesign
                // unchanged.
                foreach (DesignOption d in sourceDesign.DesignOptions)
                        _designOptions.Add(d.DeepCopy(this)); 

                _coolingSizeType = sourceDesign.CoolingSizeType;
                _heatingSizeType = sourceDesign.HeatingSizeType;
                _supplHeatingSizeType = sourceDesign.SupplHeatingSizeType;
                _fixedCoolingSizeTons = sourceDesign.FixedCoolingSizeTons;
                _fixedHeatingSizekBtuh = sourceDesign.FixedHeatingSizekBtuh;
                _fixedSupplHeatingSizekBtuh = sourceDesign.FixedSupplHeatingSizekBtuh;            
            }

            // Only fresh designs get default selections; copies keep the selections of their
            // source.
            if (sourceDesign == null)
                ResetSelectedDesignOptions();

            // Runs last because it reads DesignType and the case's Designs and reference building,
            // which are all set by this point.
            RefreshChildDesigns();
        }
        public int DisplayOrder
        {
            get { return _displayOrder; }
            set { _displayOrder = value; IsDirty = true; }
        }

        public string Name
        {
            get { return _name; }
            set { _name = value; IsDirty = true; }
        }
        public bool HasOutput
        {
            get { return _hasOutput; }
            // HasOutput uses the Case property, which loads the case for designs built by the ID
            // constructor.
            set { _hasOutput = value; IsDirty = true; Case.RaiseDesignHasOutputChangedEvent(); }
        }
        public HVACsizeType CoolingSizeType
        {
            get { return _coolingSizeType; }
            set { _coolingSizeType = value; IsDirty = true; }
        }
        public HVACsizeType HeatingSizeType
        {
            get { return _heatingSizeType; }
            set { _heatingSizeType = value; IsDirty = true; }
        }
        public HVACsizeType SupplHeatingSizeType
        {
            get { return _supplHeatingSizeType; }
            set { _supplHeatingSizeType = value; IsDirty = true; }
        }
        public float? FixedCoolingSizeTons
        {
            get { return _fixedCoolingSizeTons; }
            set { _fixedCoolingSizeTons = value; IsDirty = true; }
        }
        public float? FixedHeatingSizekBtuh
        {
            get { return _fixedHeatingSizekBtuh; }
            set { _fixedHeatingSizekBtuh = value; IsDirty = true; }
        }
        public float? FixedSupplHeatingSizekBtuh
        {
            get { return _fixedSupplHeatingSizekBtuh; }
            set { _fixedSupplHeatingSizekBtuh = value; IsDirty = true; }
        }
        public IList<BEoptDesign> ChildDesigns
        {
            get { return _childDesigns; }
            set { _childDesigns = value; IsDirty = true; }
        }

        public BEoptCase Case
        {
            get
            {
                // A missing case leaves _case null, so the lookup is repeated on the next access.
                // The getter returns null in that case.
                if (_case == null)
                    _case = BEoptProject.Cases.Where(c => c.ID == CaseID).FirstOrDefault();
                return _case;
            }
            set
            {
                _case = value;
                // Requires a non-null case, because its ID is read at once.
                CaseID = value.ID;
                IsDirty = true;
            }
        }

        public bool MassSelect //don't update child designs 
        {
            get { return _massSelect; }
            set 
            {
                _massSelect = value;
                // Clearing MassSelect does the deferred work even when it was already false. That
                // is why several callers clear it only when it is set.
                if (!_massSelect)
                {
                    SynchChildDesign();
                    RefreshGeometry();
                }
            }
        }
        
        public DesignTypeEnum DesignType
        {
            get { return _designTypeCode; }
            // Setting a built-in type also replaces the name, through RenameDesign.
            set { _designTypeCode = value; IsDirty = true; RenameDesign(); }
        }
        
        public IList<DesignOption> DesignOptions
        {
            get { return _designOptions; }
            set { _designOptions = value; IsDirty = true; }
        }
        public IList<Option> SelectedOptions
        {
            get
            {
                // Orders by group display order, then category display order, then option display
                // order.
                return DesignOptions.Where(d => d.Selected == true).OrderBy(d => d.Option.Category.Group.DisplayOrder)
                                                            .ThenBy(d => d.Option.Category.DisplayOrder)
                                                            .ThenBy(d => d.Option.DisplayOrder)
                                                            .Select(d => d.Option).ToList();
            }
            set
            {
                // The whole reselection runs under MassSelect, so children and geometry are synced
                // once at the end rather than per option.
                MassSelect = true;
                foreach (DesignOption d in this.DesignOptions)
                {
                    d.Selected = false;
                    // An option is selected only if its ID appears in value; every other option is
                    // deselected. An empty list clears all selections.
                    foreach (Option s in value)
                        if (d.Option.ID == s.ID)
                        {
                            d.Selected = true;
                            break;
                        }
                }
                MassSelect = false;
            }
        }
        public IList<DesignOption> SelectedDesignOptions //Lists options in each category
        {
            get
            {
                return DesignOptions.Where(d => d.Selected == true).OrderBy(d => d.Option.Category.Group.DisplayOrder)
                                                            .ThenBy(d => d.Option.Category.DisplayOrder)
                                                            .ThenBy(d => d.Option.DisplayOrder).ToList();
            }
            // Matches on Option.ID like SelectedOptions. Any DesignOption instance with the right
            // option works, including one from another design.
            set
            {
                MassSelect = true;
                foreach (DesignOption d in this.DesignOptions)
                {
                    d.Selected = false;
                    foreach (DesignOption s in value)
                        if (d.Option.ID == s.Option.ID)
                        {
                            d.Selected = true;
                            break;
                        }
                }
                MassSelect = false;
            }
        }
        /// <summary>
        /// MemberwiseClone copies the fields as-is. The option list and child list are then
        /// replaced, so the copy shares neither with this design.
        /// </summary>
        public BEoptDesign DeepCopy(BEoptCase newCase)
        {
            BEoptDesign dest = (BEoptDesign)this.MemberwiseClone();
            dest.FlagAsNew();            

            // Also sets CaseID and marks the copy dirty.
            dest.Case = newCase;
            dest.DesignOptions = new List<DesignOption>();
            foreach (DesignOption d in this.DesignOptions)
                dest.DesignOptions.Add(d.DeepCopy(dest));

            // The copy starts with no children; RefreshChildDesigns rebuilds them from the new
            // case.
            dest.ChildDesigns = new List<BEoptDesign>();
            dest.FlagAsNew();
            return dest;
        }
        public IList<Option> SelectedOptionsInCategory(Category cat)
        {
             // Unlike SelectedOptions, the result is ordered only by option display order, because
             // all entries share one category.
             return DesignOptions.Where(d => d.Selected==true && d.Option.CategoryId == cat.ID).OrderBy(d=>d.Option.DisplayOrder).Select(d=>d.Option).ToList();
        }
        public IList<DesignOption> SelectedDesignOptionsInCategory(Category cat)
        {
            return DesignOptions.Where(d => d.Selected == true && d.Option.CategoryId == cat.ID).OrderBy(d => d.Option.DisplayOrder).ToList();
        }
        public IList<DesignOption> DesignOptionsInCategory(Category cat)
        {
            return DesignOptions.Where(d => d.Option.CategoryId == cat.ID).OrderBy(d => d.Option.DisplayOrder).ToList();
        }
        /// <summary>
        /// Checks every non-None option in the category, selected or not. With greater_than_val,
        /// each matching economic property must be at least val; otherwise it must equal val
        /// exactly. A null lgroup matches any linking group. An empty category returns true. For
        /// example, val 0 with one property of 5 returns false.
        /// </summary>
        public bool AllSelectedEconPropsInCategoryAreTheSpecifiedValue(Category cat, EconomicType econType, BEoptDesign existingDesign, float val, bool greater_than_val = false, PropertyLinkingGroup lgroup = null)
        {
            // loop over all options in the category
            foreach (DesignOption d in DesignOptionsInCategory(cat))
            {
                if (d.Option.IsNone) continue;

                // loop over econ props in that option with the desired type
                foreach (EconomicProperty ep in d.Option.EconProperties.Where(p => (p.Type.Type == econType && (p.Type.LinkingGroup == lgroup || lgroup == null))).ToList())
                {
                        if (greater_than_val && ep.Value < val) return false;
                        if (!greater_than_val && ep.Value != val) return false;
                }

                // loop over measures (if they exist) in that category and loop over econ props in that option with the desired type
                if (econType == EconomicType.Installation)
                {
                    // Installation costs also come from the measure that links the corresponding
                    // option of existingDesign to this option, when such a measure exists.
                    Measure m = Category.FindMeasureByOptions(d.Option.GetCorrespondingExistingDesignOption(Case, existingDesign), d.Option);
                    if (m != null)
                        foreach (EconomicProperty ep in m.EconProperties.Where(p => (p.Type.Type == econType && (p.Type.LinkingGroup == lgroup || lgroup==null))).ToList())
                        {
                            if (greater_than_val && ep.Value < val) return false;
                            if (!greater_than_val && ep.Value != val) return false;
                        }
                }

            }
                
            return true;
        }
        
        /// <summary>
        /// A category is left alone when its first selection equals the Existing design's first
        /// selection and is available. Otherwise its selections are cleared and a Minimum Upgrade
        /// option is chosen. Indexing the Existing design's selections assumes it has one in each
        /// category that reaches that check.
        /// </summary>
        public void SelectMURSoptions()
        {
            BEoptDesign existingDesign = Case.GetDesign(DesignTypeEnum.Existing);
            foreach (Category c in BEoptProject.AllCategories)
            {
                if (SelectedOptionsInCategory(c).Count == 0 || 
                    SelectedOptionsInCategory(c)[0] != existingDesign.SelectedOptionsInCategory(c)[0] ||
                    !c.AvailableOptionsForCategory(this, false).Contains(SelectedOptionsInCategory(c)[0]))
                {
                    foreach (DesignOption d in SelectedDesignOptionsInCategory(c)) 
                    {
                        if (d.Selected)
                        {
                            // MassSelect is left set here. SynchChildDesign clears it after this
                            // method returns.
                            MassSelect = true;
                            d.Selected = false;
                        }
                    }
                    SelectMURSoption(c.AvailableDesignOptionsForCategory(this, false));
                }
            }

            // Fills any category still without a selection, for example where no option has a
            // Minimum Upgrade level.
            foreach (Category c in BEoptProject.AllCategories)
                SelectFirstNonNoneOptionIfNoSelection(c);
        }
        /// <summary>
        /// Selects the first available option whose Minimum Upgrade level has no property filter.
        /// Failing that, it selects the first option whose filtered property value equals that of
        /// the corresponding option in the Existing design. Options without that level are skipped,
        /// and the walk stops at the first selection.
        /// </summary>
        void SelectMURSoption(IList<DesignOption> availDesignOptions)
        {
            DesignOption existingDesign = null;
            foreach (DesignOption d in availDesignOptions)
            {
                PerformanceLevel murLevel = null;
                //Find MUR perf level
                foreach (PerformanceLevel p in d.Option.PerformanceLevels)
                    if (p.Type.Name == "Minimum Upgrade")
                        murLevel = p;

                if (murLevel != null)
                {
                    if (murLevel.PhysicalPropertyTypeFilter == null)
                    {
                        if (!d.Selected)
                        {
                            MassSelect = true;
                            d.Selected = true;
                        }
                        break;
                    }
                    else
                    {
                        // The Existing option is looked up from the first option that needs it and
                        // reused for the rest of the list. If the case has no Existing design,
                        // nothing is selected.
                        if (existingDesign == null) //only find once
                        {
                            BEoptDesign existingBEoptDesign = Case.GetDesign(DesignTypeEnum.Existing);
                            if (existingBEoptDesign == null) break;
                            existingDesign = d.Option.GetCorrespondingExistingDesignOption(Case, existingBEoptDesign);
                        }
                        if (existingDesign.Option.GetPropertyValue(murLevel.PhysicalPropertyTypeFilter) == d.Option.GetPropertyValue(murLevel.PhysicalPropertyTypeFilter))
                        {
                            if (!d.Selected)
                            {
                                MassSelect = true;
                                d.Selected = true;
                            }
                            break;
                        }
                    }
                }
            }
        }
       
        /// <summary>
        /// Selects in each category the available option with a "Benchmark" performance level of the
        /// given date; categories with none keep their selections.
        /// </summary>
        public void SelectBenchmarkOption(string levelDate)
        {
            // MassSelect covers all categories, so the resulting sync and geometry refresh happen
            // once.
            MassSelect = true;
            foreach (Category c in BEoptProject.AllCategories)
            {
                // Levels without a type are skipped. The first matching available option in list
                // order wins.
                DesignOption benchmark = c.AvailableDesignOptionsForCategory(this, false).FirstOrDefault(d => d.Option.PerformanceLevels.Any(p => p.Type != null && p.Type.Name == "Benchmark" && p.PerformanceLevelDate == levelDate));
                if (benchmark == null) continue;
                foreach (DesignOption d in SelectedDesignOptionsInCategory(c)) d.Selected = false;
                benchmark.Selected = true;
            }
            MassSelect = false;
        }

        /// <summary>
        /// Applies three steps in order. It drops selections that are not available, then selects
        /// the first available non-None option if nothing is left, and only then falls back to a
        /// None option. It sets MassSelect when it changes anything but leaves clearing it to the
        /// caller.
        /// </summary>
        public void SelectFirstNonNoneOptionIfNoSelection(Category c)
        {
            // Availability includes non-measure options only when the project shows them. The same
            // list drives both the clean-up and the fallback choices.
            IList<DesignOption> availDesignOptions = c.AvailableDesignOptionsForCategory(this, BEoptProject.ShowNonMeasureOptions);

            // clean up invalid selections due to availability
            foreach (DesignOption option in SelectedDesignOptionsInCategory(c))
                if (availDesignOptions.Contains(option) == false)
                {
                    MassSelect = true;
                    option.Selected = false;
                }

            // Re-read after the clean-up, so a category whose only selection was unavailable is
            // refilled here.
            if (SelectedDesignOptionsInCategory(c).Count <= 0)
            {
                foreach (DesignOption option in availDesignOptions)
                {
                    if (option.Option.IsNone == false)
                    {
                        MassSelect = true;
                        option.Selected = true;
                        break;
                    }
                }
            }

            // if no non-none options selected
            if (SelectedDesignOptionsInCategory(c).Count <= 0)
            {
                // select a none option if it exists
                foreach (DesignOption option in availDesignOptions)
                {
                    // Reached only when the category has no available non-None option.
                    if (option.Option.IsNone == true)
                    {
                        MassSelect = true;
                        option.Selected = true;
                        break;
                    }
                }
            }
        
        }
        /// <summary>
        /// Builds the selection list a child design should take from this design. Results are
        /// applied by option ID, so the order of the returned list doesn't matter.
        /// </summary>
        public IList<DesignOption> FirstSelectedDesignOptionInEachCategory(BEoptDesign childDesign)
        {
            // Categories are keyed as group order × 10000 + category order; group 2, category 15
            // gives 20015. Keys stay distinct only while category display orders are below 10000.
            int prevCatNum = -1;
            IList<DesignOption> selOpts = new List<DesignOption>();
            //Find options selected in parent design
            foreach (DesignOption d in SelectedDesignOptions)
            {
                // SelectedDesignOptions is sorted by group and category, so each category's
                // entries are adjacent. If the first selection in a category is unavailable for
                // the child, the key isn't recorded and the next selection in that category can
                // still be taken.
                if (d.Option.Category.AvailableOptionsForCategory(childDesign, BEoptProject.ShowNonMeasureOptions).Contains(d.Option) &&
                    (d.Option.Category.Group.DisplayOrder * 10000 + d.Option.Category.DisplayOrder != prevCatNum))
                {
                    selOpts.Add(d);
                    prevCatNum = d.Option.Category.Group.DisplayOrder * 10000 + d.Option.Category.DisplayOrder;
                }
            }

            // The provide-type rules apply only in a nonzero analysis mode; mode 0 keeps one
            // option per category.
            if (Case.AnalysisModeID != 0)
            {
                //(Mutually exclusive) category provides: Choose first option only
                foreach (CategoryProvideType pt in BEoptProject.CategoryProvideTypes)
                {
                    Category provCat = null;
                    // Keeps the first non-None option whose category provides pt and removes every
                    // other non-None provider. j runs downward, so each RemoveAt leaves the lower
                    // indexes still to be visited unchanged.
                    for (int i = 0; i < selOpts.Count; i++)
                    {
                        if (selOpts[i].Option.Category.ProvideTypes.Contains(pt) &&
                            selOpts[i].Option.IsNone == false)
                        {
                            provCat = selOpts[i].Option.Category;
                            for (int j = selOpts.Count - 1; j >= 0; j--)
                            {
                                if (j != i)
                                {
                                    if (selOpts[j].Option.Category.ProvideTypes.Contains(pt) &&
                                        selOpts[j].Option.IsNone == false)
                                    {
                                        selOpts.RemoveAt(j);
                                    }
                                }
                            }
                        }
                    }

                    //Category type provides: If any of them are none, go through DesignOptions and replace all options provided by this type with none except the first non-none in case we need to come back to it (packages)
                    foreach(DesignOption o in DesignOptions)
                    {
                        // Scans all options, selected or not. When no non-None provider was kept,
                        // provCat is null and None options of every providing category are added.
                        if (o.Option.Category.ProvideTypes.Contains(pt) &&
                            o.Option.Category != provCat &&
                             o.Option.IsNone == true)
                        {
                            selOpts.Add(o);
                        }
                    }
                }

                // required: package is selected
                foreach (CategoryProvideType pt in BEoptProject.CategoryProvideTypes)
                {
                    // For provide types that need an option, ensure the list holds a non-None
                    // provider. If it has none, the first non-None provider selected in this
                    // design replaces the list's first entry from that category.
                    if (pt.RequiresOption == false) continue;

                    // search for a package
                    bool noneSelected = true;
                    for (int i = 0; i < selOpts.Count; i++)
                    {
                        if (selOpts[i].Option.Category.ProvideTypes.Contains(pt) == false)
                            continue;

                        // if a package is selected, move on
                        if (selOpts[i].Option.IsNone == false)
                        {
                            noneSelected = false;
                            break;
                        }
                    }

                    // if no package is selected...
                    if (noneSelected)
                    {
                        // Taken from this design's selections without checking availability for
                        // the child.
                        foreach (DesignOption o in SelectedDesignOptions)
                        {
                            // find the selected package...
                            if (o.Option.Category.ProvideTypes.Contains(pt) == false || o.Option.IsNone)
                                continue;

                            //Remove Existing Design Options from Same Category
                            for (int i = 0; i < selOpts.Count; i++)
                            {
                                if (selOpts[i].Option.CategoryId == o.Option.CategoryId)
                                {
                                    selOpts.RemoveAt(i);
                                    break;
                                }
                            }
                            selOpts.Add(o);
                            break;
                        }
                    }
                }
            }

            return selOpts;
        }

        /// <summary>
        /// Geometry comes from Optimization and Parametric designs, and from the Existing design in
        /// retrofit cases. In new-construction cases it comes from the Design-type design with the
        /// lowest display order. Other designs leave the case geometry untouched.
        /// </summary>
        public void RefreshGeometry()
        {
            // When do we need to refresh the geometry
            bool setGeometry = false;
            if (DesignType == DesignTypeEnum.Optimization || DesignType == DesignTypeEnum.Parametric) setGeometry = true;
            if (setGeometry == false && Case.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit && DesignType == DesignTypeEnum.Existing) setGeometry = true;
            if (setGeometry == false && Case.ApplicationType == BEoptCase.ApplicationTypeEnum.newConstruction && DesignType == DesignTypeEnum.Design)
            {
                //set geometry if it's the first design
                IList<BEoptDesign> designs = Case.GetDesigns(BEoptDesign.DesignTypeEnum.Design).OrderBy(des => des.DisplayOrder).ToList();
                if ((designs.Count > 0) && (this == designs[0])) setGeometry = true;
            }


            if (setGeometry)
            {
                // Geometry string
                string geom = String.Empty;

                // find all of the geometry-containing properties
                IList<int> catIDs = new List<int>(); // for checking when a category contains multiple options
                // Sorted by option display order only. In each rendering category, the selected
                // option with the lowest option display order supplies the properties.
                foreach (DesignOption d in SelectedDesignOptions.OrderBy(dopt => dopt.Option.DisplayOrder).ToList())
                {
                    if (d.Option.Category.AffectsRendering)
                    {
                        if (catIDs.Contains(d.Option.CategoryId) == false)
                        {
                            catIDs.Add(d.Option.CategoryId);
                            foreach (PhysicalProperty property in d.Option.Properties)
                            {
                                if (property.PhysicalPropertyType.XmlName != null)
                                {
                                    // Each entry starts with a line break, so a non-empty string
                                    // begins with one. A design with no such properties passes an
                                    // empty string.
                                    geom += System.Environment.NewLine + property.PhysicalPropertyType.XmlName + "|" + property.Value;
                                }
                            }
                        }
                    }
                }


                // The handler is called even when geom is empty, and the case is always flagged as
                // updated afterwards.
                Case.DwgGeo.GeometryAffectedHandler(geom);
                Case.GeometryUpdated = true;
            }
        }
        void RenameDesign()
        {
            // Names are set through the Name property, so the design is marked dirty again. Design
            // and other user types keep their names.
            switch (_designTypeCode)
            {
                case DesignTypeEnum.Reference:
                case DesignTypeEnum.Existing:
                case DesignTypeEnum.Optimization:
                case DesignTypeEnum.Parametric:
                case DesignTypeEnum.Start:
                    Name = _designTypeCode.ToString();
                    break;
                default:
                    //User-defined, keep name
                    break;
            }
        }

        public void ResetSelectedDesignOptions()
        {
            // Clearing through the setter runs a sync of its own before the per-category resets.
            SelectedDesignOptions = new List<DesignOption>();

            MassSelect = true;
            foreach (Category c in BEoptProject.AllCategories)
            {
                ResetSelectedDesignOptionsForCategory(c);
            }
            MassSelect = false;
        }

        public void ResetSelectedDesignOptionsForCategory(Category category)
        {
            // A design without a resolvable case is treated as new construction.
            BEoptCase.ApplicationTypeEnum appType = Case == null ? BEoptCase.ApplicationTypeEnum.newConstruction : Case.ApplicationType;

            IList<DesignOption> optionsInCategory = DesignOptionsInCategory(category);
            IList<DesignOption> availableOptions = category.AvailableDesignOptionsForCategory(this, BEoptProject.ShowNonMeasureOptions);
            foreach (DesignOption d in optionsInCategory)
            {
                // && binds tighter than ||, so the default ID is checked against the one matching
                // the case's application type.
                if ((appType == BEoptCase.ApplicationTypeEnum.newConstruction) && (d.Option.ID == category.NewConstructionDefaultOptionId) || (appType == BEoptCase.ApplicationTypeEnum.retrofit) && (d.Option.ID == category.RetrofitDefaultOptionId))
                {
                    if (availableOptions.Contains(d))
                    {
                        if (d.Selected == false) d.Selected = true;
                        continue;
                    }

                }
                // Every non-default option, and the default itself when it is unavailable, ends up
                // deselected. The refine step then picks a replacement.
                if (d.Selected == true) d.Selected = false;
            }

            // refine the selections
            SelectFirstNonNoneOptionIfNoSelection(category);
        }

        public override string ToString()
        {
            return String.Format("BEoptDesign, ID: {0}, Name: {1}",this.ID,this.Name);
        }

        public void SynchChildDesign(BEoptDesign ChildDesignToSynch = null) 
        {
            // With a non-null argument, only children of the same DesignType as it are synced.
            if (ChildDesigns == null) return;
            foreach (BEoptDesign child in ChildDesigns)
            {
                if (ChildDesignToSynch != null && child.DesignType != ChildDesignToSynch.DesignType) continue;

                child.MassSelect = true;
                // The setter sets and clears the child's MassSelect itself, so the child has
                // already been synced when this returns.
                child.SelectedDesignOptions = FirstSelectedDesignOptionInEachCategory(child);
                
                // A Reference child of an Existing-reference case gets Minimum Upgrade selections.
                // Every other child copies this design's sizing settings instead.
                if (child.DesignType == DesignTypeEnum.Reference && Case.ReferenceBuilding.Type == RefBldgType.Existing)
                {
                    child.SelectMURSoptions();  
                }
                else 
                {
                    child.CoolingSizeType = CoolingSizeType;
                    child.FixedCoolingSizeTons = FixedCoolingSizeTons;
                    child.HeatingSizeType = HeatingSizeType;
                    child.FixedHeatingSizekBtuh = FixedHeatingSizekBtuh;
                    child.SupplHeatingSizeType = SupplHeatingSizeType;
                    child.FixedSupplHeatingSizekBtuh = FixedSupplHeatingSizekBtuh;
                }
                
                // Set again only if SelectMURSoptions changed a selection. Clearing it then runs
                // the child's sync and geometry refresh.
                if (child.MassSelect)
                {
                    child.MassSelect = false;
                }

                // Retrofit evaluation type
                if (Case.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit)
                {
                    
                    if (child.DesignType == DesignTypeEnum.Reference && Case.ReferenceBuilding.Type == RefBldgType.Existing)
                    {
                        foreach(DesignOption o in child.DesignOptions)
                        {
                            IList<Option> s = SelectedOptionsInCategory(o.Option.Category);
                            // Parent's first selection in the category is s[0]. A None option
                            // equal to it is evaluated today. A child selection, or a non-None
                            // match of s[0], wears out. Anything else is evaluated today.
                            if (o.Option.IsNone && s.Count>0 && o.Option==s[0])
                                o.RetrofitEvalType = RetrofitEvalType.EvalToday;
                            else if (o.Selected || (s.Count>0 && o.Option==s[0]))
                                o.RetrofitEvalType = RetrofitEvalType.EvalWearOut;
                            else
                                o.RetrofitEvalType = RetrofitEvalType.EvalToday;
                                
                        }
                    }
                    else
                    {
                        foreach (DesignOption d in DesignOptions)
                        {
                            foreach (DesignOption cd in child.DesignOptions)
                            {
                                if (cd.Option == d.Option)
                                {
                                    // Any evaluation type other than EvalToday is copied as
                                    // EvalWearOut.
                                    cd.RetrofitEvalType = (d.RetrofitEvalType == RetrofitEvalType.EvalToday) ? RetrofitEvalType.EvalToday : RetrofitEvalType.EvalWearOut;
                                    break;
                                }
                            }
                        }
                    }
                }

            }
            
        }
        public void SynchPostRetrofitDesigns(Category cat, bool updateMutuallyExclusiveCategories = true)
        {
            // Only the Existing design drives post-retrofit designs; for any other design this
            // does nothing.
            if (DesignType != DesignTypeEnum.Existing) return;
            // Set all child (post-retrofit) designs to be the same (in terms of retrofit selection)
            foreach (BEoptDesign child in Case.Designs)
            {
                if (child.DesignType == DesignTypeEnum.Existing) continue;
                // Returns from the whole method, leaving every child unchanged, when the Existing
                // design has no selection in cat. Only its first selection is mirrored.
                if (SelectedOptionsInCategory(cat).Count == 0) return;
                Option sel = SelectedOptionsInCategory(cat)[0];
                
                IList<DesignOption> availOptions = cat.AvailableDesignOptionsForCategory(child, false);
                // Deselects every other selection in cat, without setting MassSelect first.
                foreach (DesignOption d in child.SelectedDesignOptionsInCategory(cat))
                {
                    if (d.Option != sel)
                        d.Selected = false;
                }
                foreach (DesignOption d in availOptions)
                {
                    if (d.Option == sel && d.Selected==false)
                    {
                        // This sets MassSelect on the child, which is cleared once the category
                        // selections are settled.
                        child.MassSelect = true;
                        d.Selected = true;
                    }
                }
                
                // If sel is unavailable for this child, a Minimum Upgrade option is tried, then
                // the fallback choice below.
                if (child.SelectedDesignOptionsInCategory(cat).Count == 0)
                    child.SelectMURSoption(availOptions);
                
                //Make sure at least one is selected
                child.SelectFirstNonNoneOptionIfNoSelection(cat);
                if (child.MassSelect)
                {
                    child.MassSelect = false;
                }

                //Apply to other categories and update Retrofit Evals
                if (updateMutuallyExclusiveCategories)
                {
                    foreach (CategoryProvideType pt in cat.ProvideTypes)
                        foreach (Category c in pt.Categories)
                        {
                            if (c == cat) continue;
                            // Recursion passes false, so categories reached this way do not
                            // cascade further. Each call walks every non-Existing design for its
                            // category.
                            SynchPostRetrofitDesigns(c, false);
                        }
                }
                
                // Retrofit Eval for available design options
                foreach (DesignOption d in cat.AvailableDesignOptionsForCategory(child, BEoptProject.ShowNonMeasureOptions))
                {

                    // Examples: an Existing None selection marks the child's None option
                    // EvalToday. A real Existing selection marks its matching option EvalWearOut,
                    // as it does any other selected option. All others are marked EvalToday.
                    if (d.Option.IsNone && sel.IsNone)
                    {
                        d.RetrofitEvalType = RetrofitEvalType.EvalToday;
                    }
                    else if (d.Option == sel && !d.Option.IsNone)
                    {
                        d.RetrofitEvalType = RetrofitEvalType.EvalWearOut;
                    }
                    else if (d.Selected)
                    {
                        d.RetrofitEvalType = RetrofitEvalType.EvalWearOut;
                    }
                    else
                    {
                        d.RetrofitEvalType = RetrofitEvalType.EvalToday;
                    }
                }
            }
        }

        /// <summary>
        /// Checks only the first selection of each other category sharing a provide type with cat,
        /// and needs each of them to have one. A category with no provide types returns true.
        /// </summary>
        public bool AllSelectedOptionsInCategoryProvidesAreNone(Category cat)
        {
            foreach (CategoryProvideType pt in cat.ProvideTypes)
            {
                foreach (Category c in pt.Categories)
                {
                    if (c == cat) continue;
                    if (!SelectedDesignOptionsInCategory(c)[0].Option.IsNone)
                        return false;
                }
            }
            return true;
        }
        
        public void RefreshChildDesigns()
        {
            // Cleared before the type check, so Start and Reference designs end up with an empty
            // child list.
            if (ChildDesigns == null) ChildDesigns = new List<BEoptDesign>();
            else ChildDesigns.Clear();

            if (DesignType == DesignTypeEnum.Start || DesignType==DesignTypeEnum.Reference)
                return;

            // The Reference design becomes a child in three cases. The reference is a user design
            // with this design's name. The reference is Existing and this is the Existing design.
            // The reference type has the zero value and this is an Optimization or Parametric
            // design.
            if (Case.ReferenceBuilding!=null)
            {
                // Add the reference building
                if ((Case.ReferenceBuilding.Type == RefBldgType.UserDesign) && (Case.ReferenceBuilding.Name == Name) ||
                    (Case.ReferenceBuilding.Type == RefBldgType.Existing) && (DesignType == DesignTypeEnum.Existing) ||
                    ((Case.ReferenceBuilding.Type == default(RefBldgType)) && ((DesignType == DesignTypeEnum.Optimization) || (DesignType == DesignTypeEnum.Parametric)))
                   )
                {
                    // Only the first Reference design in the case is attached; the same applies to
                    // Start below.
                    BEoptDesign refDesign = Case.Designs.Where(d => d.DesignType == DesignTypeEnum.Reference).FirstOrDefault();
                    if ((refDesign!=null) && (!ChildDesigns.Contains(refDesign)))
                    {
                        ChildDesigns.Add(refDesign);
                    }
                }
            }

            if (DesignType == DesignTypeEnum.Optimization) // Add the starting design
            {
                BEoptDesign startDesign = Case.Designs.Where(d => d.DesignType == DesignTypeEnum.Start).FirstOrDefault();
                if ((startDesign != null) && (!ChildDesigns.Contains(startDesign)))
                {
                    ChildDesigns.Add(startDesign);
                }
            }

            //Refresh child datasets
            if (ChildDesigns.Count > 0)
            {
                // Children are synced as soon as they are attached.
                SynchChildDesign();
            }
        }

        public bool ResetRelatedCategoryProvideOptions(Category cat, bool ForceReset = false)
        {
            bool categoryReset = false;
            // We skip resetting related options for the starting design or if there are no category provides (it multiples well)
            if (cat.ProvideTypes.Count == 0 || DesignType == DesignTypeEnum.Start) return categoryReset;
            if (DesignType == DesignTypeEnum.Optimization || DesignType == DesignTypeEnum.Parametric)
            {
                if (ForceReset == false) return categoryReset;
            }

            // Reset the design options!
            // This design must at least contain options from ALL categories (none options are provided for non-new construction options)

            // categories of all options
            IList<Category> otherCategories = BEoptProject.AllCategories.Where(c => c.Group == cat.Group && c != cat).ToList();


            // otherCategories holds only categories in cat's group. Categories of other groups
            // that share a provide type are not touched.
            foreach (CategoryProvideType pt in cat.ProvideTypes)
            {
                bool noOtherCatSelected = false;
                bool otherOptionSelectedInPack = false;
                // noOtherCatSelected is true only when pt requires an option and cat's None option
                // is selected in this design.
                if (pt.RequiresOption)
                {
                    foreach (DesignOption dsnOption in this.DesignOptions)
                    {
                        if (dsnOption.Option.CategoryId == cat.ID && dsnOption.Selected)
                        {
                            if (dsnOption.Option.IsNone)
                            {
                                noOtherCatSelected = true;
                            }
                        }
                    }
                }
                foreach (Category c in otherCategories)
                {
                    foreach (CategoryProvideType pt2 in c.ProvideTypes)
                    {
                        if (pt2 == pt)
                        {

                            foreach (DesignOption dsnOption in this.DesignOptions)
                            {
                                if (dsnOption.Option.CategoryId == c.ID)
                                {
                                    // Handles the case where cat has given up its option for a
                                    // required provide type. The first non-None option met in a
                                    // sharing category is selected, and None options seen before
                                    // it are deselected. After that, the flag sends every later
                                    // option to the other branch.
                                    if (noOtherCatSelected && otherOptionSelectedInPack == false)
                                    {
                                        if (dsnOption.Option.IsNone)
                                        {
                                            if (dsnOption.Selected == true)
                                            {
                                                this.MassSelect = true; // avoid re-recalculating
                                                dsnOption.Selected = false;
                                            }
                                        }
                                        else
                                        {
                                            if (dsnOption.Selected != true)
                                            {
                                                this.MassSelect = true; // avoid re-recalculating
                                                dsnOption.Selected = true;
                                            }
                                            otherOptionSelectedInPack = true;
                                        }
                                    }
                                    else
                                    {
                                        // Sets the category to None: its None option selected, its
                                        // other options deselected. This keeps providers mutually
                                        // exclusive.
                                        if (dsnOption.Option.IsNone)
                                        {
                                            if (dsnOption.Selected != true)
                                            {
                                                this.MassSelect = true; // avoid re-recalculating

                                                dsnOption.Selected = true;
                                            }
                                        }
                                        else
                                        {
                                            if (dsnOption.Selected)
                                            {
                                                this.MassSelect = true; // avoid re-recalculating
                                                dsnOption.Selected = false;
                                            }
                                        }
                                    }

                                }
                            }
                            // Reported as reset whenever a sharing category exists, even if no
                            // selection changed.
                            categoryReset = true;
                        }
                    }
                }
            }
            // MassSelect was set only if a selection changed, so one sync runs only then.
            if (MassSelect)
            {
                this.MassSelect = false;
            }
            return categoryReset;
        }

        public void Save()
        {
            // Enums are stored as their integers and HasOutput as "1" or "0". Fixed sizes use the
            // invariant culture, so 2.5 is written with a dot. A null size gives a null value.
            List<Tuple<string, string>> propVals = new List<Tuple<string, string>>() 
            {
                Tuple.Create("CaseID", CaseID.ToString()),
                Tuple.Create("DisplayOrder", _displayOrder.ToString()),
                Tuple.Create("DesignTypeID", ((int)_designTypeCode).ToString()), 
                Tuple.Create("DesignName", _name),
                Tuple.Create("HasOutput", _hasOutput ? "1" : "0"),
                Tuple.Create("CoolingSizeType", ((int)_coolingSizeType).ToString()),
                Tuple.Create("HeatingSizeType", ((int)_heatingSizeType).ToString()),
                Tuple.Create("SupplHeatingSizeType", ((int)_supplHeatingSizeType).ToString()),
                Tuple.Create("FixedCoolingSizeTons", _fixedCoolingSizeTons?.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create("FixedHeatingSizekBtuh", _fixedHeatingSizekBtuh?.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create("FixedSupplHeatingSizekBtuh", _fixedSupplHeatingSizekBtuh?.ToString(System.Globalization.CultureInfo.InvariantCulture)),
            };

            // The design's own fields are written before its options.
            base.Save(propVals);

            foreach (DesignOption d in DesignOptions)
                d.Save();
        }

        public void AnalysisModeChangedHandler(object sender, EventArgs e)
        {
            // Returning to mode 0 keeps only the first selected option per category, in
            // DesignOptions order. One sync runs at the end.
            if (Case.AnalysisModeID == 0)
            {
                //Deselect all but one option per category
                MassSelect = true;
                foreach (Category cat in BEoptProject.AllCategories)
                {
                    var catOpts = this.DesignOptions.Where(catOptions => catOptions.Option.CategoryId == cat.ID && catOptions.Selected == true);
                    if (catOpts.Count() > 1)
                    {
                        foreach (DesignOption opt in catOpts.Skip(1))
                        {
                            opt.Selected = false;
                        }
                    }
                }
                MassSelect = false;
            }
        }
    }
}
