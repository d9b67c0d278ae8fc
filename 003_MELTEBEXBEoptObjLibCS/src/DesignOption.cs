using MELTEBEX.BEopt.BEoptCommon;
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Linq;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class DesignOption : DBProjectObject
    {
        #region Constructors
        private const string _tableName = "BEoptDesignOption";
        private RetrofitEvalType _retrofitEvalType;
        private IList<DesignOptionAge> _retrofitExistingAges;
        private Option _option;
        private BEoptDesign _design;
        private bool _selected;
        private bool _agesNeedToBeReset;

        public DesignOption(int id, Guid optID, int desID, RetrofitEvalType retrofitEvalType, bool isSelected) :
            base(id, _tableName, false)
        {
            _agesNeedToBeReset = false;
            _retrofitEvalType = retrofitEvalType;
            DesignID = desID;
            OptionID = optID;
            _selected = isSelected;
            _retrofitExistingAges = new List<DesignOptionAge>();
        }

        public DesignOption(BEoptDesign ParentDesign, Option ChildOption)
            : base(0, _tableName, (ParentDesign == null || ChildOption == null))
        {
            _retrofitEvalType = RetrofitEvalType.EvalToday;
            if (ParentDesign != null)
            {
                _design = ParentDesign;
                DesignID = ParentDesign.ID;
            }
            if (ChildOption != null)
            {
                _option = ChildOption;
                OptionID = ChildOption.ID;
            }
            _selected = false;
            _retrofitExistingAges = new List<DesignOptionAge>();
            ResetAges();
        }
        #endregion

        public Guid OptionID { get; private set; }

        public int? DesignID { get; private set; }

        #region Properties
        public RetrofitEvalType RetrofitEvalType
        {
            get { return _retrofitEvalType; }
            set { _retrofitEvalType = value; IsDirty = true; }
        }

        /// <summary>
        /// The specific instance of the particular option class that this <see cref="DesignOption"/> represents (e.g., 1 5-ton air conditioner unit)
        /// </summary>
        public Option Option
        {
            get
            {
                if (_option == null)
                    _option = BEoptProject.AllOptions.Where(o => o.ID == OptionID).FirstOrDefault();
                return _option;
            }
            internal set
            {
                if (ID == default(int) && _option == null && value != null)
                    IsNew = true;

                _option = value;
                OptionID = _option == null ? Guid.Empty : _option.ID;
                IsDirty = true;
            }
        }

        /// <summary>
        /// <see cref="BEoptDesign"/> which this <see cref="DesignOption"/> belongs to
        /// </summary>
        public BEoptDesign Design
        {
            get
            {
                if (_design == null)
                    _design = BEoptProject.Cases.SelectMany(c => c.Designs, (c, d) => new { c, d }).
                        Where(a => a.d.ID == DesignID).Select(a => a.d).FirstOrDefault();
                return _design;
            }
            internal set
            {
                if (ID == default(int) && _design == null && value != null)
                    IsNew = true;

                _design = value;
                this.DesignID = _design == null ? null : (int?)_design.ID;

                IsDirty = true;
            }
        }

        /// <summary>
        /// Whether <see cref="DesignOption"/> is selected for a <see cref="BEoptDesign"/> or not
        /// </summary>
        public bool Selected
        {
            get { return _selected; }
            set
            {
                _selected = value;
                IsDirty = true;

                if (Design != null)
                {
                    if (value)
                        Design.SynchPostRetrofitDesigns(Option.Category, true);
                    //Synchronize collection of child designs appropriately
                    if (!Design.MassSelect)
                    {
                        Design.SynchChildDesign(null);
                        //If synchronizing and this new design is selected, update its geometry to reflect retrofit options
                        if (value)
                            Design.RefreshGeometry();
                    }
                }
            }
        }
        /// <summary>
        /// User-specified age of existing equipment relative to retrofit evaluation
        /// A retrofit is considered to be existing construction if the age is nonzero. <br/>
        /// Here's the primary implementation: <br/>
        /// 1. Force load calculations to assume existing construction. <br/>
        /// 2. Calculate lifecycle costs based on whether <see cref="PhysicalPropertyType.Measurement.Lifetime"/> is less than RetrofitAge,
        ///     in which case replacement is considered to have occurred before retrofit and so standard new construction properties need to be used, or
        ///     greater than RetrofitAge, in which case replacement still needs to occur at the difference <see cref="PhysicalPropertyType.Measurement.Lifetime"/> and
        ///     RetrofitAge (and the capital component of the replacement needs to be included). <br/>
        /// 3. Set existing equipment properties to impose the correct degradation for the amount of time since the last replacement. <br/>
        /// 
        /// Age needs to be a default value for each and every retrofit EE/DR/<see cref="Material"/> substituion <see cref="BEoptDesign"/>. <br/>
        /// In general, the age is the average of the <see cref="PhysicalPropertyType.Measurement.Lifetime"/> of the material used for that option. <br/>
        /// BEcc.cs calculations: Aging = <see cref="RetrofitExistingAges"/> > 0; Refers to keys "GetYears" and "GetAge" <br/>
        /// For example, an option that doesn't change the equipment has a degradation factor of 0.9 for a lifetime of 20 years. If previous equipment was only 10 years old,
        /// at the time of retrofit, before we started saving the property, it was set to 0.95. After this, it never gets above 0.95 - i.e., we only look at how long it's been installed
        /// when gauging its performance.
        /// </summary>
        public IList<DesignOptionAge> RetrofitExistingAges
        {
            get { return _retrofitExistingAges; }
            set { _retrofitExistingAges = value; IsDirty = true; }
        }

        /// <summary>
        /// If retrofit existing ages need to be reset, set them to their original values
        /// </summary>
        public bool AgesNeedToBeReset
        {
            get { return _agesNeedToBeReset; }
            set
            {
                _agesNeedToBeReset = value;
                if (_agesNeedToBeReset)
                    RetrofitExistingAges.Clear();
            }
        }

        /// <summary>
        /// When instantiating a retrofit <see cref="BEoptDesign"/>, set <see cref="RetrofitExistingAges"/> to default values. <br/>
        /// Default value is equal to half the lifetime for that option (<see cref="PhysicalPropertyType.Measurement.Lifetime"/>) if that lifetime is
        /// less than <seealso cref="BEoptCase.DwgGeo"/>'s <see cref="DwgGeo.RetrofitAgeOfHome"/>. Otherwise, retrofit age is set to
        /// <see cref="DwgGeo.RetrofitAgeOfHome"/>.
        /// </summary>
        public void ResetAges()
        {
            RetrofitExistingAges.Clear();
            if (Design != null && Design.DesignType == BEoptDesign.DesignTypeEnum.Existing)
                foreach (PropertyLinkingGroup linkingGroup in Option.Category.LinkingGroups)
                {
                    float vall = 0.0f;
                    if (Option.EconProperties.Where(p => p.Type.Type == EconomicType.Lifetime && (p.Type.LinkingGroup == linkingGroup || linkingGroup == null)).Count() > 0)
                        vall = (float)Math.Round((Option.EconProperties.Where(p => p.Type.Type == EconomicType.Lifetime && (p.Type.LinkingGroup == linkingGroup || linkingGroup == null)).ToList()[0].Value / 2.0));
                    if (vall > Design.Case.DwgGeo.RetrofitAgeOfHome)
                        vall = Design.Case.DwgGeo.RetrofitAgeOfHome;
                    DesignOptionAge newAge = new DesignOptionAge(this, linkingGroup, vall);
                    RetrofitExistingAges.Add(newAge);
                }
            IsDirty = true;
            _agesNeedToBeReset = false;
        }
        #endregion

        #region Public Methods
        public override string ToString()
        {
            return string.Format("DesignOption, ID: {0}, Option.Name: {1}, IsSelected: {2}", ID, Option.Name, Selected);
        }

        /// <summary>
        /// Determine the point in time (relevant to the specified <see cref="PropertyLinkingGroup"/> that the existing
        /// building would need to be replaced (not for the most recent retrofit); this varies with NPV period and
        /// also if there is more than one option affecting the linking group
        /// Any option affecting the same linking group (and with <see cref="PhysicalPropertyType.Measurement.Lifetime"/> less than the existing equipment,
        /// will count as an option 'replacing' before the first replacement of existing equipment (incremental
        /// values only).  Full values, on the other hand, will not count an option as 'replacing' existing equipment
        /// any time earlier than the replacement that occurs due to <see cref="EconomicProperty.Measurement.Lifetime"/>
        /// </summary>
        /// <param name="existingDesign"><see cref="BEoptDesign"/> which is the basis for the option analyzed in this retrofit</param>
        /// <param name="linkingGroup">Linking group in question</param>
        /// <param name="aCase"><see cref="BEoptCase"/> which the childDesign's EconProperties should be calculted based on</param>
        /// <param name="optionEvalTypes">Option <see cref="RetrofitEvalType"/> in retrofit design</param>
        /// <returns>Point in time to first replacement</returns>
        public float YearsUntilFirstReplacement(BEoptDesign existingDesign, PropertyLinkingGroup linkingGroup, BEoptCase aCase,
            IDictionary<Option, RetrofitEvalType> optionEvalTypes)
        {
            return aCase.Economics.YearsUntilFirstReplacement(existingDesign, linkingGroup, aCase, Option, optionEvalTypes);
        }

        /// <summary>
        /// Perform a deep copy of <seealso cref="DesignOption"/>, including its child <seealso cref="DesignOptionAge"/>s
        /// </summary>
        /// <param name="newDesign">New design into which the design option has been deep copied</param>
        /// <returns>New deep-copied design option</returns>
        public DesignOption DeepCopy(BEoptDesign newDesign)
        {
            var designOption = (DesignOption)this.MemberwiseClone();
            designOption.FlagAsNew(0);
            designOption.Design = newDesign;
            designOption.Option = this.Option;
            designOption.RetrofitExistingAges = new List<DesignOptionAge>();
            foreach (var age in RetrofitExistingAges)
                designOption.RetrofitExistingAges.Add(age.DeepCopy(designOption));
            designOption.FlagAsNew(0);
            return designOption;
        }

        public DesignOption GetCorrespondingDesignOption(BEoptDesign aDesign)
        {
            return Option.GetCorrespondingDesignOption(aDesign);
        }

        /// <summary>
        /// Get <see cref="DesignOptionAge.Value"/> for the specified linking group
        /// </summary>
        /// <param name="LinkingGroup">Linking group to specify which value to use</param>
        /// <returns>Age value</returns>
        public float GetRetrofitExistingAge(PropertyLinkingGroup LinkingGroup)
        {
            foreach (var age in RetrofitExistingAges)
                if (age.LinkingGroup == LinkingGroup)
                    return age.Value;
            return float.NaN;
        }

        public void Save()
        {
            if(DesignID == null || DesignID != Design.ID)
                DesignID = Design.ID;
            
            List<Tuple<string, string>> fieldValues = new List<Tuple<string, string>>()
            {
                Tuple.Create("DesignID",DesignID.ToString()),
                Tuple.Create("OptionGUID",OptionID.ToString()),
                Tuple.Create("OptionRetrofitEvalTypeID",((int)_retrofitEvalType).ToString("d")),
                Tuple.Create("IsSelected", (_selected ? "1" : "0"))
            };
            base.Save(fieldValues);

            foreach (DesignOptionAge obj in RetrofitExistingAges)
                obj.Save();
        }

        /// <summary>
        /// Update <see cref="OptionID"/> from <see cref="Guid.Empty"/> once it is known
        /// </summary>
        /// <param name="newID"></param>
        public void UpdateOptionID(Guid newID)
        {
            IsDirty = true;
            OptionID = newID;
        }
        #endregion
    }
}
