using System;
using System.Collections.Generic;
using System.Linq;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class OptionsValue : MELTEBEX.BEopt.BEoptCommon.DBProjectOutputObject
    {
        #region Constructors
        private const string _tableName = "BEoptOutputPointOptionsGraphDiff";
        private readonly int _categoryID;
        private Category _category;
        private float _initialCost;
        private float _presentValue;
        private readonly BEoptCase _case;

        public OptionsValue(int id, int categoryId, float initialCost, float presentValue, BEoptCase aCase)
            : base(id, _tableName, false)
        { 
            _categoryID = categoryId; 
             _initialCost = initialCost; 
             _presentValue = presentValue;
            _case = aCase;
        }

        public OptionsValue(Category category, float initialCost, float presentValue, BEoptCase aCase)
            : base(0, _tableName, false)
        {
            _categoryID = category.ID;
            _category = category;
            _initialCost = (float)Math.Round(initialCost, 2);
             _presentValue = (float)Math.Round(presentValue, 2);
             _case = aCase;
        }
        #endregion

        public float Value(MELTEBEX.BEopt.BEoptCommon.CommonEnums.EnumOptionsMetric type)
        {
            switch (type)
            {
                case MELTEBEX.BEopt.BEoptCommon.CommonEnums.EnumOptionsMetric.NPV:
                    return PresentValue;
                case MELTEBEX.BEopt.BEoptCommon.CommonEnums.EnumOptionsMetric.InitialCost:
                    return InitialCost;
                default:
                    throw new Exception("Cannot find OptionsValue");
            }
        }

        #region Properties
        public float InitialCost
        {
            get { return _initialCost; }
            set { _initialCost = (float)Math.Round(value,2); IsDirty = true; }
        }

        public float PresentValue
        {
            get { return _presentValue; }
            set { _presentValue = (float)Math.Round(value, 2); IsDirty = true; }
        }

        /// <summary>
        /// Category represented by this outputpoint value
        /// </summary>
        public Category Category
        {
            get
            {
                if (_category == null)
                    _category = BEoptProject.AllCategories.Where(c => c.ID == _categoryID).FirstOrDefault();
                return _category;
            }
        }
        #endregion
        public void Save(int OutputPointID)
        {
            //We don't save exact copies of the base output points or the ones equivalent. This will
            //save space in the DB, but will require that we take more care when accessing the values since they might
            //not exist.  However, we always save Design values.
            //
            //OutputPointID vs. base.ID should be the same until we copy the design in Design.cs.  At this point, we
            //have to be careful because we reset ID to 0, and copy the values from the existing Design stuff and
            //SqlID to it.  That's why we reset the DirtyState here if the values are identical
            //to their base values, to take care of the initialized default values.  Without this action we can end up
            //with a discrepancy where the stuff that was copied over is dirty, but the values are identical to their
            //base values.
            if (OutputPointID != _case.RefOutputPoint.ID)
                if (_initialCost == _case.RefOutputPoint.OptionsValueInCategory(_categoryID).InitialCost &&
                    _presentValue == _case.RefOutputPoint.OptionsValueInCategory(Category.ID).PresentValue)
                {
                    base.ResetState();
                    return;
                }

            //Insert the object
            base.Save(new List<Tuple<string, string>>()
            {
                Tuple.Create("OutputPointID",OutputPointID.ToString()),
                Tuple.Create("CategoryID",_categoryID.ToString()),
                Tuple.Create("CapitalCost",_initialCost.ToString(System.Globalization.CultureInfo.InvariantCulture)),
                Tuple.Create("PresentValue",_presentValue.ToString(System.Globalization.CultureInfo.InvariantCulture)),
            });
        }
    }
}
