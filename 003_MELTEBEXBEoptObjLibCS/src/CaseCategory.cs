/*
 * Holds one row of the BEoptCaseCategory table, pairing a case ID with a category ID and a
 * visibility flag. Case and Category resolve their IDs lazily against the project's collections
 * and cache what they find. Their setters update both the cached object and the stored ID. Setters
 * mark the object dirty, and Save writes the three columns through the inherited save logic.
 */
namespace MELTEBEX.BEopt.ObjLibCS
{
	using BEopt.ObjLibVB;
	using MELTEBEX.BEopt.BEoptCommon;
	using System;
	using System.Collections.Generic;
	using System.Data.SQLite;
	using System.Linq;
	using System.Windows.Forms;
	
	/// <summary>
	/// BEoptCaseCategory "object(ish)".
	/// </summary>
	public class CaseCategory : DBProjectObject
	{
		#region Private Fields
		
		private const string _tableName = "BEoptCaseCategory";
		private bool _isCategoryVisible;
		private BEoptCase _case;
		private Category _category;
		
		#endregion
		
		#region Public Properties
		public int CaseId { get; private set; }
		public int CategoryId { get; private set; }
		
		public CaseCategory(int id, int caseID, int catID, bool isCatVisible)
			: base(id, _tableName, false)
		{
			this.CaseId = caseID;
			this.CategoryId = catID;
			_isCategoryVisible = isCatVisible;
		}
		
		public bool IsCategoryVisible
		{
			get { return _isCategoryVisible; }
			set
			{
				_isCategoryVisible = value;
				this.IsDirty = true;
			}
		}
		public BEoptCase Case
		{
			get
			{
				// FirstOrDefault gives null when no case has CaseId; null is not cached, so the
				// next read searches again.
				if (_case == null)
				{
					_case = BEoptProject.Cases.Where(c => c.ID == CaseId).FirstOrDefault();
				}
				return _case;
			}
			set
			{
				_case = value;
				// The setter reads value.ID, so it needs a non-null case.
				this.CaseId = value.ID;
				this.IsDirty = true;
			}
		}
		
		public Category Category
		{
			get
			{
				if (_category == null)
				{
					_category = BEoptProject.AllCategories.Where(c => c.ID == CategoryId).FirstOrDefault();
				}
				return _category;
			}
			set
			{
				_category = value;
				this.CategoryId = value.ID;
				this.IsDirty = true;
			}
		}
		
		#endregion
		#region Public Methods
		
		public CaseCategory DeepCopy(BEoptCase newCase)
		{
			// MemberwiseClone copies every field, including the cached _case and _category, before
			// both are reassigned below.
			var copy = (CaseCategory)this.MemberwiseClone();
			copy.FlagAsNew();
			copy.Category = this.Category;
			copy.Case = newCase;
			copy.FlagAsNew();
			
			return copy;
		}
		
		public override string ToString()
		{
			return String.Format("({0}, Case: {1})", this.Category, this.Case);
		}
		
		public void Save()
		{
			// The visibility flag is stored as "1" or "0"; the IDs go as plain integer text.
			List<Tuple<String, String>> fs = new List<Tuple<string, string>>()
			{
				Tuple.Create("CaseID",this.CaseId.ToString()),
				Tuple.Create("CategoryID", this.CategoryId.ToString()),
				Tuple.Create("IsCategoryVisible", (this._isCategoryVisible == true) ? "1" : "0")
			};
			
			Save(fs);
		}
		#endregion
		
	}
}
