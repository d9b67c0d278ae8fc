/*
 * Stores one economic value that belongs to a parent option, measure or action, as chosen by
 * ParentPropType. Type is resolved lazily across all categories' EconomicPropertyTypes, and the
 * parent Option, Measure or Action is then looked up by id inside Type.Category, so Type has to
 * resolve first. The Value, IsDeleted and IsNew setters also mark the parent option or measure
 * dirty, and Value and IsDeleted refuse changes while the parent is used in a case with output,
 * unless this property is new. Save writes the row and then drops a deleted property from its
 * parent's EconProperties.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
	using MELTEBEX.BEopt;
	using MELTEBEX.BEopt.BEoptCommon;
	using System;
	using System.Collections.Generic;
	using System.Linq;

	public class EconomicProperty : DBLibraryIsolatedObject
	{
		private const string _tableName = "EconomicProperty";

		private float _value;

		private Guid _optionId;

		private ObjLibCS.Action _action;

		private Option _option;

		private Measure _measure;

		private EconomicPropertyType _type;

		public bool SelectInLibraryDB;

		public bool SelectInProjectDB;

		/// <summary>
		/// Set during an exact DeepCopy so that setting IsNew on the copy does not mark the parent
		/// dirty.
		/// </summary>
		internal bool MakingDeepCopy;

		public int ActionId
		{
			get;
			private set;
		}

		public bool IsDeleted
		{
			get
			{
				return base.IsDeleted;
			}
			set
			{
				// Only deleting is blocked while locked; undeleting is always allowed and also
				// clears IsDeletedByParent.
				if ((this.UsedInCaseWithOutput && !this.IsNew) & value)
				{
					throw new Exception(BEoptProject.OptionLockedMsg);
				}
				base.IsDeleted = value;
				if (!value)
				{
					this.IsDeletedByParent = false;
				}
				// The option's dirty flag is set with SuppressUserDefinedCheck on and switched
				// back off afterwards. Only a delete marks an option parent dirty, but a measure
				// parent is marked dirty on any assignment.
				if (value && this.ParentPropType == ParentPropertyType.Option)
				{
					this.Option.SuppressUserDefinedCheck = true;
					this.Option.IsDirty = true;
					this.Option.SuppressUserDefinedCheck = false;
				}
				if (this.ParentPropType == ParentPropertyType.Measure)
				{
					this.Measure.IsDirty = true;
				}
			}
		}

		public bool IsDeletedByParent
		{
			get;
			set;
		}

		public bool IsNew
		{
			get
			{
				return base.IsNew;
			}
			set
			{
				base.IsNew = value;
				if (value && !this.MakingDeepCopy)
				{
					if (this.ParentPropType == ParentPropertyType.Option)
					{
						this.Option.SuppressUserDefinedCheck = true;
						this.Option.IsDirty = true;
						this.Option.SuppressUserDefinedCheck = false;
					}
					if (this.ParentPropType == ParentPropertyType.Measure)
					{
						this.Measure.IsDirty = true;
					}
				}
			}
		}

		public Option Option
		{
			get
			{
				// An empty OptionId returns null without searching; a found option is cached until
				// NullOutParent clears it.
				if (this._option == null && this.OptionId != Guid.Empty)
				{
					this._option = this.Type.Category.Options.Where<Option>((Option o) => o.ID == this.OptionId).FirstOrDefault<Option>();
				}
				return this._option;
			}
		}

		public Guid OptionId
		{
			get
			{
				return this._optionId;
			}
			set
			{
				this.IsDirty = true;
				this._optionId = value;
			}
		}

		public ParentPropertyType ParentPropType
		{
			get;
			private set;
		}

		public int EconomicPropertyTypeId
		{
			get;
			private set;
		}

		public Guid MeasureId
		{
			get;
			private set;
		}

		/// <summary>
		/// An action parent, or no parent, never counts as used, so those properties are never
		/// locked.
		/// </summary>
		public bool UsedInCaseWithOutput
		{
			get
			{
				if (this.ParentPropType == ParentPropertyType.Option && this.Option.UsedInCaseWithOutput)
				{
					return true;
				}
				if (this.ParentPropType == ParentPropertyType.Measure && this.Measure.UsedInCaseWithOutput)
				{
					return true;
				}
				return false;
			}
		}

		public float Value
		{
			get
			{
				return this._value;
			}
			set
			{
				// Allowed when the parent is unused or this property is new; otherwise it throws
				// OptionLockedMsg and the value is left unchanged.
				if (!this.UsedInCaseWithOutput || this.IsNew)
				{
					this.IsDirty = true;
					this._value = value;
					if (this.ParentPropType == ParentPropertyType.Option)
					{
						this.Option.SuppressUserDefinedCheck = true;
						this.Option.IsDirty = true;
						this.Option.SuppressUserDefinedCheck = false;
					}
					if (this.ParentPropType == ParentPropertyType.Measure)
					{
						this.Measure.IsDirty = true;
					}
					return;
				}
				throw new Exception(BEoptProject.OptionLockedMsg);
			}
		}

		public EconomicPropertyType Type
		{
			get
			{
				if (this._type == null)
				{
					// Searches every category's economic property types for the first with this id
					// and caches it; if none matches, Option, Measure and Action cannot be
					// resolved.
					this._type = (
						from a in (
							from c in BEoptProject.AllCategories
							from t in c.EconomicPropertyTypes
							select new { c = c, t = t }).Where(a => a.t.EconomicPropertyTypeId == this.EconomicPropertyTypeId)
						select a.t).FirstOrDefault<EconomicPropertyType>();
				}
				return this._type;
			}
		}

		public Measure Measure
		{
			get
			{
				if (this._measure == null && this.MeasureId != Guid.Empty)
				{
					this._measure = this.Type.Category.Measures.Where<Measure>((Measure m) => m.ID == this.MeasureId).FirstOrDefault<Measure>();
				}
				return this._measure;
			}
		}

		public static float InfiniteLifetimeValue = 999f;

		public ObjLibCS.Action Action
		{
			get
			{
				if (this._action == null && this.ActionId != 0)
				{
					this._action = this.Type.Category.Actions.Where<ObjLibCS.Action>((ObjLibCS.Action a) => a.ActionId == this.ActionId).FirstOrDefault<ObjLibCS.Action>();
				}
				return this._action;
			}
		}

		/// <summary>
		/// Builds an action-owned property: parentId is the action id, and the option and measure
		/// ids stay empty.
		/// </summary>
		public EconomicProperty(Guid id, int typeID, float value, bool isInLibrary, bool isInProject, int parentId, ParentPropertyType parentType) : base(id, isInLibrary, isInProject, "EconomicProperty")
		{
			this.EconomicPropertyTypeId = typeID;
			this._value = value;
			this.ParentPropType = parentType;
			this.ActionId = parentId;
			this._optionId = Guid.Empty;
			this.MeasureId = Guid.Empty;
			this.IsDeletedByParent = false;
		}

		/// <summary>
		/// Option and measure parents are told apart by parentType; a supplied parent object is
		/// cached only when its ID equals parentId, otherwise the later lookup finds it by id.
		/// </summary>
		public EconomicProperty(Guid id, int typeID, float value, bool isInLibrary, bool isInProject, Guid parentId, ParentPropertyType parentType, Option newOption = null, Measure newMeasure = null) : base(id, isInLibrary, isInProject, "EconomicProperty")
		{
			this.EconomicPropertyTypeId = typeID;
			this._value = value;
			this.ParentPropType = parentType;
			this.IsDeletedByParent = false;
			if (parentType == ParentPropertyType.Option)
			{
				this._optionId = parentId;
				this.MeasureId = Guid.Empty;
				this.ActionId = 0;
				if (newOption != null && newOption.ID == parentId)
				{
					this._option = newOption;
				}
			}
			if (parentType == ParentPropertyType.Measure)
			{
				this.MeasureId = parentId;
				this._optionId = Guid.Empty;
				this.ActionId = 0;
				if (newMeasure != null && newMeasure.ID == parentId)
				{
					this._measure = newMeasure;
				}
			}
		}

		/// <summary>
		/// An exact copy keeps the ID, IsNew and IsDirty and does not dirty the parent; any other
		/// copy gets an empty ID and IsNew true, which marks its parent dirty. A supplied newOption
		/// or newMeasure moves the copy to that parent, while an action-owned copy keeps ActionId.
		/// </summary>
		public EconomicProperty DeepCopy(bool ExactCopy = false, Option newOption = null, Measure newMeasure = null)
		{
			this.MakingDeepCopy = ExactCopy;
			Guid copyId = ExactCopy ? base.ID : Guid.Empty;
			EconomicProperty economicProperty;
			if (this.ParentPropType == ParentPropertyType.Option)
			{
				economicProperty = new EconomicProperty(copyId, this.EconomicPropertyTypeId, this.Value, base.IsInLibrary, base.IsInProject, newOption == null ? this.OptionId : newOption.ID, this.ParentPropType, newOption, null);
			}
			else if (this.ParentPropType == ParentPropertyType.Measure)
			{
				economicProperty = new EconomicProperty(copyId, this.EconomicPropertyTypeId, this.Value, base.IsInLibrary, base.IsInProject, newMeasure == null ? this.MeasureId : newMeasure.ID, this.ParentPropType, null, newMeasure);
			}
			else
			{
				economicProperty = new EconomicProperty(copyId, this.EconomicPropertyTypeId, this.Value, base.IsInLibrary, base.IsInProject, this.ActionId, this.ParentPropType);
			}
			economicProperty.MakingDeepCopy = ExactCopy;
			economicProperty.IsNew = (!ExactCopy ? true : this.IsNew);
			economicProperty.SaveToLibrary = base.SaveToLibrary;
			economicProperty.SaveToProject = base.SaveToProject;
			if (ExactCopy)
			{
				economicProperty.IsDirty = base.IsDirty;
			}
			economicProperty.MakingDeepCopy = false;
			this.MakingDeepCopy = false;
			return economicProperty;
		}

		/// <summary>
		/// Drops only the cached parent objects; the ids stay, so the next read looks the parent up
		/// again through Type.Category.
		/// </summary>
		public void NullOutParent()
		{
			this._option = null;
			this._measure = null;
		}

		public void Save()
		{
		    bool isDeleted = this.IsDeleted;
		    // A property with no parent type is never written.
		    if (this.ParentPropType == ParentPropertyType.None)
		    {
		        return;
		    }
		    // An ActionId of 0 is written as an empty string, and Value is formatted with the
		    // invariant culture, so 1.5 is stored as "1.5" in every locale.
		    base.Save(new List<Tuple<string, string>>()
		    {
		        Tuple.Create<string, string>("EconomicPropertyTypeID", this.EconomicPropertyTypeId.ToString()), 
		        Tuple.Create<string, string>("OptionGUID", this.OptionId.ToString()), 
		        Tuple.Create<string, string>("ActionID", this.ActionId == 0 ? string.Empty : this.ActionId.ToString()), 
		        Tuple.Create<string, string>("MeasureGUID", this.MeasureId.ToString()), 
		        Tuple.Create<string, string>("EconomicPropertyValue", this._value.ToString(System.Globalization.CultureInfo.InvariantCulture))
		    }, this.ID);
		    // IsDeleted is captured before saving. After a deleted row is saved, the property is
		    // removed from its parent's EconProperties. Only Option and Measure parents are
		    // handled here.
		    if (!isDeleted)
		    {
		        return;
		    }
		    if (this.ParentPropType == ParentPropertyType.Option)
		    {
		        this.Option.EconProperties.Remove(this);
		        return;
		    }
		    if (this.ParentPropType == ParentPropertyType.Measure)
		    {
		        this.Measure.EconProperties.Remove(this);
		    }
		}

		public override string ToString()
		{
			// The parent is reported in the order option, action, then measure, and an empty
			// string is used when none resolves.
			string parenttype = this.Option == null ? (this.Action == null ? (this.Measure == null ? string.Empty : "Measure") : "Action") : "Option";
			string parentname = this.Option == null ? (this.Action == null ? (this.Measure == null ? string.Empty : this.Measure.ToString()) : this.Action.ToString()) : this.Option.ToString();
			// Reads the cached type field directly, so a type that was never resolved prints as
			// "Null" without a lookup.
			string epname = this._type == null ? "Null" : this._type.ToString();
			object[] args = new object[] { parenttype, parentname, epname };
			return string.Format("(Economic Property, Parent: {0} - {1}, Type: {2})", args);
		}
	}
}
