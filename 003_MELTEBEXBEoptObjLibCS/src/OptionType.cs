/*
 * Describes an option type by ID, name, XML name and owning category ID. Category is looked up
 * lazily from the project's categories and cached once found. The three physical property
 * collections start empty and are exposed only through getters, so callers fill them in place;
 * both dictionaries are keyed by int.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
	using System.Collections.Generic;
	using System.Linq;
	
	public class OptionType
	{
		private Category _category;
		private readonly IList<PhysicalPropertyType> _physicalPropertyTypes;
		private readonly IDictionary<int, string> _physicalPropertyTypeNonEditableValues;
		private readonly IDictionary<int, bool> _physicalPropertyTypeIsEditable;

		public int OptionTypeId { get; private set; }

		public string Name { get; private set; }

		public string XmlName { get; private set; }

		public int CategoryId { get; private set; }

		public OptionType(int optionTypeId, string name, string xmlName, int categoryId)
		{
			this.OptionTypeId = optionTypeId;
			this.Name = name;
			this.XmlName = xmlName;
			this.CategoryId = categoryId;
			this._physicalPropertyTypes = new List<PhysicalPropertyType>();
			this._physicalPropertyTypeNonEditableValues = new Dictionary<int, string>();
			this._physicalPropertyTypeIsEditable = new Dictionary<int, bool>();
		}
		
		public override string ToString()
		{
			return this.Name;
		}
		
		public Category Category
		{
			get
			{
				if (this._category == null)
				{
					// A missing category yields null, and the lookup runs again on the next read.
					this._category = BEoptProject.AllCategories.Where(c => c.ID == this.CategoryId).FirstOrDefault();
				}
				return this._category;
			}
		}

		public IList<PhysicalPropertyType> PhysicalPropertyTypes
		{
			get { return this._physicalPropertyTypes; }
		}

		public IDictionary<int, string> PhysicalPropertyTypeNonEditableValues
		{
			get { return this._physicalPropertyTypeNonEditableValues; }
		}

		public IDictionary<int, bool> PhysicalPropertyTypeIsEditable
		{
			get { return this._physicalPropertyTypeIsEditable; }
		}
	}
}
