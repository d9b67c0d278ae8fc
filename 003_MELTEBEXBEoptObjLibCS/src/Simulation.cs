/*
 * Holds one simulation's HVAC sizing choices, the building properties it was run with, and its
 * cost multipliers, end-use results and utility bills. Two simulations count as equivalent when
 * the hashes of their sorted property lists match and their sizing settings agree, which lets
 * GetOrigSimIfEquivalent hand back an existing simulation in place of a new one. Hydrate loads the
 * three result lists lazily from the output temp database by merging this simulation's rows over
 * those of the case's reference simulation, and Dehydrate releases them. A pending-reference count
 * drives both: raising it from zero calls Hydrate, and dropping it to zero calls Dehydrate.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data.SQLite;
using System.Windows.Forms;
using MELTEBEX.BEopt.BEoptCommon;
using NLog;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class Simulation : DBProjectOutputObject
    {
        /// <summary>
        /// Table name that every constructor passes to the base class, so all instances read and
        /// write the same table.
        /// </summary>
        const String _tableName = "BEoptSimulation";
        /// <summary>
        /// Save sets this for the duration of a save and clears it afterwards; nothing else in this
        /// class reads it.
        /// </summary>
        public bool SkipLoadingFromDB { get; set; }
        /// <summary>
        /// These result lists can be null: the ID constructor leaves them null, Hydrate fills them,
        /// and Dehydrate clears them and sets them back to null.
        /// </summary>
        IList<SimulationCostMultiplier> _costMultipliers;
        IList<SimulationEndUse> _endUses;
        IList<SimulationUtilityBill> _utilityBills;

        /// <summary>
        /// Case whose RefOutputPoint supplies the reference simulation used by Save, Hydrate and
        /// Dehydrate; it is fixed at construction.
        /// </summary>
        private readonly BEoptCase _case;
        public string Name = "";

        public string XmlFileName { get; set; }

        public CommonEnums.SimulationStatus Status { get; set; }

        /// <summary>
        /// Sizing mode and optional fixed capacity for each of the three systems; the public
        /// setters mark the object dirty, but the constructors write these fields directly and do
        /// not.
        /// </summary>
        private HVACsizeType _coolingSizeType;
        private HVACsizeType _heatingSizeType;
        private HVACsizeType _supplHeatingSizeType;
        private Nullable<float> _fixedCoolingSizeTons;
        private Nullable<float> _fixedHeatingSizekBtuh;
        private Nullable<float> _fixedSupplHeatingSizekBtuh;
        /// <summary>
        /// Cached property list, set by a constructor or on the first call to Properties;
        /// ClearCache sets it back to null.
        /// </summary>
        private IList<PhysicalProperty> _properties;
        /// <summary>
        /// Cached hash of the property list, computed on the first PropertiesHash call and returned
        /// as is after that.
        /// </summary>
        private String _propertiesHash;

        /// <summary>
        /// Count of output points still expected to reference this simulation. The
        /// NumOutputPointRefsPending setter acts when the count moves to or from zero; writing this
        /// field directly, as the constructors do, triggers neither Hydrate nor Dehydrate.
        /// </summary>
        internal int _numOutputPointRefsPending = 0;

        /// <summary>
        /// Used when the simulation already has an ID: the result lists stay null and the pending
        /// count stays 0, so they are built only by a later Hydrate, for example when the count is
        /// raised through the property.
        /// </summary>
        public Simulation(int id, HVACsizeType CoolingSizeType, HVACsizeType HeatingSizeType, HVACsizeType SupplHeatingSizeType, Nullable<float> CoolingSizeTons, Nullable<float> HeatingSizekBtuh, Nullable<float> SupplHeatingSizekBtuh, BEoptCase aCase)
            : base(id, _tableName, false)
        {
            this._coolingSizeType = CoolingSizeType;
            this._heatingSizeType = HeatingSizeType;
            this._supplHeatingSizeType = SupplHeatingSizeType;
            this._fixedCoolingSizeTons = CoolingSizeTons;
            this._fixedHeatingSizekBtuh = HeatingSizekBtuh;
            this._fixedSupplHeatingSizekBtuh = SupplHeatingSizekBtuh;
            this.XmlFileName = "";
            this._case = aCase;
        }

        /// <summary>
        /// Creates a simulation with ID 0 from a ready property list, which is stored as the same
        /// list object, not a copy. The result lists start empty, and one output-point reference is
        /// counted as pending without calling Hydrate.
        /// </summary>
        public Simulation(IList<PhysicalProperty> propSet, HVACsizeType CoolingSizeType, HVACsizeType HeatingSizeType, HVACsizeType SupplHeatingSizeType, Nullable<float> CoolingSizeTons, Nullable<float> HeatingSizekBtuh, Nullable<float> SupplHeatingSizekBtuh, BEoptCase aCase)
            : base(0, _tableName, false)
        {
            this.XmlFileName = "";
            _costMultipliers = new List<SimulationCostMultiplier>();
            _endUses = new List<SimulationEndUse>();
            _utilityBills = new List<SimulationUtilityBill>();
            _properties = propSet;
            this._coolingSizeType = CoolingSizeType;
            this._heatingSizeType = HeatingSizeType;
            this._supplHeatingSizeType = SupplHeatingSizeType;
            this._fixedCoolingSizeTons = CoolingSizeTons;
            this._fixedHeatingSizekBtuh = HeatingSizekBtuh;
            this._fixedSupplHeatingSizekBtuh = SupplHeatingSizekBtuh;
            this._numOutputPointRefsPending = 1;
            this._case = aCase;
        }

        /// <summary>
        /// Same as the property-list constructor, except that the list is flattened from every
        /// property of each design option's Option, in option order.
        /// </summary>
        public Simulation(IList<DesignOption> designOptions, HVACsizeType CoolingSizeType, HVACsizeType HeatingSizeType, HVACsizeType SupplHeatingSizeType, Nullable<float> CoolingSizeTons, Nullable<float> HeatingSizekBtuh, Nullable<float> SupplHeatingSizekBtuh, BEoptCase aCase)
            : base(0, _tableName, false)
        {
            this.XmlFileName = "";
            _costMultipliers = new List<SimulationCostMultiplier>();
            _endUses = new List<SimulationEndUse>();
            _utilityBills = new List<SimulationUtilityBill>();

            _properties = new List<PhysicalProperty>();
            foreach (DesignOption option in designOptions)
            {
                foreach (PhysicalProperty prop in option.Option.Properties)
                {
                    _properties.Add(prop);
                }
            }

            this._coolingSizeType = CoolingSizeType;
            this._heatingSizeType = HeatingSizeType;
            this._supplHeatingSizeType = SupplHeatingSizeType;
            this._fixedCoolingSizeTons = CoolingSizeTons;
            this._fixedHeatingSizekBtuh = HeatingSizekBtuh;
            this._fixedSupplHeatingSizekBtuh = SupplHeatingSizekBtuh;
            this._numOutputPointRefsPending = 1;
            this._case = aCase;
        }

        /// <summary>
        /// Drops only the cached property list, so the next Properties call rebuilds it from a
        /// case; the cached hash and the result lists are left untouched.
        /// </summary>
        public void ClearCache()
        {
            this._properties = null;
        }

        public IList<PhysicalProperty> Properties(BEoptCase aCase)
        {
            // The list is built only when nothing is cached; once set, later calls return the same
            // list even when a different aCase is passed.
            if (_properties == null)
            {
                // Finds the first output period, across all output points, whose simulation has
                // this ID, then the output point that owns it; both are expected to exist.
                OutputPeriod p = aCase.OutputPoints.SelectMany(op => op.OutputPeriods).Where(a => a.Sim.ID == this.ID).FirstOrDefault();
                OutputPoint op = aCase.OutputPoints.Where(op2 => op2 == p.OutputPt).FirstOrDefault();
                // For the Simulation application type the list is every property of every option
                // on that output point; otherwise it is what GetPropertiesForYear returns for the
                // period's start year against the existing design.
                if (aCase.ApplicationType == BEoptCase.ApplicationTypeEnum.Simulation)
                {
                    IList<PhysicalProperty> props = new List<PhysicalProperty>();
                    foreach (OutputPointOption option in op.OutputPointOptions)
                    {
                        foreach (PhysicalProperty prop in option.Option.Properties)
                        {
                            props.Add(prop);
                        }
                    }
                    _properties = props;
                }
                else
                {
                    _properties = op.GetPropertiesForYear(p.StartYear, op.OutputPointOptions, aCase.GetDesign(BEoptDesign.DesignTypeEnum.Existing));
                }
            }
            return _properties;
        }

        public String PropertiesHash(BEoptCase aCase)
        {
            // Computed once from Properties(aCase), so aCase matters only on this first call.
            if (_propertiesHash == null)
            {
                _propertiesHash = GetHashFromPropertyList(Properties(aCase));
            }
            return _propertiesHash;
        }

        /// <summary>
        /// Concatenates, for each property, the category XmlName, the property-type XmlName and the
        /// upper-cased value, each followed by '|', then hashes the result with
        /// CommonMethods.CalculateHash. Sorting by PropertyTypeId makes the hash independent of
        /// list order, and upper-casing makes values that differ only in case hash alike. For
        /// example, 'r13' and 'R13' for the same type both give the segment 'Cat|Type|R13|'.
        /// Properties that share a PropertyTypeId keep their input order, because OrderBy is
        /// stable.
        /// </summary>
        public static String GetHashFromPropertyList(IList<PhysicalProperty> props)
        {
            StringBuilder sbProps = new StringBuilder();
            foreach (PhysicalProperty prop in props.OrderBy(p => p.PhysicalPropertyType.PropertyTypeId).ToList())
            {
                sbProps.Append(prop.Option.Category.XmlName + "|" + prop.PhysicalPropertyType.XmlName + "|" + prop.Value.ToUpper() + "|");
            }
            return CommonMethods.CalculateHash(sbProps.ToString());
        }

        /// <summary>
        /// Each sizing setter stores the value and sets IsDirty, even when the new value equals the
        /// old one.
        /// </summary>
        public HVACsizeType CoolingSizeType
        {
            get
            {
                return this._coolingSizeType;
            }
            set
            {
                this._coolingSizeType = value;
                IsDirty = true;
            }
        }

        public HVACsizeType HeatingSizeType
        {
            get
            {
                return this._heatingSizeType;
            }
            set
            {
                this._heatingSizeType = value;
                IsDirty = true;
            }
        }

        public HVACsizeType SupplHeatingSizeType
        {
            get
            {
                return this._supplHeatingSizeType;
            }
            set
            {
                this._supplHeatingSizeType = value;
                IsDirty = true;
            }
        }

        public Nullable<float> FixedCoolingSizeTons
        {
            get
            {
                return this._fixedCoolingSizeTons;
            }
            set
            {
                this._fixedCoolingSizeTons = value;
                IsDirty = true;
            }
        }

        public Nullable<float> FixedHeatingSizekBtuh
        {
            get
            {
                return this._fixedHeatingSizekBtuh;
            }
            set
            {
                this._fixedHeatingSizekBtuh = value;
                IsDirty = true;
            }
        }

        public Nullable<float> FixedSupplHeatingSizekBtuh
        {
            get
            {
                return this._fixedSupplHeatingSizekBtuh;
            }
            set
            {
                this._fixedSupplHeatingSizekBtuh = value;
                IsDirty = true;
            }
        }

        /// <summary>
        /// The setter acts only on transitions. Moving from 0 to a positive value calls Hydrate,
        /// and moving from a positive value to 0 calls Dehydrate; in both cases the field is
        /// assigned only after that call. Moves between positive values, such as 1 to 2, call
        /// neither.
        /// </summary>
        internal int NumOutputPointRefsPending
        {
            get
            {
                return this._numOutputPointRefsPending;
            }
            set
            {
                if (_numOutputPointRefsPending == 0 && value > 0)
                {
                    Hydrate();
                }
                else if (_numOutputPointRefsPending > 0 && value == 0)
                {
                    Dehydrate();
                }
                _numOutputPointRefsPending = value;
            }
        }

        /// <summary>
        /// CostMultipliers can be replaced from outside. EndUses and UtilityBills hand out the
        /// current list objects, which Dehydrate clears in place.
        /// </summary>
        public IList<SimulationCostMultiplier> CostMultipliers
        {
            get { return _costMultipliers; }
            set { _costMultipliers = value;}
        }

        public IList<SimulationEndUse> EndUses
        {
            get { return _endUses; }
        }

        public IList<SimulationUtilityBill> UtilityBills
        {
            get { return _utilityBills; }
        }

        /// <summary>
        /// Compares the cached property hashes of the two simulations, both computed against the
        /// same case.
        /// </summary>
        private bool PropertiesEqual(Simulation sim, BEoptCase aCase)
        {
            return (PropertiesHash(aCase) == sim.PropertiesHash(aCase));
        }

        /// <summary>
        /// Passes the other simulation's settings as the first of each pair and this one's as the
        /// second.
        /// </summary>
        private bool HVACcapacitiesEqual(Simulation sim)
        {
            return Simulation.EqualHVACcapacities(sim.CoolingSizeType, this.CoolingSizeType, sim.HeatingSizeType, this.HeatingSizeType, sim.SupplHeatingSizeType, this.SupplHeatingSizeType, sim.FixedCoolingSizeTons, this.FixedCoolingSizeTons, sim.FixedHeatingSizekBtuh, this.FixedHeatingSizekBtuh, sim.FixedSupplHeatingSizekBtuh, this.FixedSupplHeatingSizekBtuh);
        }

        /// <summary>
        /// Determines whether two sets of equipment sizes are equal.
        /// </summary>
        /// <param name="CoolingSizeType1">The first cooling sizing type to be compared</param>
        /// <param name="CoolingSizeType2">The second cooling sizing type to be compared</param>
        /// <param name="HeatingSizeType1">The first heating sizing type to be compared</param>
        /// <param name="HeatingSizeType2">The second heating sizing type to be compared</param>
        /// <param name="SupplHeatingSizeType1">The first supplemental heating sizing type to be compared</param>
        /// <param name="SupplHeatingSizeType2">The second supplemental heating sizing type to be compared</param>
        /// <param name="FixedCoolingSizeTons1">The first fixed cooling size to be compared</param>
        /// <param name="FixedCoolingSizeTons2">The second fixed cooling size to be compared</param>
        /// <param name="FixedHeatingSizekBtuh1">The first fixed heating size to be compared</param>
        /// <param name="FixedHeatingSizekBtuh2">The second fixed heating size to be compared</param>
        /// <param name="FixedSupplHeatingSizekBtuh1">The first fixed supplemental heating size to be compared</param>
        /// <param name="FixedSupplHeatingSizekBtuh2">The second fixed supplemental heating size to be compared</param>
        /// <returns>True if the two sets of sizing types and sizes are equivalent; otherwise, false.</returns>
        public static bool EqualHVACcapacities(HVACsizeType CoolingSizeType1, HVACsizeType CoolingSizeType2, HVACsizeType HeatingSizeType1, HVACsizeType HeatingSizeType2, HVACsizeType SupplHeatingSizeType1, HVACsizeType SupplHeatingSizeType2, Nullable<float> FixedCoolingSizeTons1, Nullable<float> FixedCoolingSizeTons2, Nullable<float> FixedHeatingSizekBtuh1, Nullable<float> FixedHeatingSizekBtuh2, Nullable<float> FixedSupplHeatingSizekBtuh1, Nullable<float> FixedSupplHeatingSizekBtuh2)
        {
            // All three systems are checked the same way. When both sides are fixedSize or
            // sameAsExisting, the sizes must be equal; two nulls count as equal, and a null
            // against a number counts as different. Otherwise the pair differs if either side is
            // not autosize yet has a size set. Examples: fixedSize 3 against sameAsExisting 3
            // matches; autosize against fixedSize 3 differs; autosize with 2.5 against autosize
            // with null matches, because sizes are ignored under autosize; fixedSize with null
            // against autosize also matches.
            if ((CoolingSizeType1 == HVACsizeType.fixedSize || CoolingSizeType1 == HVACsizeType.sameAsExisting) && (CoolingSizeType2 == HVACsizeType.fixedSize || CoolingSizeType2 == HVACsizeType.sameAsExisting))
            {
                if (FixedCoolingSizeTons1 != FixedCoolingSizeTons2)
                {
                    return false;
                }
            }
            else if ((CoolingSizeType1 != HVACsizeType.autosize && FixedCoolingSizeTons1 != null) || (CoolingSizeType2 != HVACsizeType.autosize && FixedCoolingSizeTons2 != null))
            {
                return false;
            }
            // Heating follows the same rule as cooling, and supplemental heating below does as
            // well.
            if ((HeatingSizeType1 == HVACsizeType.fixedSize || HeatingSizeType1 == HVACsizeType.sameAsExisting) && (HeatingSizeType2 == HVACsizeType.fixedSize || HeatingSizeType2 == HVACsizeType.sameAsExisting))
            {
                if (FixedHeatingSizekBtuh1 != FixedHeatingSizekBtuh2)
                {
                    return false;
                }
            }
            else if ((HeatingSizeType1 != HVACsizeType.autosize && FixedHeatingSizekBtuh1 != null) || (HeatingSizeType2 != HVACsizeType.autosize && FixedHeatingSizekBtuh2 != null))
            {
                return false;
            }
            if ((SupplHeatingSizeType1 == HVACsizeType.fixedSize || SupplHeatingSizeType1 == HVACsizeType.sameAsExisting) && (SupplHeatingSizeType2 == HVACsizeType.fixedSize || SupplHeatingSizeType2 == HVACsizeType.sameAsExisting))
            {
                if (FixedSupplHeatingSizekBtuh1 != FixedSupplHeatingSizekBtuh2)
                {
                    return false;
                }
            }
            else if ((SupplHeatingSizeType1 != HVACsizeType.autosize && FixedSupplHeatingSizekBtuh1 != null) || (SupplHeatingSizeType2 != HVACsizeType.autosize && FixedSupplHeatingSizekBtuh2 != null))
            {
                return false;
            }
            return true;
        }

        public bool HasData()
        {
            // A missing or empty end-use list, such as one left after dehydrating, also counts as no data.
            if (EndUses == null || EndUses.Count == 0)
            {
                return false;
            }
            foreach (SimulationEndUse eu in EndUses)
            {
                // A single end use with an annual value at or below -9.999999e6 makes the whole
                // simulation count as having no data.
                if (eu.AnnualValue <= -9.999999e6f)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Compares categories with == and display units case-insensitively. FirstOrDefault yields
        /// 0 when nothing matches, so a missing multiplier returns 0 rather than failing.
        /// CostMultipliers must not be null, which rules out a dehydrated simulation or one from
        /// the ID constructor that has not yet been hydrated.
        /// </summary>
        public float GetCostMultiplierForEconPropType(EconomicPropertyType EconPropType)
        {
            return CostMultipliers.Where(cm => cm.Category == EconPropType.Category && cm.DisplayUnits.ToLower() == EconPropType.DisplayUnits.ToLower()).Select(cm => cm.Value).FirstOrDefault();
        }

        /// <summary>
        /// Same lookup, but it matches on the category ID instead of the category object.
        /// </summary>
        public float GetCostMultiplierForEconPropType(int catID, string displayUnits)
        {
            return CostMultipliers.Where(cm => cm.Category.ID == catID && cm.DisplayUnits.ToLower() == displayUnits.ToLower()).Select(cm => cm.Value).FirstOrDefault();
        }

        /// <summary>
        /// Unlike the cost-multiplier lookups, this uses First, so an end-use ID missing from the
        /// list throws InvalidOperationException instead of returning 0. The list must be hydrated;
        /// the source and CO2e lookups below follow the same rule.
        /// </summary>
        public float GetEndUseAnnualValue(int EndUseID)
        {
            return EndUses.Where(eu => eu.EndUse.ID == EndUseID).Select(eu => eu.AnnualValue).First();
        }

        public float GetEndUseAnnualSourceValue(int EndUseID)
        {
            return EndUses.Where(eu => eu.EndUse.ID == EndUseID).Select(eu => eu.AnnualSourceValue).First();
        }

        public float GetEndUseAnnualCO2eValue(int EndUseID)
        {
            return EndUses.Where(eu => eu.EndUse.ID == EndUseID).Select(eu => eu.AnnualCO2eValue).First();
        }

        /// <summary>
        /// The utility-bill lookups by fuel type also use First, so they throw when the fuel type
        /// is absent and need hydrated lists.
        /// </summary>
        public float GetFixedAnnualCharge(int fuelTypeID)
        {
            return UtilityBills.Where(ub => ub.FuelType.ID == fuelTypeID).Select(ub => ub.FixedAnnualCharge).First();
        }

        public float GetEnergyAnnualCharge(int fuelTypeID)
        {
            return UtilityBills.Where(ub => ub.FuelType.ID == fuelTypeID).Select(ub => ub.EnergyAnnualCharge).First();
        }

        public float GetDemandAnnualCharge(int fuelTypeID)
        {
            return UtilityBills.Where(ub => ub.FuelType.ID == fuelTypeID).Select(ub => ub.DemandAnnualCharge).First();
        }

        public float GetProductionAnnualCredit(int fuelTypeID)
        {
            return UtilityBills.Where(ub => ub.FuelType.ID == fuelTypeID).Select(ub => ub.ProductionAnnualCredit).First();
        }

        /// <summary>
        /// Equivalent means the same property hash and matching HVAC sizing. The hash check runs
        /// first, and &amp;&amp; skips the sizing check when the hashes differ.
        /// </summary>
        public bool IsEquivalentSimulation(Simulation sim, BEoptCase aCase)
        {
            if (sim.PropertiesEqual(this, aCase) && sim.HVACcapacitiesEqual(this))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Scans the output points and their simulations in order and returns the first one
        /// equivalent to this simulation, or null if there is none. The match's pending count is
        /// raised through the property, so a match whose count was 0 is hydrated before it is
        /// returned.
        /// </summary>
        public Simulation GetOrigSimIfEquivalent(IList<OutputPoint> OutputPoints, BEoptCase aCase)
        {
            foreach (OutputPoint otherOutputPoint in OutputPoints)
            {
                foreach (Simulation sim in otherOutputPoint.Simulations)
                {
                    if (sim.IsEquivalentSimulation(this, aCase))
                    {
                        sim.NumOutputPointRefsPending += 1;
                        return sim;
                    }
                }
            }
            return null;
        }

        public void Save()
        {
            // The flag stays set while this simulation and all its child rows are written, and is
            // reset at the end.
            this.SkipLoadingFromDB = true;
            // Columns are sent as name/value strings. Sizing types go as their integer values;
            // fixed sizes are formatted with the invariant culture, so the decimal separator does
            // not depend on the user's locale; a missing size goes as null.
            base.Save(new List<Tuple<string, string>>() { Tuple.Create("CoolingSizeType", ((int)this.CoolingSizeType).ToString("d")), Tuple.Create("HeatingSizeType", ((int)this.HeatingSizeType).ToString("d")), Tuple.Create("SupplHeatingSizeType", ((int)this.SupplHeatingSizeType).ToString("d")), Tuple.Create("FixedCoolingSizeTons", this.FixedCoolingSizeTons?.ToString(System.Globalization.CultureInfo.InvariantCulture)), Tuple.Create("FixedHeatingSizekBtuh", this.FixedHeatingSizekBtuh?.ToString(System.Globalization.CultureInfo.InvariantCulture)), Tuple.Create("FixedSupplHeatingSizekBtuh", this.FixedSupplHeatingSizekBtuh?.ToString(System.Globalization.CultureInfo.InvariantCulture)) });
            // Each child row is saved with this simulation's ID and the case's reference
            // simulation, the year-1 simulation of RefOutputPoint, which each child Save receives
            // as well.
            var origSim = this._case.RefOutputPoint.GetSimulationOfYear(1);
            // Null lists, such as those left by Dehydrate or by the ID constructor, are skipped.
            if (this.CostMultipliers != null)
            {
                foreach (SimulationCostMultiplier scm in this.CostMultipliers)
                {
                    scm.Save(this.ID, origSim);
                }
            }
            if (this.EndUses != null)
            {
                foreach (SimulationEndUse seu in this.EndUses)
                {
                    seu.Save(this.ID, origSim);
                }
            }
            if (this.UtilityBills != null)
            {
                foreach (SimulationUtilityBill sub in this.UtilityBills)
                {
                    sub.Save(this.ID, origSim);
                }
            }
            this.SkipLoadingFromDB = false;
        }

        /// <summary>
        /// Reads one simulation's rows from the cost-multiplier Diff table into a dictionary keyed
        /// by (CategoryID, DisplayUnits) that holds (row ID, SimulationID, value). Parameters are
        /// cleared first because the same command object is reused for every query. If a key
        /// repeats, the last row read wins.
        /// </summary>
        private IDictionary<Tuple<int, string>, Tuple<int, int, float>> HydrateGetCostMultipliersDict(System.Data.SQLite.SQLiteCommand cmd, int id)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new SQLiteParameter("@SimulationID", id));
            cmd.CommandText = "SELECT SimulationCostMultiplierID, SimulationID, CategoryID, DisplayUnits, SimulationCostMultiplierValue FROM BEoptSimulationCostMultiplierDiff WHERE SimulationID = @SimulationID;";
            IDictionary<Tuple<int, string>, Tuple<int, int, float>> output = new Dictionary<Tuple<int, string>, Tuple<int, int, float>>();
            using (var dr0 = cmd.ExecuteReader())
            {
                if (dr0.HasRows)
                {
                    while (dr0.Read())
                    {
                        output[new Tuple<int, string>(dr0.GetInt32(2), dr0.GetString(3))] = new Tuple<int, int, float>(dr0.GetInt32(0), dr0.GetInt32(1), dr0.GetFloat(4));
                    }
                }
            }
            return output;
        }

        /// <summary>
        /// Same pattern for the end-use Diff table, keyed by EndUseID, holding the row ID, the
        /// SimulationID and the annual, source and CO2e values.
        /// </summary>
        private IDictionary<int, Tuple<int, int, float, float, float>> HydrateGetEndUsesDict(System.Data.SQLite.SQLiteCommand cmd, int id)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new SQLiteParameter("@SimulationID", id));
            cmd.CommandText = "SELECT SimulationEndUseID, SimulationID, EndUseID, AnnualValue, AnnualSourceValue, AnnualCO2eValue FROM BEoptSimulationEndUseDiff WHERE SimulationID = @SimulationID;";
            IDictionary<int, Tuple<int, int, float, float, float>> output = new Dictionary<int, Tuple<int, int, float, float, float>>();
            using (var dr0 = cmd.ExecuteReader())
            {
                if (dr0.HasRows)
                {
                    while (dr0.Read())
                    {
                        output[dr0.GetInt32(2)] = new Tuple<int, int, float, float, float>(dr0.GetInt32(0), dr0.GetInt32(1), dr0.GetFloat(3), dr0.GetFloat(4), dr0.GetFloat(5));
                    }
                }
            }
            return output;
        }

        /// <summary>
        /// Same pattern for the utility-bill Diff table, keyed by FuelTypeID, holding the row ID,
        /// the SimulationID, the fixed, energy and demand charges, and the production credit.
        /// </summary>
        private IDictionary<int, Tuple<int, int, float, float, float, float>> HydrateGetUtilityBillsDict(System.Data.SQLite.SQLiteCommand cmd, int id)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new SQLiteParameter("@SimulationID", id));
            cmd.CommandText = "SELECT SimulationUtilityBillID, SimulationID, FuelTypeID, fixedAnnualCharge, energyAnnualCharge, demandAnnualCharge, productionAnnualCredit FROM BEoptSimulationUtilityBillDiff WHERE SimulationID = @SimulationID;";
            IDictionary<int, Tuple<int, int, float, float, float, float>> output = new Dictionary<int, Tuple<int, int, float, float, float, float>>();
            using (var dr0 = cmd.ExecuteReader())
            {
                if (dr0.HasRows)
                {
                    while (dr0.Read())
                    {
                        output[dr0.GetInt32(2)] = new Tuple<int, int, float, float, float, float>(dr0.GetInt32(0), dr0.GetInt32(1), dr0.GetFloat(3), dr0.GetFloat(4), dr0.GetFloat(5), dr0.GetFloat(6));
                    }
                }
            }
            return output;
        }

        public void Hydrate()
        {
            // With no reference output point there is nothing to merge against, so every list is
            // left as it is.
            if (this._case.RefOutputPoint == null)
            {
                return;
            }
            // One shared command on the output temp database runs all six queries in turn.
            SQLiteCommand cmd = DBManagement.OutputTempDBCommand;
            
            // Each list is rebuilt only when it is null or empty, so a list that already has
            // entries is kept unchanged.
            if (this._costMultipliers == null || this._costMultipliers.Count == 0)
            {
                if (this._costMultipliers == null)
                {
                    this._costMultipliers = new List<SimulationCostMultiplier>();
                }
                // Every key comes from the reference simulation's rows. Where this simulation has
                // a row with the same key, that row's values and ID are used; otherwise the
                // reference values are used with DBObject.ReusedRefValuesID. Rows of this
                // simulation whose key the reference lacks are not loaded.
                var origRefDict = HydrateGetCostMultipliersDict(cmd, this._case.RefOutputPoint.GetSimulationOfYear(1).ID);
                var currDict = HydrateGetCostMultipliersDict(cmd, this.ID);
                foreach (var key in origRefDict.Keys)
                {
                    var values = origRefDict[key];
                    int id = DBObject.ReusedRefValuesID;
                    if (currDict.ContainsKey(key))
                    {
                        values = currDict[key];
                        id = values.Item1;
                    }
                    // The key supplies the category ID and display units; only the value, Item3,
                    // is taken from the chosen tuple.
                    this._costMultipliers.Add(new SimulationCostMultiplier(id, key.Item1, key.Item2, values.Item3));
                }
            }

            if (this._endUses == null || this._endUses.Count == 0)
            {
                if (this._endUses == null)
                {
                    this._endUses = new List<SimulationEndUse>();
                }
                // Example: reference end uses {1: 100, 2: 50} and this simulation's rows {2: 40,
                // 7: 5} give end use 1 at 100 with the reused ID and end use 2 at 40 with its own
                // row ID; key 7 is dropped.
                var origRefDict = HydrateGetEndUsesDict(cmd, this._case.RefOutputPoint.GetSimulationOfYear(1).ID);
                var currDict = HydrateGetEndUsesDict(cmd, this.ID);
                foreach (var key in origRefDict.Keys)
                {
                    var values = origRefDict[key];
                    int id = DBObject.ReusedRefValuesID;
                    if (currDict.ContainsKey(key))
                    {
                        values = currDict[key];
                        id = values.Item1;
                    }
                    // Item3 to Item5 are the annual, source and CO2e values of whichever row was
                    // chosen.
                    this._endUses.Add(new SimulationEndUse(id, key, values.Item3, values.Item4, values.Item5));
                }
            }

            if (this._utilityBills == null || this._utilityBills.Count == 0)
            {
                if (this._utilityBills == null)
                {
                    this._utilityBills = new List<SimulationUtilityBill>();
                }
                var origRefDict = HydrateGetUtilityBillsDict(cmd, this._case.RefOutputPoint.GetSimulationOfYear(1).ID);
                var currDict = HydrateGetUtilityBillsDict(cmd, this.ID);
                foreach (var key in origRefDict.Keys)
                {
                    var values = origRefDict[key];
                    int id = DBObject.ReusedRefValuesID;
                    if (currDict.ContainsKey(key))
                    {
                        values = currDict[key];
                        id = values.Item1;
                    }
                    // Item3 to Item6 are the fixed, energy and demand charges and the production
                    // credit of the chosen row.
                    this._utilityBills.Add(new SimulationUtilityBill(id, key, values.Item3, values.Item4, values.Item5, values.Item6));
                }
            }
        }

        public void Dehydrate()
        {
            // Don't dehydrate if we're not ready to be dehydrated
            if (this.NumOutputPointRefsPending > 0)
            {
                return;
            }
            
            // Don't dehydrate orig sim or if we won't be able to hydrate again
            if (this._case.RefOutputPoint == null)
            {
                return;
            }
            if (this == this._case.RefOutputPoint.GetSimulationOfYear(1))
            {
                return;
            }

            // Each list is cleared in place before being dropped, so any caller still holding a
            // list from EndUses, UtilityBills or CostMultipliers sees it empty; the next Hydrate
            // builds new lists.
            this._costMultipliers?.Clear();
            this._costMultipliers = null;
            this._endUses?.Clear();
            this._endUses = null;
            this._utilityBills?.Clear();
            this._utilityBills = null;
        }
    }
}
