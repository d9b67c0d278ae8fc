/*
 * Sorts Category and Group objects in ascending DisplayOrder, and pairs an editable string with a
 * CategoryDisplayValue. The two comparers are independent and share no state.
 */
using System.Collections.Generic;

namespace MELTEBEX.BEopt.ObjLibCS
{
    //for sorting
    public class CategoryComparer : IComparer<Category>
    {
        public int Compare(Category lhs, Category rhs)
        {
            if (lhs.DisplayOrder > rhs.DisplayOrder)
                return 1;
            else if (lhs.DisplayOrder < rhs.DisplayOrder)
                return -1;
            // Equal DisplayOrder values return 0, so an unstable sort may leave tied items in
            // either order.
            return 0;
        }
    }
    public class GroupComparer : IComparer<Group>
    {
        public int Compare(Group lhs, Group rhs)
        {
            if (lhs.DisplayOrder > rhs.DisplayOrder)
                return 1;
            else if (lhs.DisplayOrder < rhs.DisplayOrder)
                return -1;
            return 0;
        }
    }
    public class DisplayValue
    {
        #region Public ReadWrite Properties
        public CategoryDisplayValue CatDisplayValue { get; internal set; }
        public string Value { get; set; }
        #endregion

        #region Constructor
        public DisplayValue(CategoryDisplayValue cdv)
        {
            CatDisplayValue = cdv;
            // Value starts as an empty string rather than null.
            Value = string.Empty;
        }
        #endregion
    }
}
