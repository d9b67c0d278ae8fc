/*
 * Describes one kind of service a category can provide, such as space heating, with an id, a name
 * and a RequiresOption flag. Categories finds every category in BEoptProject.AllCategories whose
 * ProvideTypes hold an entry with this id, and caches that list on first read.
 */
using System.Collections.Generic;
using System.Linq;

namespace MELTEBEX.BEopt.ObjLibCS
{
	public class CategoryProvideType
	{
		private IList<Category> _categories;

		public int CategoryProvideTypeId
		{
			get;
			set;
		}

		public IList<Category> Categories
		{
			get
			{
				if (this._categories == null)
				{
					// Matching is by CategoryProvideTypeId, not by reference, and Distinct keeps a
					// category once even if it lists the id twice. The cache is not rebuilt
					// afterwards, so categories added later are not seen.
					this._categories = (
						from a in (
							from c in BEoptProject.AllCategories
							from pt in c.ProvideTypes
							select new { c = c, pt = pt }).Where(a => a.pt.CategoryProvideTypeId == this.CategoryProvideTypeId)
						select a.c).Distinct<Category>().ToList<Category>();
				}
				return this._categories;
			}
		}

		public string Name
		{
			get;
			set;
		}

		public bool RequiresOption
		{
			get;
			set;
		}

		public CategoryProvideType(int id, string name, bool requiresOption)
		{
			this.CategoryProvideTypeId = id;
			this.Name = name;
			this.RequiresOption = requiresOption;
		}

		public override string ToString()
		{
			return string.Concat("(", this.Name, ")");
		}
	}
}
