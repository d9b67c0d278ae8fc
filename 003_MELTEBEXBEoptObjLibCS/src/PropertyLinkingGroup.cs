/*
 * Names a group tied to a category by CategoryID. Category resolves that ID lazily from the
 * project's categories, caching a match and retrying after a miss.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
	using System.Linq;

	public class PropertyLinkingGroup
	{
		private Category _category;
		
		public int ID { get; set; }
		public int CategoryID { get; set; }
		public string Name { get; set; }
		
		public PropertyLinkingGroup(int id, int catID, string name)
		{
			this.ID = id;
			this.CategoryID = catID;
			this.Name = name;
		}
		
		public override string ToString()
		{
			return "(" + this.Name + ")";
		}
		
		public Category Category
		{
			get
			{
				if (_category == null)
				{
					_category = BEoptProject.AllCategories.Where(c => c.ID == CategoryID).FirstOrDefault();
				}
				return _category;
			}
		}
	}
}
