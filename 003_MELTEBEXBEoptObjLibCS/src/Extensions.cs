/*
 * Extension helpers check design-option selections against the project's static category lists,
 * BEoptProject.AllCategories and BEoptProject.CategoryProvideTypes. They pick the first selected
 * option per category and detect categories with several selections. They also test each provide
 * group: no more than one of its categories may hold a non-None option, and a group may be all
 * None only when its flag allows it and it does not require an option. The DesignOption overloads
 * reduce each entry to its Option and call the Option overloads. The rest look up a fuel by name
 * and convert RetrofitEvalType to and from text.
 */
using System.Collections.Generic;
using System.Linq;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.BEoptCommon.Properties;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public static class Extensions
    {
        /// <summary>
        /// Passes the list and name on to CaseFuel.GetFuel.
        /// </summary>
        public static CaseFuel GetFuel(this IList<CaseFuel> fuels, string name) { return CaseFuel.GetFuel(fuels, name); }

        /// <summary>
        /// Returns exactly one entry per project category, in AllCategories order. An entry is null
        /// when no option of that category is selected, and is the earliest selected one in input
        /// order when several are selected.
        /// </summary>
        public static IList<DesignOption> FirstSelectedDesignOptions(this IEnumerable<DesignOption> designOptions)
        {
            IList<DesignOption> selectedDesignOptions = new List<DesignOption>();
            foreach (Category cat in BEoptProject.AllCategories)
            {
                IEnumerable<DesignOption> opts = from DesignOption option in designOptions
                                                 where option.Option.Category.ID == cat.ID && option.Selected
                                                 select option;
                selectedDesignOptions.Add(opts.FirstOrDefault());
            }
            return selectedDesignOptions;
        }

        /// <summary>
        /// Inner-joins the selected options to categories by ID, then groups by category. The
        /// result is true if any category has more than one selected option, and selections whose
        /// category ID is not in AllCategories are dropped.
        /// </summary>
        public static bool HasMultiSelectedOptions(this IList<DesignOption> designOptions)
        {
            IList<Category> allCats = new List<Category>();
            foreach (Category cat in BEoptProject.AllCategories) allCats.Add(cat);
            var query = from cat in allCats
                        join DesignOption option in
                            from option in designOptions
                            where option.Selected
                            select option
                        on cat.ID equals option.Option.Category.ID
                        group cat by cat.ID into catGroup
                        select new { catGroup, count = catGroup.Count() }
                            into a
                            where a.count > 1
                        select new { Category = a.catGroup.Key, count = a.count };
            return query.Count() > 0;
        }

        /// <summary>
        /// Builds a Category-to-Option map from the design options and uses the Option overload.
        /// </summary>
        public static bool ViolatesCategoryProvides(this IDictionary<Category, DesignOption> simOptions)
        {
            IDictionary<Category, Option> options = new Dictionary<Category, Option>();
            foreach (Category cat in simOptions.Keys)
            {
                options[cat] = simOptions[cat].Option;
            }
            return options.ViolatesCategoryProvides();
        }

        /// <summary>
        /// Counts non-None options within each provide group and returns true once a second one
        /// appears. For example, a group holding None, A and B reaches two at B. Every grouped
        /// category must be a key, or the dictionary indexer throws.
        /// </summary>
        public static bool ViolatesCategoryProvides(this IDictionary<Category, Option> simOptions)
        {
            foreach (CategoryProvideType catProType in BEoptProject.CategoryProvideTypes)
            {
                IList<Category> cats = catProType.Categories;
                int num = 0;
                foreach (Category cat in cats)
                {
                    if (!simOptions[cat].IsNone) num += 1;
                    if (num > 1) return true;
                }
            }
            return false;
        }

        public static bool ViolatesCategoryProvidesCanBeNone(this IDictionary<Category, DesignOption> simOptions, 
            IDictionary<CategoryProvideType, bool> CatProvideTypeCanBeNone)
        {
            IDictionary<Category, Option> options = new Dictionary<Category, Option>();
            foreach (Category cat in simOptions.Keys)
            {
                options[cat] = simOptions[cat].Option;
            }
            return options.ViolatesCategoryProvidesCanBeNone(CatProvideTypeCanBeNone);
        }

        /// <summary>
        /// A group whose categories are all None is a violation if its CanBeNone flag is false or
        /// it has RequiresOption set. RequiresOption wins even when the flag is true. A group with
        /// no categories counts as all None. Both maps need entries for every group and grouped
        /// category.
        /// </summary>
        public static bool ViolatesCategoryProvidesCanBeNone(this IDictionary<Category, Option> simOptions, 
            IDictionary<CategoryProvideType, bool> CatProvideTypeCanBeNone)
        {
            foreach (CategoryProvideType catProType in BEoptProject.CategoryProvideTypes)
            {
                bool hasAllNoneOptions = true;
                foreach (Category cat in catProType.Categories)
                {
                    if (!simOptions[cat].IsNone) hasAllNoneOptions = false;
                }
                if (hasAllNoneOptions && !CatProvideTypeCanBeNone[catProType]) return true;
                if (hasAllNoneOptions && catProType.RequiresOption) return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the first option whose Option is None, or null if none is found.
        /// </summary>
        public static DesignOption FilterNoneOption(this IList<DesignOption> designOptions)
        {
            foreach (DesignOption option in designOptions)
            {
                if (option.Option.IsNone) return option;
            }
            return null;
        }

        /// <summary>
        /// Maps each value to its display text, and unknown values fall back to "Today". The syntax
        /// value.ToString() binds to Enum's own ToString, so this mapping is reached by calling
        /// Extensions.ToString(value).
        /// </summary>
        public static string ToString(this RetrofitEvalType enumToConvert)
        {
            switch (enumToConvert)
            {
                case RetrofitEvalType.EvalToday:
                    return "Today";
                case RetrofitEvalType.EvalWearOut:
                    return "Wear Out";
                case RetrofitEvalType.EvalEither:
                    return Resources.EvalEither;
                default:
                    return "Today";
            }
        }

        /// <summary>
        /// Uses case-insensitive matching against "Wear Out" and the resource text. Any other
        /// input, including "Today" or null, yields EvalToday.
        /// </summary>
        public static RetrofitEvalType FromString(this string enumToConvert)
        {
            if (string.Compare("Wear Out", enumToConvert, true) == 0) return RetrofitEvalType.EvalWearOut;
            else if (string.Compare(Resources.EvalEither, enumToConvert, true) == 0) return RetrofitEvalType.EvalEither;
            else return RetrofitEvalType.EvalToday;
        }
    }
}
