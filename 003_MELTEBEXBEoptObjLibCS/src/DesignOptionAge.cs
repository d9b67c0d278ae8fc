using MELTEBEX.BEopt.BEoptCommon;
using System;
using System.Collections.Generic;
using System.Linq;

namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// For retrofits, if a system is set to replace at a certain age, then at any age less than that we need to look at when the replacement would occur and have the
    /// resulting performance affected by it (i.e., if replacement at age 15 means that the system is brand new at year 10, then it will act like a brand new system
    /// rather than a 10-year-old system).  The difference is that, per the established algorithm, after augmentation, the life of the existing equipment would be
    /// re-set to zero.
    /// </summary>
    public class DesignOptionAge : DBProjectObject
    {
        #region Constructors 
        private const string _tableName = "BEoptDesignOptionRetrofitExistingAge";
        private float _value;
        private DesignOption _designOption;
        private PropertyLinkingGroup _linkingGroup;

        public int DesignOptionID { get; private set; }

        public int LinkingGroupID { get; private set; }

        public DesignOptionAge(int id, int desOptID, int lgID, float val) : 
            base(id, _tableName, false)
        {
            DesignOptionID = desOptID;
            LinkingGroupID = lgID;
            _value = val;
        }

        public DesignOptionAge(DesignOption designOption, PropertyLinkingGroup linkingGroup, float value) : base(0, _tableName, false)
        {
            _designOption = designOption;
            DesignOptionID = designOption.ID;
            _linkingGroup = linkingGroup;
            LinkingGroupID = linkingGroup.ID;
            _value = value;
        }
        #endregion

        #region Properties

        public float Value
        {
            get { return _value; }
            set { _value = value; IsDirty = true; }
        }

        /// <summary>
        /// DesignOption which this applies to
        /// </summary>
        public DesignOption DesignOption
        {
            get
            {
                if (_designOption == null)
                    _designOption = BEoptProject.Cases.SelectMany(c => c.Designs, (c, ds) => new { c, ds }).SelectMany(a => a.ds.DesignOptions,
                        (a, d) => new { a, d }).Where(a => a.d.ID == DesignOptionID).Select(a => a.d).FirstOrDefault();
                return _designOption;
            }
            set
            {
                _designOption = value;
                DesignOptionID = _designOption.ID;
                IsDirty = true;
            }
        }

        /// <summary>
        /// Linking group which this applies to; null if global retrofit existing age for an option
        /// </summary>
        public PropertyLinkingGroup LinkingGroup
        {
            get
            {
                if (_linkingGroup == null)
                    _linkingGroup = DesignOption.Option.Category.LinkingGroups.Where(g => g.ID == LinkingGroupID).FirstOrDefault();
                return _linkingGroup;
            }
            set
            {
                _linkingGroup = value;
                LinkingGroupID = _linkingGroup.ID;
                IsDirty = true;
            }
        }
        #endregion

        #region Public Methods
        public DesignOptionAge DeepCopy(DesignOption newDesignOption)
        {
            var designOptionAge = (DesignOptionAge)this.MemberwiseClone();
            designOptionAge.FlagAsNew(0);
            designOptionAge.DesignOption = newDesignOption;
            designOptionAge.FlagAsNew(0);
            return designOptionAge;
        }

        public void Save()
        {
            if (DesignOptionID == default(int) || DesignOptionID != DesignOption.ID)
                DesignOptionID = DesignOption.ID;

            base.Save(new List<Tuple<string, string>>()
            {
                Tuple.Create("DesignOptionID",DesignOptionID.ToString()),
                Tuple.Create("PropertyLinkingGroupID",LinkingGroupID.ToString()),
                Tuple.Create("Value",Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            });
        }
        #endregion
    }
}
