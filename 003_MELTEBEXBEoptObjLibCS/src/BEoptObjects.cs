/*
 * Defines plain data holders for end uses, fuel types, actions and action types, plus a few
 * lookups. EndUse builds its output name by adding a fuel abbreviation when a FuelType is
 * attached. FuelType offers a case-insensitive lookup by name over a list. Action resolves its
 * Category and ActionType lazily from BEoptProject's shared collections by id and caches the first
 * match, so those collections need to be filled before first access.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class EndUse
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public string Units { get; set; }
        public bool IsSiteEnergy { get; set; }
        public string OutputName { get; set; }

        /// <summary>
        /// Example: OutputName "Heating" with a FuelType named "Natural gas" yields "Heating (G)".
        /// A fuel name the switch does not list yields OutputName unchanged, because the
        /// abbreviation is then empty.
        /// </summary>
        public string EndUseOutputName
        {
            get
            {
                if (this.FuelType != null)
                    return OutputName + GetFuelTypeAbbreviation(this.FuelType.Name);
                else
                    return OutputName;
            }
        }

        public bool IsConsumption { get; set; }
        public bool IsProduction { get; set; }
        public FuelType FuelType { get; set; }
        public int OutputOrderNum { get; set; }

        // Constructor
        public EndUse(string name, string units, string outputName, int id, bool isSiteEnergy, bool isConsumption, FuelType ft, int orderNum)
        {
            ID = id;
            Name = name;
            Units = units;
            OutputName = outputName;
            IsSiteEnergy = isSiteEnergy;
            IsConsumption = isConsumption;
            // IsProduction is derived as the opposite of isConsumption only here; setting either
            // property later does not update the other.
            IsProduction = !isConsumption;
            this.FuelType = ft;
            OutputOrderNum = orderNum;
        }

        public override string ToString()
        {
            // Formats FuelType through its default ToString, since FuelType does not override it
            // here.
            return String.Format("(EndUse, FuelType: {0}, IsConsumption: {1})", this.FuelType, IsConsumption);
        }

        private string GetFuelTypeAbbreviation(string fuelType)
        {
            // Matching is exact and case-sensitive, unlike GetFuelType, so "natural gas" gets no
            // abbreviation.
            switch (fuelType)
            {
                case "Electricity":
                    return " (E)";
                case "Natural gas":
                    return " (G)";
                case "Propane":
                    return " (P)";
                case "Oil":
                    return " (O)";
                default:
                    return String.Empty;
            }
        }
    }

    public class FuelType
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public string Letter { get; set; }
        public string FuelSiteUnits { get; set; }
        public float DefaultSourceToSiteRatio { get; set; }
        public float DefaultCO2eFactor { get; set; }
        public string DefaultBTUPerGalConversionFactor { get; set; }
        public float DefaultAvgRate { get; set; }
        public float DefaultMarginalRate { get; set; }
        public bool DefaultHasFixedCharge { get; set; }
        public float DefaultMonthlyFixedCharge { get; set; }
        public bool DefaultHasSellbackRate { get; set; }
        public float DefaultSellbackRate { get; set; }
        public float DefaultRealEscalationRate { get; set; }
        public MarginalRateTypes DefaultMarginalRateType { get; set; }
        public SellbackRateTypes DefaultSellbackRateType { get; set; }
        
        public FuelType(String name, int id, String letter, String siteUnits, float defaultSourceRatio, float defaultCO2eFactor, String defaultBTUConvFactor,
            float defaultMarginalRate, bool defaultHasFixedCharge, float defaultMonthlyFixedCharge, MarginalRateTypes defaultMarginalRateType,
            bool defaultHasSellbackRate, float defaultRealEscalationRate)
        {
            this.ID = id;
            this.Name = name;
            this.Letter = letter;
            this.FuelSiteUnits = siteUnits;
            this.DefaultSourceToSiteRatio = defaultSourceRatio;
            this.DefaultCO2eFactor = defaultCO2eFactor;
            this.DefaultBTUPerGalConversionFactor = defaultBTUConvFactor;
            this.DefaultMarginalRate = defaultMarginalRate;
            this.DefaultHasFixedCharge = defaultHasFixedCharge;
            this.DefaultMonthlyFixedCharge = defaultMonthlyFixedCharge;
            this.DefaultMarginalRateType = defaultMarginalRateType;
            this.DefaultHasSellbackRate = defaultHasSellbackRate;
            // The sellback default is copied from the marginal rate rather than taken from a
            // parameter. DefaultSellbackRate and DefaultAvgRate are not constructor inputs, and
            // DefaultSellbackRateType keeps its enum default.
            this.DefaultSellbackRate = this.DefaultMarginalRate;
            this.DefaultRealEscalationRate = defaultRealEscalationRate;
            this.DefaultAvgRate = 0;
        }

        /// <summary>
        /// Returns the first item whose Name equals lookingFor, ignoring case under the invariant
        /// culture. It returns null for no match or an empty list, and a null list throws when
        /// foreach starts.
        /// </summary>
        public static FuelType GetFuelType(IList<FuelType> theCollection, String lookingFor)
        {
            foreach (FuelType forThisItem in theCollection)
            {
                if (String.Equals(lookingFor, forThisItem.Name, StringComparison.InvariantCultureIgnoreCase))
                    return forThisItem;
            }
            return null;
        }
    }

    public class Action
    {
        /// <summary>
        /// Values run from Keep = 1 up to Acquire = 7, each following member adding one.
        /// </summary>
        public enum ActionTypes { Keep = 1, Add, Provide, Subtract, Disconnect, Replace, Acquire }
        private readonly IList<EconomicProperty> _defaultEconProperties;
        private Category _category;
        private ActionType _actionType;

        public int ActionId { get; set; }
        public int ActionTypeId { get; set; }
        public string Name { get; set; }
        public int CategoryId { get; set; }

        public Action(int actionId, int actionTypeId, int categoryId, string name)
        {
            this.ActionId = actionId;
            this.ActionTypeId = actionTypeId;
            this.CategoryId = categoryId;
            this.Name = name;
            this._defaultEconProperties = new List<EconomicProperty>();
        }

        public override string ToString()
        {
            // Reading Category and ActionType here triggers their lazy lookups, so ToString can
            // query the project collections.
            return String.Format("({0}: Category: {1}, Action Type: {2})", this.Name, (this.Category == null) ? "Null" : this.Category.ToString(),
                (this.ActionType == null) ? "Null" : this.ActionType.ToString());
        }

        public Category Category
        {
            get
            {
                // Only a found category is cached. A null result is not kept, so each access
                // reruns the query until a match exists. A cached match is kept even if
                // AllCategories changes later.
                if (null == _category)
                    _category = (from cat in BEoptProject.AllCategories
                                 where cat.ID == this.CategoryId
                                 select cat).FirstOrDefault();
                return _category;
            }
        }

        public ActionType ActionType
        {
            get
            {
                // Same lazy pattern as Category, matching ActionTypeId against
                // BEoptProject.ActionTypes.
                if (null == _actionType)
                    _actionType = (from act in BEoptProject.ActionTypes
                                   where act.ActionTypeId == this.ActionTypeId
                                   select act).FirstOrDefault();
                return _actionType;
            }
        }

        /// <summary>
        /// Exposes the live list created in the constructor. Callers fill it directly, and the
        /// readonly field is never replaced.
        /// </summary>
        public IList<EconomicProperty> DefaultEcoProperties
        {
            get { return _defaultEconProperties; }
        }
    }

    public class ActionType
    {
        public int ActionTypeId { get; set; }
        public string Name { get; set; }
        public int BeforeMultiplier { get; set; }
        public int AfterMultiplier { get; set; }
        public BEoptCase.ApplicationTypeEnum ApplicationType { get; set; }

        public ActionType(int actionTypeId, string name, int beforeMultiplier, int afterMultiplier, BEoptCase.ApplicationTypeEnum applicationType)
        {
            this.ActionTypeId = actionTypeId;
            this.Name = name;
            this.BeforeMultiplier = beforeMultiplier;
            this.AfterMultiplier = afterMultiplier;
            this.ApplicationType = applicationType;
        }

        public override string ToString()
        {
            return String.Format("({0}, Application Type: {1})", this.Name, this.ApplicationType);
        }
    }
}
