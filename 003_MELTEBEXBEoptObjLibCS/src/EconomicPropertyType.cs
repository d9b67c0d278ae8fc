/*
 * Holds the metadata for one kind of economic property. It also holds a simple group that owns an
 * ordered list of categories. The constructor stores only ID numbers, and the related objects are
 * fetched on first access. Category is looked up by ID in BEoptProject.AllCategories. The linking
 * group and the physical property type are then looked up inside that category's own lists, so
 * both depend on Category resolving first. Each lookup is cached once it finds something. A lookup
 * that finds nothing returns null and runs again on the next access.
 */
using System.Collections.Generic;
using System.Linq;

namespace MELTEBEX.BEopt.ObjLibCS
{
	public class EconomicPropertyType
	{
		#region fields
		private PropertyLinkingGroup _linkingGroup;
		private Category _parentCategory;
		private PhysicalPropertyType _physicalPropertyTypeMultiplier;
		#endregion

		#region properties
		public int EconomicPropertyTypeId { get; private set; }

		public int CategoryID { get; private set; }

		public int LinkingGroupID { get; private set; }

		public int PhysicalPropertyTypeMultiplierID { get; private set; }

		public string Name { get; private set; }

		public string Units { get; private set; }

		public string DisplayUnits { get; private set; }

		public string Definition { get; private set; }

		public EconomicType Type { get; private set; }

		public bool IsOptionType { get; private set; }

		#endregion

		#region constructors
		/// <summary>
		/// Only IDs are stored here, so a type can be built before the project's categories are
		/// loaded, as long as they exist by the time an accessor is read.
		/// </summary>
		public EconomicPropertyType(int economicPropertyTypeId, int categoryID, int linkingGroupID, int physicalPropertyTypeMultiplierID, string name, string units, string displayUnits, string definition, EconomicType type, bool isOptionType)
		{
			EconomicPropertyTypeId = economicPropertyTypeId;
			Type = type;
			Name = name;
			Units = units;
			DisplayUnits = displayUnits;
			Definition = definition;
			CategoryID = categoryID;
			LinkingGroupID = linkingGroupID;
			PhysicalPropertyTypeMultiplierID = physicalPropertyTypeMultiplierID;
			IsOptionType = isOptionType;
		}
		#endregion
		#region object overrides
		public override string ToString()
		{
			return string.Format("({0}, Units: {1})", Name, Units);
		}
		#endregion
		#region accessors
		/// <summary>
		/// Reads Category.LinkingGroups, so CategoryID must match a loaded category or this getter
		/// cannot proceed.
		/// </summary>
		public PropertyLinkingGroup LinkingGroup
		{
			get
			{
				if (_linkingGroup == null)
				{
					_linkingGroup =
				   (from lg in Category.LinkingGroups
					where lg.ID == LinkingGroupID
					select lg).FirstOrDefault();
				}
				return _linkingGroup;
			}

		}

		/// <summary>
		/// Linear search of every project category by CategoryID, after which the match is cached
		/// in _parentCategory.
		/// </summary>
		public Category Category
		{
			get
			{
				if (_parentCategory == null)
				{
					_parentCategory =
				   (from c in BEoptProject.AllCategories
					where c.ID == CategoryID
					select c).FirstOrDefault();
				}
				return _parentCategory;
			}

		}

		/// <summary>
		/// The multiplier is matched on PropertyTypeId within the same category.
		/// Measure.CalculateLinkingGroupTotalCost treats a null result as a flat labor cost and a
		/// non-null result as a per-unit cost.
		/// </summary>
		public PhysicalPropertyType PhysicalPropertyTypeMultiplier
		{
			get
			{
				if (_physicalPropertyTypeMultiplier == null)
				{
					_physicalPropertyTypeMultiplier =
				   (from t in Category.PhysicalPropertyTypes
					where t.PropertyTypeId == PhysicalPropertyTypeMultiplierID
					select t).FirstOrDefault();
				}
				return _physicalPropertyTypeMultiplier;
			}
		}
		#endregion

	}

	public class Group
	{
		#region constructors
		public Group(int groupId, string name, int displayOrder)
		{
			GroupId = groupId;
			Name = name;
			DisplayOrder = displayOrder;
			// Starts empty. Only the list reference is fixed; callers fill its contents.
			Categories = new List<Category>();
		}
		#endregion

		#region object overrides
		public override string ToString()
		{
			return "(" + Name + ")";
		}
		#endregion
		#region properties
		public int GroupId { get; set; }

		public string Name { get; set; }

		public int DisplayOrder { get; set; }
		#endregion

		#region accessors/mutators
		public IList<Category> Categories { get; private set; }
		#endregion
	}
}
