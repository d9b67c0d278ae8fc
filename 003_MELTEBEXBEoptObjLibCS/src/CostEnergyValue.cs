/*
 * Holds one output point's cost and energy metrics as floats and passes them, paired with column
 * names, to the base class's Save for the BEoptOutputPointCostEnergyGraph table. Metrics can be
 * read and written by name through the properties, or by integer code through Value and SetValue,
 * and those two methods share one code-to-metric mapping. The id-based constructor stores values
 * unchanged. The OutputPoint constructor and every setter round them, and the setters also set
 * IsDirty. Save turns NaN metrics into nulls and formats the rest with the invariant culture.
 */
using System;
using System.Collections.Generic;
using MELTEBEX.BEopt.BEoptCommon;
using Tuple = System.Tuple;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class CostEnergyValue : DBProjectOutputObject
    {
        /// <summary>
        /// Passed as the table name to the base constructor by both constructors.
        /// </summary>
        private const string _tableName = "BEoptOutputPointCostEnergyGraph";

        /// <summary>
        /// Set only by the constructors. Save does not read it, because Save's parameter of the
        /// same name hides it.
        /// </summary>
        public int OutputPointID {get; private set;}
        /// <summary>
        /// Each backing field holds one metric. Outside the constructors, a field is written only
        /// through its property setter, which rounds the value and sets IsDirty.
        /// </summary>
        private float _sourceEnergySavingsPercent;
        private float _annualizedCosts;
        private float _netPresentValue;
        private float _lifeCycleCost;
        private float _sourceEnergySavingsAbs;
        private float _siteEnergySavingsAbs;
        private float _siteEnergySavingsPercent;
        private float _sourceEnergyUseAbs;
        private float _siteEnergyUseAbs;
        private float _co2SavingsAbs;
        private float _co2SavingsPercent;
        private float _co2UseAbs;
        private float _simplePayback;
        private float _modifiedPayback;
        private float _levelizedCostOfEnergy; 
        private float _internalRateOfReturn;
        private float _modifiedInternalRateOfReturn;

        /// <summary>
        /// Builds an object from values that are already known, with the given id. Every metric is
        /// stored exactly as passed, with no rounding and no setter run. The rate-of-return
        /// parameters come before the CO2 parameters, which differs from the field order, so
        /// positional callers must follow this parameter order.
        /// </summary>
        public CostEnergyValue(int id, int outputPtID, float SourceEnergySavingsPercent, float AnnualizedCosts, float NetPresentValue,
            float LifeCycleCost, float SourceEnergySavingsAbs, float SiteEnergySavingsAbs, float SiteEnergySavingsPercent, float SourceEnergyUseAbs, float SiteEnergyUseAbs, 
            float InternalRateOfReturn, float ModifiedInternalRateOfReturn, float CO2SavingsAbs, float CO2SavingsPercent, float CO2UseAbs, 
            float SimplePayback, float ModifiedPayback, float LevelizedCostOfEnergy)
            : base(id, _tableName, false)
        {
            // Only the output point's id is needed here, where the other constructor reads it from
            // an OutputPoint object.
            OutputPointID = outputPtID;
            this._sourceEnergySavingsPercent = SourceEnergySavingsPercent;
            this._annualizedCosts = AnnualizedCosts;
            this._netPresentValue = NetPresentValue;
            this._lifeCycleCost = LifeCycleCost;
            this._sourceEnergySavingsAbs = SourceEnergySavingsAbs;
            this._siteEnergySavingsAbs = SiteEnergySavingsAbs;
            this._siteEnergySavingsPercent = SiteEnergySavingsPercent;
            this._sourceEnergyUseAbs = SourceEnergyUseAbs;
            this._siteEnergyUseAbs = SiteEnergyUseAbs;
            this._internalRateOfReturn = InternalRateOfReturn;
            this._modifiedInternalRateOfReturn = ModifiedInternalRateOfReturn;
            this._co2SavingsAbs = CO2SavingsAbs;
            this._co2SavingsPercent = CO2SavingsPercent;
            this._co2UseAbs = CO2UseAbs;
            this._simplePayback = SimplePayback;
            this._modifiedPayback = ModifiedPayback;
            this._levelizedCostOfEnergy = LevelizedCostOfEnergy;
        }

        /// <summary>
        /// Builds a new object for an output point and passes 0 as the id to the base class. Every
        /// metric defaults to 0 and is rounded as it comes in: the two rates of return and the
        /// levelized cost keep four decimals, and the rest keep two. Math.Round rounds the widened
        /// double half-to-even, so 2.125 becomes 2.12 and 0.123456 becomes 0.1235. A null outputPt
        /// throws NullReferenceException when its ID is read.
        /// </summary>
        public CostEnergyValue(OutputPoint outputPt, float SourceEnergySavingsPercent = 0, float AnnualizedCosts = 0, float NetPresentValue = 0,
            float LifeCycleCost = 0, float SourceEnergySavingsAbs = 0, float SiteEnergySavingsAbs = 0, float SiteEnergySavingsPercent = 0, float SourceEnergyUseAbs = 0, float SiteEnergyUseAbs = 0,
            float InternalRateOfReturn = 0, float ModifiedInternalRateOfReturn = 0, float CO2SavingsAbs = 0, float CO2SavingsPercent = 0, float CO2UseAbs = 0,
            float SimplePayback = 0, float ModifiedPayback = 0, float LevelizedCostOfEnergy = 0)
            : base(0, _tableName, false)
        {
            this.OutputPointID = outputPt.ID;
            this._sourceEnergySavingsPercent = (float)Math.Round(SourceEnergySavingsPercent, 2);
            this._annualizedCosts = (float)Math.Round(AnnualizedCosts, 2);
            this._netPresentValue = (float)Math.Round(NetPresentValue, 2);
            this._lifeCycleCost = (float)Math.Round(LifeCycleCost, 2);
            this._sourceEnergySavingsAbs = (float)Math.Round(SourceEnergySavingsAbs, 2);
            this._siteEnergySavingsAbs = (float)Math.Round(SiteEnergySavingsAbs, 2);
            this._siteEnergySavingsPercent = (float)Math.Round(SiteEnergySavingsPercent, 2);
            this._sourceEnergyUseAbs = (float)Math.Round(SourceEnergyUseAbs, 2);
            this._siteEnergyUseAbs = (float)Math.Round(SiteEnergyUseAbs, 2);
            this._internalRateOfReturn = (float)Math.Round(InternalRateOfReturn, 4);
            this._modifiedInternalRateOfReturn = (float)Math.Round(ModifiedInternalRateOfReturn, 4);
            this._co2SavingsAbs = (float)Math.Round(CO2SavingsAbs, 2);
            this._co2SavingsPercent = (float)Math.Round(CO2SavingsPercent, 2);
            this._co2UseAbs = (float)Math.Round(CO2UseAbs, 2);
            this._simplePayback = (float)Math.Round(SimplePayback, 2);
            this._modifiedPayback = (float)Math.Round(ModifiedPayback, 2);
            this._levelizedCostOfEnergy = (float)Math.Round(LevelizedCostOfEnergy, 4);
        }
        
        /// <summary>
        /// Casts the enum member to its integer and routes it through the integer switch below. An
        /// enum member reaches a metric only if its numeric value is one of the codes listed there;
        /// any other value throws.
        /// </summary>
        public float Value(CommonEnums.EnumCostEnergyMetric type)
        {
            return Value((int)type);
        }
        /// <summary>
        /// Maps a metric code to its property getter. The codes are not contiguous (1 to 8 without
        /// 6, then 17 to 23, then 27 to 29). SetValue repeats the same mapping, so a new metric
        /// needs a case in both methods. Unlisted codes such as 0 or 6 throw a plain Exception.
        /// </summary>
        public float Value(int type)
        {
            switch (type)
            {case 2:
                    return this.AnnualizedCosts;
                case 19:
                    return this.NetPresentValue;
                case 20:
                    return this.LifeCycleCost;
                case 17:
                    return this.InternalRateOfReturn;
                case 18:
                    return this.ModifiedInternalRateOfReturn;
                case 4:
                    return this.SiteEnergySavingsAbs;
                case 5:
                    return this.SiteEnergySavingsPercent;
                case 8:
                    return this.SiteEnergyUseAbs;
                case 3:
                    return this.SourceEnergySavingsAbs;
                case 1:
                    return this.SourceEnergySavingsPercent;
                case 7:
                    return this.SourceEnergyUseAbs;
                case 21:
                    return this.CO2SavingsAbs;
                case 22:
                    return this.CO2SavingsPercent;
                case 23:
                    return this.CO2UseAbs;
                case 27:
                    return this.SimplePayback;
                case 28:
                    return this.ModifiedPayback;
                case 29:
                    return this.LevelizedCostOfEnergy;
                default:
                    throw new Exception("Cannot find CostEnergyValue");
            }
        }
        /// <summary>
        /// Writes a metric by code through its property setter, so the value is rounded and IsDirty
        /// is set. For example, SetValue(17, 0.087654f) stores 0.0877 as InternalRateOfReturn.
        /// Unlisted codes throw before any field changes.
        /// </summary>
        public void SetValue(int type, float value)
        {
            switch (type)
            {
                case 2:
                    this.AnnualizedCosts = value;
                    break;
                case 19:
                    NetPresentValue = value;
                    break;
                case 20:
                    LifeCycleCost = value;
                    break;
                case 17:
                    InternalRateOfReturn = value;
                    break;
                case 18:
                    ModifiedInternalRateOfReturn = value;
                    break;
                case 4:
                    this.SiteEnergySavingsAbs = value;
                    break;
                case 5:
                    this.SiteEnergySavingsPercent = value;
                    break;
                case 8:
                    this.SiteEnergyUseAbs = value;
                    break;
                case 3:
                    this.SourceEnergySavingsAbs = value;
                    break;
                case 1:
                    this.SourceEnergySavingsPercent = value;
                    break;
                case 7:
                    this.SourceEnergyUseAbs = value;
                    break;
                case 21:
                    this.CO2SavingsAbs = value;
                    break;
                case 22:
                    this.CO2SavingsPercent = value;
                    break;
                case 23:
                    this.CO2UseAbs = value;
                    break;
                case 27:
                    this.SimplePayback = value;
                    break;
                case 28:
                    this.ModifiedPayback = value;
                    break;
                case 29:
                    this.LevelizedCostOfEnergy = value;
                    break;
                default:
                    throw new Exception("Cannot find CostEnergyValue");
            }
        }
        /// <summary>
        /// Every setter rounds before it stores and then sets IsDirty, so assigning the current
        /// value still marks the object dirty. These setters keep two decimals, so 1234.567 becomes
        /// 1234.57.
        /// </summary>
        public float SourceEnergySavingsPercent { get { return this._sourceEnergySavingsPercent; } set { this._sourceEnergySavingsPercent = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float AnnualizedCosts { get { return this._annualizedCosts; } set { this._annualizedCosts = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float NetPresentValue { get { return this._netPresentValue; } set { this._netPresentValue = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float LifeCycleCost { get { return this._lifeCycleCost; } set { this._lifeCycleCost = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float SourceEnergySavingsAbs { get { return this._sourceEnergySavingsAbs; } set { this._sourceEnergySavingsAbs = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float SiteEnergySavingsAbs { get { return this._siteEnergySavingsAbs; } set { this._siteEnergySavingsAbs = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float SiteEnergySavingsPercent { get { return this._siteEnergySavingsPercent; } set { this._siteEnergySavingsPercent = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float SourceEnergyUseAbs { get { return this._sourceEnergyUseAbs; } set { this._sourceEnergyUseAbs = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float SiteEnergyUseAbs{ get { return this._siteEnergyUseAbs; } set { this._siteEnergyUseAbs = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float CO2SavingsAbs { get { return this._co2SavingsAbs; } set { this._co2SavingsAbs = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float CO2SavingsPercent { get { return this._co2SavingsPercent; } set { this._co2SavingsPercent = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float CO2UseAbs { get { return this._co2UseAbs; } set { this._co2UseAbs = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float SimplePayback { get { return this._simplePayback; } set { this._simplePayback = (float)Math.Round(value, 2); this.IsDirty = true; } }
        public float ModifiedPayback { get { return this._modifiedPayback; } set { this._modifiedPayback = (float)Math.Round(value, 2); this.IsDirty = true; } }
        /// <summary>
        /// These three setters keep four decimals instead of two, which matches the rounding in the
        /// OutputPoint constructor.
        /// </summary>
        public float LevelizedCostOfEnergy { get { return this._levelizedCostOfEnergy; } set { this._levelizedCostOfEnergy = (float)Math.Round(value, 4); this.IsDirty = true; } }
        public float InternalRateOfReturn { get { return this._internalRateOfReturn; } set { this._internalRateOfReturn = (float)Math.Round(value, 4); this.IsDirty = true; } }
        public float ModifiedInternalRateOfReturn { get { return this._modifiedInternalRateOfReturn; } set { this._modifiedInternalRateOfReturn = (float)Math.Round(value, 4); this.IsDirty = true; } }

        
        /// <summary>
        /// Pairs each column name with its value as text and passes the list to the base class's
        /// Save. The OutputPointID parameter hides the property, so the OutputPointID column gets
        /// the argument, which can differ from the id stored at construction. A NaN metric is sent
        /// as null. Other metrics are formatted with the invariant culture, so the decimal
        /// separator is a period in any locale, and 1234.57 is sent as "1234.57".
        /// </summary>
        public void Save(int OutputPointID)
        {
            base.Save(new List<Tuple<string, string>>()
            {
                Tuple.Create<string, string>("OutputPointID", OutputPointID.ToString()),
                Tuple.Create<string, string>("SourceEnergySavingsPercent", (float.IsNaN(this._sourceEnergySavingsPercent) ? null : this._sourceEnergySavingsPercent.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("AnnualizedCosts", (float.IsNaN(this._annualizedCosts) ? null : this._annualizedCosts.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("NetPresentValue", (float.IsNaN(this._netPresentValue) ? null : this._netPresentValue.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("LifeCycleCost", (float.IsNaN(this._lifeCycleCost) ? null : this._lifeCycleCost.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("SourceEnergySavingsAbs", (float.IsNaN(this._sourceEnergySavingsAbs) ? null : this._sourceEnergySavingsAbs.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("SiteEnergySavingsAbs", (float.IsNaN(this._siteEnergySavingsAbs) ? null : this._siteEnergySavingsAbs.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("SiteEnergySavingsPercent", (float.IsNaN(this._siteEnergySavingsPercent) ? null : this._siteEnergySavingsPercent.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("SourceEnergyUseAbs", (float.IsNaN(this._sourceEnergyUseAbs) ? null : this._sourceEnergyUseAbs.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("SiteEnergyUseAbs", (float.IsNaN(this._siteEnergyUseAbs) ? null : this._siteEnergyUseAbs.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("InternalRateOfReturn", (float.IsNaN(this._internalRateOfReturn) ? null : this._internalRateOfReturn.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("ModifiedInternalRateOfReturn", (float.IsNaN(this._modifiedInternalRateOfReturn) ? null : this._modifiedInternalRateOfReturn.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("CO2SavingsAbs", (float.IsNaN(this._co2SavingsAbs) ? null : this._co2SavingsAbs.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("CO2SavingsPercent", (float.IsNaN(this._co2SavingsPercent) ? null : this._co2SavingsPercent.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("CO2UseAbs", (float.IsNaN(this._co2UseAbs) ? null : this._co2UseAbs.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("SimplePayback", (float.IsNaN(this._simplePayback) ? null : this._simplePayback.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("ModifiedPayback", (float.IsNaN(this._modifiedPayback) ? null : this._modifiedPayback.ToString(System.Globalization.CultureInfo.InvariantCulture))),
                Tuple.Create<string, string>("LevelizedCostOfEnergy", (float.IsNaN(this._levelizedCostOfEnergy) ? null : this._levelizedCostOfEnergy.ToString(System.Globalization.CultureInfo.InvariantCulture)))
             });
        }
    }
}
