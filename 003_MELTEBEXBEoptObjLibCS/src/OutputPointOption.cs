/*
 * Records which option an output point uses in one category, together with how that choice is
 * evaluated as a retrofit. When loaded from the database, only the category ID and option GUID are
 * kept. Category is then resolved from the project's categories, and Option from that category's
 * options, on first read, so Option depends on Category. Save writes a row only when the choice
 * differs from the case's reference output point.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class OutputPointOption : DBProjectOutputObject
    {
        private const string _tableName = "BEoptOutputPointOptionDiff";
        public int OutputPointID { get; private set; }
        private Guid _optionID; // Not readonly so set by loading code
        private Option _option;
        private readonly int _categoryID;
        private Category _category;
        private RetrofitEvalType _retrofitEvalType;

        private readonly BEoptCase _case;

        public OutputPointOption(int id, int outputPtID, int catID, Guid optID, RetrofitEvalType evalType, BEoptCase aCase)
            : base(id, _tableName, false)
        {
            OutputPointID = outputPtID;
            _retrofitEvalType = evalType;
            _categoryID = catID; _optionID = optID;
            _case = aCase;
        }

        public OutputPointOption(OutputPoint outputPt, Category cat, Option opt, RetrofitEvalType evalType, BEoptCase aCase)
            : base(0, _tableName, false)
        {
            OutputPointID = outputPt.ID;
            _retrofitEvalType = evalType;
            _categoryID = cat.ID; _category = cat;
            _optionID = opt.ID; _option = opt;
            _case = aCase;
        }

        public RetrofitEvalType RetrofitEvalType
        {
            get { return _retrofitEvalType; }
            set { _retrofitEvalType = value; IsDirty = true; }
        }

        public Option Option
        {
            get
            {
                if (_option == null)
                {
                    // Throws if the category ID matches no project category, because Category is
                    // then null.
                    _option = this.Category.Options.Where(o => o.ID == _optionID).FirstOrDefault();
                }
                return _option;
            }
            // Replaces only the cached object; _optionID and IsDirty are left as they are.
            set { _option = value; }
        }

        public Category Category
        {
            get
            {
                if (_category == null)
                {
                    _category = BEoptProject.AllCategories.Where(c => c.ID == _categoryID).FirstOrDefault();
                }
                return _category;
            }
            set { _category = value; }
        }

        public float YearsUntilFirstReplacement(BEoptDesign existingDesign, PropertyLinkingGroup linkingGroup, BEoptCase aCase, IDictionary<Option, RetrofitEvalType> optionEvalTypes)
        {
            // This passes the Option property, which resolves the option if it is not yet cached.
            return aCase.Economics.YearsUntilFirstReplacement(existingDesign, linkingGroup, aCase, Option, optionEvalTypes);
        }

        public override string ToString()
        {
            // Uses the cached field, so an option not yet resolved prints as empty and no lookup
            // happens.
            return String.Format("(OutputPointOption, Option: {0})", _option);
        }

        public void Save(int OutputPointID)
        {
            // Only save this output point option if it has been changed
            if (!(OutputPointID != _case.RefOutputPoint.ID && _optionID == _case.RefOutputPoint.OutputPointOptionInCategory(_categoryID).Option.ID && _retrofitEvalType == _case.RefOutputPoint.OutputPointOptionInCategory(_categoryID).RetrofitEvalType))
            {
                IList<Tuple<string, string>> colNameValuePairs = new List<Tuple<string, string>>{
                    Tuple.Create("OutputPointID", OutputPointID.ToString()),
                    Tuple.Create("CategoryID", _categoryID.ToString()),
                    Tuple.Create("OptionGUID", _optionID.ToString().ToLower()),
                    Tuple.Create("OptionRetrofitEvalTypeID", _retrofitEvalType.ToString("d")),
                };

                base.Save(colNameValuePairs);
            }
            else
            {
                ResetState();
            }
        }
    }
}
