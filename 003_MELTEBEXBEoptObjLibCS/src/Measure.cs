/*
 * Represents one measure, which applies an action in a category and moves a design from a before
 * option to an after option. When the measure is new, the constructor seeds its economic
 * properties from the action's defaults. The state setters for dirty, new, deleted, library and
 * project flags push changes down to those properties, and some also mark user-defined options
 * dirty. The category, action and options are cached lookups through BEoptProject and Category,
 * keyed by the stored IDs. Save writes the measure's row first, then either removes the measure
 * from its category or saves each property.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.ObjLibCS
{
	public class Measure : DBLibraryIsolatedObject
	{
		#region fields

		private const string _tableName = "Measure";
		private readonly int _categoryId;
		private readonly IList<EconomicProperty> _econProperties = new List<EconomicProperty>();
		private readonly int _actionId;

		private Guid _beforeOptionId;
		private Guid _afterOptionId;

		private Category _category;
		private Action _action;
		private Option _beforeOption;
		private Option _afterOption;

		#endregion

		#region constructors

		public Measure(Guid id, bool isInLibrary, bool isInProject, int catID, Guid beforeOptID, Guid afterOptID, int actionID)
			: base(id, isInLibrary, isInProject, _tableName)
		{
			_categoryId = catID;
			_beforeOptionId = beforeOptID;
			_afterOptionId = afterOptID;
			_actionId = actionID;
			_econProperties = new List<EconomicProperty>();

			if (IsNew)
			{
				// Create multipliers
				var actionEconProperties = 
					(from act in BEoptProject.AllActions
					where act.ActionId == actionID
					from ap in act.DefaultEcoProperties
						where ap.ActionId == act.ActionId
					select ap).ToList();

				// Each default becomes a new EconomicProperty with an empty Guid. It is owned by
				// this measure, with its parent type set to Measure and no option.
				foreach (var c in actionEconProperties.Select(s => new EconomicProperty(Guid.Empty, s.EconomicPropertyTypeId, s.Value, IsInLibrary, IsInProject, ID, ParentPropertyType.Measure, null, this)))
				{
					_econProperties.Add(c);
				}
			}
		}

		#endregion

		#region accessors/mutators

		/// <summary>
		/// Setting true also marks the user-defined after option and before option dirty, but only
		/// when neither option is already dirty. This assumes AfterOption resolves; BeforeOption
		/// may be null.
		/// </summary>
		public new bool IsDirty
		{
			get { return base.IsDirty; } 
			internal set 
            {
				base.IsDirty = value;
				if(value && !(AfterOption.IsOptionDirty || (BeforeOption != null && BeforeOption.IsOptionDirty)))
				{
					// mark custom options dirty		
					if(AfterOption.IsUserDefined) AfterOption.IsDirty = true;
                    if(BeforeOption != null && BeforeOption.IsUserDefined) BeforeOption.IsDirty = true;
				}
			}
		}

		public new bool IsNew
		{
			get { return base.IsNew; }
			internal set 
            { 
                base.IsNew = value;
				if(value && !(AfterOption.IsOptionDirty || (BeforeOption != null && BeforeOption.IsOptionDirty)))
				{
					// mark custom options dirty
					if(AfterOption.IsUserDefined) AfterOption.IsDirty = true;
                    if(BeforeOption != null && BeforeOption.IsUserDefined) BeforeOption.IsDirty = true;
				}
			}
		}

		/// <summary>
		/// Setting true cascades to every economic property, marking each deleted and
		/// deleted-by-parent. Setting false clears only the measure's own flag.
		/// </summary>
		public new bool IsDeleted
		{
			get { return base.IsDeleted; }
			set 
            {
				base.IsDeleted = value;
				if(value && !(AfterOption.IsOptionDirty || (BeforeOption != null && BeforeOption.IsOptionDirty)))
				{
					// mark custom options dirty
					if(AfterOption.IsUserDefined) AfterOption.IsDirty = true;
                    if (BeforeOption != null && BeforeOption.IsUserDefined) BeforeOption.IsDirty = true;
				}

				// set multiplier properties deleted (for performance, doesn't call set {} function
				if (base.IsDeleted)
				{	
					foreach (EconomicProperty prop in EconProperties)
					{
						prop.IsDeleted = true;
						prop.IsDeletedByParent = true;
					}
				}
			}
		}

		/// <summary>
		/// Only properties whose flag differs are updated, so that unchanged properties are not
		/// touched.
		/// </summary>
		public new bool IsInLibrary
		{
			get { return base.IsInLibrary; }
			set 
            { 
                base.IsInLibrary = value;
				foreach (EconomicProperty ep in EconProperties.Where(ep => ep.IsInLibrary != IsInLibrary)) 
                {
                    ep.IsInLibrary = IsInLibrary; 
                }
			}
		}

		public new bool IsInProject
		{
			get { return base.IsInProject; }
			set 
            { 
                base.IsInProject = value;
				foreach (EconomicProperty ep in EconProperties.Where(ep => ep.IsInProject != IsInProject)) 
                {
                    ep.IsInProject = IsInProject; 
                }
			}
		}

		/// <summary>
		/// Every property is marked dirty even when its SaveToLibrary value already matched. This
		/// makes the next save rewrite all of them.
		/// </summary>
		public new bool SaveToLibrary
		{
			get { return base.SaveToLibrary; }
			set 
            { 
                base.SaveToLibrary = value; 
				foreach (EconomicProperty ep in EconProperties) 
                {
					if(ep.SaveToLibrary != SaveToLibrary) ep.SaveToLibrary = SaveToLibrary;
					ep.IsDirty = true;
				}
			}
		}

		public new bool SaveToProject
		{
			get { return base.SaveToProject; }
			set 
            { 
                base.SaveToProject = value; 
				foreach (EconomicProperty ep in EconProperties) 
                {
					if(ep.SaveToProject != SaveToProject) ep.SaveToProject = SaveToProject;
					ep.IsDirty = true;
				}
			}
		}

        public Guid BeforeOptionId
		{
			get { return _beforeOptionId; }
			// Setting an ID also clears the cached option, so BeforeOption and AfterOption look up
			// the new option.
			set { IsDirty = true; _beforeOptionId = value; _beforeOption = null; }
		}
        public Guid AfterOptionId
		{
			get { return _afterOptionId; }
			set { IsDirty = true; _afterOptionId = value; _afterOption = null; }
		}

        public IList<EconomicProperty> EconProperties { get { return _econProperties; } }

		#endregion

		#region object overrides

		public override string ToString()
		{
			return Name;
		}

		#endregion

		#region accessors

		public int CategoryId { get { return _categoryId; } }
		public int ActionId { get { return _actionId; } }

		/// <summary>
		/// Returns -1 when ActionId is 0 or no action matches.
		/// </summary>
		public int ActionTypeId
		{
			get { return Action == null ? -1 : Action.ActionTypeId; }
		}

		/// <summary>
		/// The prefix depends on whether the action type is retrofit. The action type ID then picks
		/// the wording. For type 1 with before option "B", the name is [New Const]  &lt;type&gt;
		/// "B". In the default branch, with both options set, it is &lt;type&gt; from "B" to "A".
		/// With only the before option, it is &lt;type&gt; "B".
		/// </summary>
		public string Name 
		{
			get
			{
				if (Action == null) return "No Action";
				var retrofitPrefix = "[New Const]  ";
				if (Action.ActionType.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit) retrofitPrefix = "[Retrofit]  ";

				// ActionTypes that use only After
				if (Action.ActionType.ActionTypeId == 6 || //None, Remove, Replace Actions
					Action.ActionType.ActionTypeId == 3 || //Provide Actions
					Action.ActionType.ActionTypeId == 2) //Add Actions
				{					
					return retrofitPrefix + Action.ActionType.Name;
				}
				// ActionTypes that use only Before
                if (Action.ActionType.ActionTypeId == 4 || //Subtract Action
				     Action.ActionType.ActionTypeId == 7 || //Acquire Actions
				     Action.ActionType.ActionTypeId == 5) //Disconnect Actions
                {
                    // These branches and the type 1 branch read BeforeOption.Name, so they need a
                    // resolvable before option.
                    return retrofitPrefix + Action.ActionType.Name + " from \"" + BeforeOption.Name + "\"";
				}
				if (Action.ActionType.ActionTypeId == 1) return retrofitPrefix + Action.ActionType.Name + " \"" + BeforeOption.Name + "\"";

				return retrofitPrefix + Action.ActionType.Name + " " + (BeforeOption == null || AfterOption == null ? String.Empty : "from ")
				       + (BeforeOption == null ? String.Empty : "\"" + BeforeOption.Name + "\"")
				       + (BeforeOption == null || AfterOption == null ? String.Empty : " to ")
				       + (AfterOption == null ? String.Empty : "\"" + AfterOption.Name + "\"");
			}
		}
		public Category Category 
		{
			get
			{
				if (_category == null) {
					_category = (from c in BEoptProject.AllCategories where c.ID == CategoryId select c).FirstOrDefault();
				}
				return _category;
			}
		}
		/// <summary>
		/// An ActionId of 0 means no action: null is returned without a lookup.
		/// </summary>
		public Action Action 
		{
			get 
			{
                if (_action == null && ActionId != 0) 
                {
					_action = (from a in Category.Actions where a.ActionId == ActionId select a).FirstOrDefault();
				}
				return _action;
			}
		}
		/// <summary>
		/// An empty Guid means no option, so null is returned without searching Category.Options.
		/// </summary>
		public Option BeforeOption 
		{
			get 
			{ 
                if (_beforeOption == null && BeforeOptionId != Guid.Empty) 
                {
                    _beforeOption = (from o in Category.Options where o.ID == BeforeOptionId select o).FirstOrDefault();
				}
				return _beforeOption; 
			}
		}
		public Option AfterOption 
		{
			get 
			{
                if (_afterOption == null && _afterOptionId != Guid.Empty) 
                {
                	_afterOption = (from o in Category.Options where o.ID == AfterOptionId select o).FirstOrDefault();
				}
				return _afterOption; 
			}
		}

		/// <summary>
		/// Returns true iff the measure is used in a case that has an estimate
		/// </summary>
		public bool UsedInCaseWithOutput
		{
			// Throws when there is no after option. Without a before option, the measure counts as
			// new construction. With one, the before option must be used in an existing design and
			// the after option in a non-existing design.
			get
			{	
				if (AfterOption == null) throw new Exception("Missing After Option");
				if (BeforeOption == null && AfterOption.UsedInNewConstructionCaseWithOutput) return true; // new construction
				if (BeforeOption != null && BeforeOption.UsedInExistingDesignWithOutput && AfterOption.UsedInNonExistingDesignWithOutput) return true; // retrofit
				return false;
			}
		}

		#endregion

		#region utils

		/// <summary>
		/// Sums two parts. Material costs come from the after option's cost properties and apply
		/// only when an action exists: each adds AfterMultiplier × value × m × material multiplier,
		/// less BeforeMultiplier × value × m for each before-option property of the same type.
		/// Labor costs come from this measure's own properties. For example, a property with value
		/// 2, after-option physical value 100, before-option value 50, m = 1 and multipliers of 1
		/// gives 200 − 100 = 100.
		/// </summary>
		public float CalculateLinkingGroupTotalCost(PropertyLinkingGroup linkingGroup, Simulation sim, float EfficiencyMaterialCostMultiplier, float EfficiencyLaborCostMultiplier, float PVMaterialCostMultiplier, float PVLaborCostMultiplier)
		{
			float Cost = 0;
			// A null linkingGroup includes every material cost, and every labor cost in the loop
			// below.
			foreach (EconomicProperty cost in AfterOption.CostEconProperties.Where(p => p.Type.LinkingGroup == linkingGroup || linkingGroup == null).ToList())
			{
				var costMaterialMultiplier = EfficiencyMaterialCostMultiplier;
				// Properties from the PV category use the PV multipliers instead of the efficiency
				// ones.
				if (BEoptProject.PVCategory.ID == cost.Option.CategoryId) costMaterialMultiplier = PVMaterialCostMultiplier;
				// m is a per-type factor supplied by the simulation and is applied to both the
				// after and before terms.
				float m = sim.GetCostMultiplierForEconPropType(cost.Type);
				if (Action != null) 
                {
					Cost += Action.ActionType.AfterMultiplier * cost.Value * m * costMaterialMultiplier;
					if(BeforeOption != null)
					{
						// These exist only in DB properties at project level
						foreach (EconomicProperty ep in BeforeOption.EconProperties.Where(ep => ep.Type == cost.Type).ToList()) 
						{
							Cost -= Action.ActionType.BeforeMultiplier * ep.Value * m * costMaterialMultiplier;
						}
					}
				}
			}
			foreach (EconomicProperty p in EconProperties.Where(p => p.Type.LinkingGroup == linkingGroup || linkingGroup == null).ToList())
			{
				var costLaborMultiplier = EfficiencyLaborCostMultiplier;
				if (BEoptProject.PVCategory.ID == p.Measure.CategoryId) costLaborMultiplier = PVLaborCostMultiplier;
				// Used for multiplier
				var m = sim.GetCostMultiplierForEconPropType(p.Type);

				var laborOnlyPropertyTypeMultiplier = p.Type.PhysicalPropertyTypeMultiplier;

				if (laborOnlyPropertyTypeMultiplier != null)
				{
					Cost += p.Value * AfterOption.FloatPropertyValueForPropertyType(laborOnlyPropertyTypeMultiplier) * m * costLaborMultiplier; // p.Value is the multiplier
					if (BeforeOption != null && Action != null) 
                    {
						Cost -= Action.ActionType.BeforeMultiplier * p.Value * BeforeOption.FloatPropertyValueForPropertyType(laborOnlyPropertyTypeMultiplier) * m * costLaborMultiplier;
					}
				}
				else 
                {
					// Without a physical multiplier, the value is a flat labor cost, and no
					// before-option amount is subtracted.
					Cost += p.Value * m * costLaborMultiplier;
				}
			}
			return Cost;
		}

		//useful for copying with ExactCopy or bypassing constructor options
		public Measure DeepCopy(bool ExactCopy = false)
		{
			// An exact copy keeps the ID, new flag and dirty flag. Otherwise the copy gets an
			// empty Guid, is added to the category's Measures, and is marked new.
			Guid myID = ExactCopy ? ID : Guid.Empty;
			var newMeasure = new Measure(myID, IsInLibrary, IsInProject, CategoryId, BeforeOptionId, AfterOptionId, ActionId);
			if (!ExactCopy) Category.Measures.Add(newMeasure);
			// This goes through the IsNew setter, so a copy marked new also marks user-defined
			// options dirty.
			newMeasure.IsNew = !ExactCopy || IsNew;
			newMeasure.SaveToLibrary = SaveToLibrary;
			newMeasure.SaveToProject = SaveToProject;
			if (ExactCopy) newMeasure.IsDirty = IsDirty;

			// The constructor may already have seeded action defaults, so they are cleared and the
			// copy takes exactly the source's properties.
			newMeasure.EconProperties.Clear();
			foreach (EconomicProperty p in EconProperties)
			{
				// Each property is deep-copied with no option and with the new measure as its
				// owner.
				var ep = p.DeepCopy(ExactCopy, null, newMeasure);
				newMeasure.EconProperties.Add(ep);
			}

			return newMeasure;
		}

		#endregion

		#region data methods

		public void Save()
		{
			// Captured before the base Save so the branch below acts on the flag as it was when
			// Save was called.
			var deletedFlag = IsDeleted;

			Save(new List<Tuple<string, string>>
			         {
			         	Tuple.Create("CategoryID", _categoryId.ToString()),
			         	Tuple.Create("BeforeOptionGUID", _beforeOptionId.ToString()),
			         	Tuple.Create("AfterOptionGUID", _afterOptionId.ToString()),
						Tuple.Create("ActionID", ActionId == 0 ? String.Empty : ActionId.ToString())
			         }, ID);

			if (deletedFlag)
			{
				// A deleted measure leaves its category's list, and its properties are not saved
				// individually here.
				Category.Measures.Remove(this);
			}
			else
			{
				// Iterating from the end keeps indices valid if a property's Save removes it from
				// this list.
				for (int i = _econProperties.Count - 1; i >= 0; i--)
				{
					_econProperties[i].Save();
				}
			}
		}

		#endregion
	}
}
