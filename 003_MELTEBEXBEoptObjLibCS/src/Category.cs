/*
 * Holds one library category row: its group, its none and default option ids, and lists of provide
 * types, options, measures, actions and property types that start empty in the constructor. Group
 * is resolved lazily from BEoptProject.Groups by GroupId and then cached. The design methods
 * narrow a BEoptDesign's selected or design options to this category by ID.
 * AvailableDesignOptionsForCategory picks allowed options by pairing them with this category's
 * measures, and StartOptionForCategory supplies the existing design's option for retrofit cases.
 * Save writes the column set only while IsDirty is set.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
	using MELTEBEX.BEopt;
	using MELTEBEX.BEopt.BEoptCommon;
	using System;
	using System.Collections.Generic;
	using System.Data.SQLite;
	using System.Linq;

	public class Category : DBProjectObject
	{
		private const string _tableName = "Category";

		/// <summary>
		/// Defaults are kept per application type, one for new construction and one for retrofit;
		/// their setters mark the category dirty so that Save writes them.
		/// </summary>
		private Guid _newConstructionDefaultOptionId;

		private Guid _retrofitDefaultOptionId;

		private Group _group;

		public const string HeatingProvideName = "Space Heating";

		public const string CoolingProvideName = "Space Cooling";

		public const string SuppHeatingProvideName = "Space Supplemental Heating";

		public IList<PhysicalPropertyType> PhysicalPropertyTypes = new List<PhysicalPropertyType>();

		public IList<EconomicPropertyType> EconomicPropertyTypes = new List<EconomicPropertyType>();

		public int GroupId
		{
			get;
			private set;
		}

		public Guid NewConstructionDefaultOptionId
		{
			get
			{
				return this._newConstructionDefaultOptionId;
			}
			set
			{
				this._newConstructionDefaultOptionId = value;
				this.IsDirty = true;
			}
		}

		public Guid RetrofitDefaultOptionId
		{
			get
			{
				return this._retrofitDefaultOptionId;
			}
			set
			{
				this._retrofitDefaultOptionId = value;
				this.IsDirty = true;
			}
		}

		/// <summary>
		/// Always false, so a category is always treated as an existing row.
		/// </summary>
		public bool IsNew
		{
			get
			{
				return false;
			}
		}

		public string Name
		{
			get;
			private set;
		}

		public string FullName
		{
			get
			{
				// Group is dereferenced without a null check, so this needs GroupId to match a
				// group in BEoptProject.Groups.
				return this.Group.Name + " - " + this.Name;
			}
		}

		public string Description
		{
			get;
			private set;
		}

		public string XmlName
		{
			get;
			private set;
		}

		public int DisplayOrder
		{
			get;
			private set;
		}

		public bool AffectsRendering
		{
			get;
			private set;
		}

		/// <summary>
		/// True when any provide type's Name equals HeatingProvideName exactly; the comparison is
		/// ordinal and case-sensitive. IsCooling and IsSupplementalHeating below use the same test
		/// with their own constant.
		/// </summary>
		public bool IsHeating
		{
			get
			{
				foreach (CategoryProvideType providetype in this.ProvideTypes)
				{
					if (providetype.Name != Category.HeatingProvideName)
					{
						continue;
					}
					return true;
				}
				return false;
			}
		}

		public bool IsCooling
		{
			get
			{
				foreach (CategoryProvideType providetype in this.ProvideTypes)
				{
					if (providetype.Name != Category.CoolingProvideName)
					{
						continue;
					}
					return true;
				}
				return false;
			}
		}

		public bool IsSupplementalHeating
		{
			get
			{
				foreach (CategoryProvideType providetype in this.ProvideTypes)
				{
					if (providetype.Name != Category.SuppHeatingProvideName)
					{
						continue;
					}
					return true;
				}
				return false;
			}
		}

		public Group Group
		{
			get
			{
				if (this._group == null)
				{
					// The first group with a matching GroupId is cached; if there is none the
					// result is null and the search runs again on the next read. A value assigned
					// through the setter replaces the cache.
					this._group = BEoptProject.Groups.Where<Group>((Group g) => g.GroupId == this.GroupId).FirstOrDefault<Group>();
				}
				return this._group;
			}
			set
			{
				this._group = value;
			}
		}

		public Guid NoneOptionId
		{
			get;
			private set;
		}

		public int MaxOptionDisplayOrderValue
		{
			get
			{
				// Max on an empty sequence throws InvalidOperationException, so this needs at
				// least one option; for options ordered 1, 4 and 2 it returns 4.
				return this.Options.Select<Option, int>((Option o) => o.DisplayOrder).Max<int>();
			}
		}

		public IList<CategoryProvideType> ProvideTypes
		{
			get;
			private set;
		}

		public IList<Category> PreOptimizeDependents
		{
			get;
			private set;
		}

		public IList<OptionType> OptionTypes
		{
			get;
			private set;
		}

		public IList<Option> Options
		{
			get;
			private set;
		}

		public IList<Action> Actions
		{
			get;
			private set;
		}

		public IList<Measure> Measures
		{
			get;
			private set;
		}

		public IList<PropertyLinkingGroup> LinkingGroups
		{
			get;
			private set;
		}

		/// <summary>
		/// An id of 0 is refused with an exception, so each category is built from an existing
		/// non-zero id. The default ids go into the backing fields, so construction does not mark
		/// the object dirty.
		/// </summary>
		public Category(int categoryId, int groupId, Guid noneOptionID, Guid ncDefaultOptionID, Guid retroDefaultOptionID, string name, string desc, string xml, int displayOrder, bool affectsRendering) : base(categoryId, "Category", false)
		{
			if (categoryId == 0)
			{
				throw new Exception("New categories can only be created by the BEopt development team.");
			}
			this.GroupId = groupId;
			this.Name = name;
			this.DisplayOrder = displayOrder;
			this.NoneOptionId = noneOptionID;
			this._newConstructionDefaultOptionId = ncDefaultOptionID;
			this._retrofitDefaultOptionId = retroDefaultOptionID;
			this.Description = desc;
			this.XmlName = xml;
			this.AffectsRendering = affectsRendering;
			this.ProvideTypes = new List<CategoryProvideType>();
			this.PreOptimizeDependents = new List<Category>();
			this.PhysicalPropertyTypes = new List<PhysicalPropertyType>();
			this.EconomicPropertyTypes = new List<EconomicPropertyType>();
			this.OptionTypes = new List<OptionType>();
			this.Options = new List<Option>();
			this.Actions = new List<Action>();
			this.Measures = new List<Measure>();
			this.LinkingGroups = new List<PropertyLinkingGroup>();
		}

		/// <summary>
		/// A null design option is passed on as a null before option, which matches only measures
		/// that have no before option.
		/// </summary>
		public static Measure FindMeasureByOptions(DesignOption BeforeDesignOption, Option AfterOption)
		{
			Measure result;
			if (BeforeDesignOption == null)
			{
				result = Category.FindMeasureByOptions((Option)null, AfterOption);
			}
			else
			{
				result = Category.FindMeasureByOptions(BeforeDesignOption.Option, AfterOption);
			}
			return result;
		}

		/// <summary>
		/// Returns the first measure in AfterOption's category whose BeforeOption is the same
		/// reference as BeforeOption, including both null, and whose AfterOption is non-null and
		/// the same reference as AfterOption; otherwise null. AfterOption itself must not be null,
		/// because its Category is read.
		/// </summary>
		public static Measure FindMeasureByOptions(Option BeforeOption, Option AfterOption)
		{
			return AfterOption.Category.Measures.Where<Measure>((Measure m) => {
				bool flag;
				bool flag1;
				if (m.BeforeOption == BeforeOption)
				{
					Option afterOption = m.AfterOption;
					if (afterOption != null)
					{
						if (afterOption == AfterOption)
						{
							flag1 = true;
						}
						else
						{
							flag1 = false;
						}
					}
					else
					{
						flag1 = false;
					}
					flag = flag1;
				}
				else
				{
					flag = false;
				}
				return flag;
			}).FirstOrDefault<Measure>();
		}

		public override string ToString()
		{
			// Unlike FullName, this checks Group for null and prints "Null" in its place.
			object[] name = new object[] { this.Name, this.Group == null ? "Null" : this.Group.ToString() };
			return string.Format("({0}, Group: {1})", name);
		}

		public void SetNoneOption(Guid newOptionID)
		{
			this.NoneOptionId = newOptionID;
			this.IsDirty = true;
		}

		/// <summary>
		/// True only when exactly one option is selected in this category and it is the none
		/// option; for a selection of none plus another option it returns false.
		/// </summary>
		public bool OnlyNoneOptionSelected(BEoptDesign design)
		{
			IList<Option> options = this.SelectedOptionsForCategory(design);
			if (options.Count<Option>() != 1)
			{
				return false;
			}
			return options[0].IsNone;
		}

		public bool NoneOptionSelected(BEoptDesign design)
		{
			return this.SelectedOptionsForCategory(design).Any<Option>((Option o) => o.IsNone);
		}

		/// <summary>
		/// A null design gives an empty list, so the methods that call this return false or null
		/// for it instead of throwing. Options are matched by category ID and sorted by their
		/// DisplayOrder.
		/// </summary>
		public IList<Option> SelectedOptionsForCategory(BEoptDesign design)
		{
			if (design == null)
			{
				return new List<Option>();
			}
			return (
				from r in design.SelectedOptions
				where r.Category.ID == base.ID
				orderby r.DisplayOrder
				select r).ToList<Option>();
		}

		/// <summary>
		/// For new construction there is no starting option, so this returns null. For a retrofit
		/// proposed design it returns the lowest-DisplayOrder option selected in this category of
		/// the case's existing design, or null if none is selected. Calling it for the existing
		/// design itself throws.
		/// </summary>
		public Option StartOptionForCategory(BEoptDesign thisDesign)
		{
			if (thisDesign.Case.ApplicationType == BEoptCase.ApplicationTypeEnum.newConstruction)
			{
				return null;
			}
			if (thisDesign.DesignType == BEoptDesign.DesignTypeEnum.Existing)
			{
				throw new Exception("StartOptionForCategory should not be called for the existing retrofit design.");
			}
			return this.SelectedOptionsForCategory(thisDesign.Case.GetDesign(BEoptDesign.DesignTypeEnum.Existing)).FirstOrDefault<Option>();
		}

		public IList<Option> AvailableOptionsForCategory(BEoptDesign thisDesign, bool AllowNonMeasureOptions)
		{
			return (
				from ad in this.AvailableDesignOptionsForCategory(thisDesign, AllowNonMeasureOptions)
				orderby ad.Option.DisplayOrder
				select ad.Option).ToList<Option>();
		}

		/// <summary>
		/// Picks one of four filters. With AllowNonMeasureOptions set, every design option in this
		/// category is returned. Otherwise a retrofit proposed design keeps the targets of measures
		/// that start from the start option, a new-construction design keeps the targets of
		/// measures with no before option, and the existing design keeps options that are the
		/// before option of some measure. Distinct removes a design option that several measures
		/// match. Example: start option A, measures A→B, A→C and D→B, design options B, C and D
		/// give B and C.
		/// </summary>
		public IList<DesignOption> AvailableDesignOptionsForCategory(BEoptDesign thisDesign, bool AllowNonMeasureOptions)
		{
			IList<DesignOption> beOptDesignOptions = new List<DesignOption>();
			// Sorting happens before Distinct here; elsewhere Distinct follows the sort.
			if (AllowNonMeasureOptions)
			{
				beOptDesignOptions = (
					from dd in thisDesign.DesignOptions
					where dd.Option.CategoryId == base.ID
					orderby dd.Option.DisplayOrder
					select dd).Distinct<DesignOption>().ToList<DesignOption>();
			}
			else if (thisDesign.DesignType != BEoptDesign.DesignTypeEnum.Existing)
			{
				if (thisDesign.Case.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit)
				{
					// The start option is read once, outside the pair filter, so the existing
					// design is searched only once per call.
					Option StartOption = this.StartOptionForCategory(thisDesign);
					beOptDesignOptions = (
						from a in (
							from dd in thisDesign.DesignOptions
							where dd.Option.CategoryId == base.ID
							from mm in this.Measures
							select new { dd = dd, mm = mm }).Where(a => {
							bool flag;
							if (a.mm.BeforeOption == StartOption)
							{
								Option afterOption = a.mm.AfterOption;
								Option option = a.dd.Option;
								if (afterOption != null ? afterOption == option : false)
								{
									flag = true;
									return flag;
								}
							}
							flag = false;
							return flag;
						})
						orderby a.dd.Option.DisplayOrder
						select a.dd).Distinct().ToList();
				}
				else
				{
					var dd1 =
						from dd in thisDesign.DesignOptions
						where dd.Option.CategoryId == base.ID
						from mm in this.Measures
						select new { dd = dd, mm = mm };
					beOptDesignOptions = (
						from a in dd1.Where(a => {
							if (a.mm.BeforeOption != null)
							{
								return false;
							}
							return a.mm.AfterOption == a.dd.Option;
						})
						orderby a.dd.Option.DisplayOrder
						select a.dd).Distinct().ToList();
				}
			}
			else
			{
				var dd2 =
					from dd in thisDesign.DesignOptions
					where dd.Option.CategoryId == base.ID
					from mm in this.Measures
					select new { dd = dd, mm = mm };
				beOptDesignOptions = (
					from a in dd2.Where(a => a.mm.BeforeOption == a.dd.Option)
					orderby a.dd.Option.DisplayOrder
					select a.dd).Distinct().ToList();
			}
			return beOptDesignOptions;
		}

		/// <summary>
		/// Nothing is written unless IsDirty is set. The same nine column and value pairs are sent
		/// to the base Save twice, first with DBManagement.LocalLibraryDBCommand and then with a
		/// null command, and AffectsRendering is stored as "1" or "0".
		/// </summary>
		public void Save()
		{
		    if (!this.IsDirty)
		    {
		        return;
		    }
		    base.Save(new List<Tuple<string, string>>()
		    {
		        Tuple.Create<string, string>("CategoryGroupID", this.GroupId.ToString()), 
		        Tuple.Create<string, string>("NoneOptionGUID", this.NoneOptionId.ToString()), 
		        Tuple.Create<string, string>("NewConstructionDefaultOptionGUID", this._newConstructionDefaultOptionId.ToString()), 
		        Tuple.Create<string, string>("RetrofitDefaultOptionGUID", this._retrofitDefaultOptionId.ToString()), 
		        Tuple.Create<string, string>("CategoryName", this.Name), 
		        Tuple.Create<string, string>("CategoryDescription", this.Description), 
		        Tuple.Create<string, string>("xmlName", this.XmlName), 
		        Tuple.Create<string, string>("DisplayOrder", this.DisplayOrder.ToString()), 
		        Tuple.Create<string, string>("AffectsRendering", this.AffectsRendering ? "1" : "0")
		    }, DBManagement.LocalLibraryDBCommand);
		    this.IsDirty = true;
		    base.Save(new List<Tuple<string, string>>()
		    {
		        Tuple.Create<string, string>("CategoryGroupID", this.GroupId.ToString()), 
		        Tuple.Create<string, string>("NoneOptionGUID", this.NoneOptionId.ToString()), 
		        Tuple.Create<string, string>("NewConstructionDefaultOptionGUID", this._newConstructionDefaultOptionId.ToString()), 
		        Tuple.Create<string, string>("RetrofitDefaultOptionGUID", this._retrofitDefaultOptionId.ToString()), 
		        Tuple.Create<string, string>("CategoryName", this.Name), 
		        Tuple.Create<string, string>("CategoryDescription", this.Description), 
		        Tuple.Create<string, string>("xmlName", this.XmlName), 
		        Tuple.Create<string, string>("DisplayOrder", this.DisplayOrder.ToString()), 
		        Tuple.Create<string, string>("AffectsRendering", this.AffectsRendering ? "1" : "0")
		    }, (SQLiteCommand) null);
		}
	}
}
