/*
 * Represents one evaluated design for a case and persists it in the output temp SQLite database.
 * It holds the design's name, flags and PV size, plus child collections: end-use values, options
 * values, output point options, cost/energy values, output periods and nominal cash flows. Each
 * collection getter loads its data on demand through the shared DBManagement.OutputTempDBCommand.
 * End-use values, options values and output point options are read from "Diff" tables and merged
 * over the rows of the case's reference output point. The new-record constructor builds the option
 * list and splits the analysis period into OutputPeriods, each with a Simulation; consecutive
 * years with equal properties and HVAC sizing are merged into one period, and equivalent
 * simulations from existing points are reused. Save, Hydrate and the Dehydrate methods control
 * when the getters query the database and when they return the lists held in memory.
 */
using MELTEBEX.BEopt.BEoptCommon;
using static MELTEBEX.BEopt.BEoptCommon.CommonEnums;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// Persisted through the DBProjectOutputObject base under the BEoptOutputPoint table; the
    /// parameterless and new-record constructors pass 0 as the ID, while the /ipt constructor
    /// passes a known ID.
    /// </summary>
    public class OutputPoint : DBProjectOutputObject
    {
        private const string _tableName = "BEoptOutputPoint";

        /// <summary>
        /// Lazily loaded by AllEndUseValues; a null or empty list makes the getter query the
        /// database again unless SkipLoadingFromDB is set.
        /// </summary>
        private IList<EndUseValue> _endUseValues;
        /// <summary>
        /// Lazily loaded by OptionsValues with the same null-or-empty reload rule;
        /// DehydrateForSelection sets it back to null.
        /// </summary>
        private IList<OptionsValue> _optionsValues;
        /// <summary>
        /// Filled by the new-record constructor from the design options, or loaded by
        /// OutputPointOptions; DehydrateForCase sets it back to null.
        /// </summary>
        private IList<OutputPointOption> _outputPointOptions;
        /// <summary>
        /// Loaded by CostEnergyValue only while null; a loaded instance is never re-queried.
        /// </summary>
        private CostEnergyValue _costEnergyValue;
        /// <summary>
        /// Ordered list of periods covering the analysis years; GetSimulationOfYear and
        /// IsEquivalentOutputPoint depend on this order.
        /// </summary>
        private IList<OutputPeriod> _outputPeriods;
        private IList<NominalCashFlowValue> _nominalCashFlows;
        /// <summary>
        /// Cache for the Case property; when null, the getter resolves it from BEoptProject.Cases
        /// by CaseID.
        /// </summary>
        private BEoptCase _case = null;

        private string _name;
        /// <summary>
        /// Null for new records; Save writes OptimalDisplayOrder.ToString(), which is an empty
        /// string when no value is set.
        /// </summary>
        private int? _optimalDisplayOrder;
        private int _iterationNumber;
        private int _pointNumber;
        private bool _isOptimal;
        private bool _isRefBldg;
        /// <summary>
        /// In the new-record constructor this is parsed from the PV category option's size
        /// property; it stays 0 when no options exist or parsing fails.
        /// </summary>
        private float _pvSizeInKW;

        /// <summary>
        /// These five selection flags are held only in memory: their setters do not set IsDirty and
        /// Save does not write them.
        /// </summary>
        private bool _isActive = false;
        private bool _isSelected = false;
        private bool _isFirstPoint = false;
        private bool _isSecondPoint = false;
        private bool _isAutoSelected = false;

        /// <summary>
        /// Set by the constructors and by the Case setter, and used by the Case getter to look the
        /// case up.
        /// </summary>
        public int CaseID { get; private set; }
        /// <summary>
        /// When true, every lazy collection getter returns its field as it is and never queries the
        /// database; Save turns this on for its duration.
        /// </summary>
        public bool SkipLoadingFromDB { get; set; }

        /// <summary>
        /// Leaves every collection field null, so the first access to a getter allocates the list
        /// and queries by ID 0 unless the fields are set first.
        /// </summary>
        public OutputPoint()
            : base(0, _tableName)
        { }

        // Constructor for /ipt
        public OutputPoint(int id, int aCaseID, string name, bool isOptimal, int? optimalDisplayOrder, 
            bool isRefPoint, int IterationNum, int PointNum, float PVKW)
            : base(id, _tableName)
        {
            // Assigns the backing fields directly instead of using the setters, so this
            // constructor does not mark the object dirty.
            CaseID = aCaseID;
            _name = name;
            _optimalDisplayOrder = optimalDisplayOrder;
            _iterationNumber = IterationNum;
            _pointNumber = PointNum;
            _isRefBldg = isRefPoint;
            _isActive = false;
            _isSelected = false;
            _isOptimal = isOptimal;
            _isFirstPoint = false;
            _isSecondPoint = false;
            _pvSizeInKW = PVKW;
            // Empty lists still count as unloaded for the getters, so the first access queries the
            // database by this ID unless SkipLoadingFromDB is set.
            _endUseValues = new List<EndUseValue>();
            _optionsValues = new List<OptionsValue>();
            _outputPeriods = new List<OutputPeriod>();
            _outputPointOptions = new List<OutputPointOption>();
            _nominalCashFlows = new List<NominalCashFlowValue>();
        }
        
        // Constructor for new record
        public OutputPoint(BEoptCase aCase, IList<DesignOption> designOptions, BEoptCase.ApplicationTypeEnum applicationType, int analysisPd, IList<OutputPoint> CurrentOutputPoints, string name, bool isRefPoint, 
            BEoptDesign sourceDesign, bool SkipSizingRuns, IDictionary<string, Tuple<float?, float?, float?>> cachedSizingResults = null, BEoptDesign existingDesign = null, int IterationNum = 0, int PointNum = 0)
            : base(0, _tableName)
        {
            // Unlike the /ipt constructor, this one goes through the property setters, so the new
            // object starts dirty; CaseID is also set again by the Case setter.
            CaseID = aCase.ID;
            Case = aCase;
            Name = name;
            OptimalDisplayOrder = null;
            IterationNumber = IterationNum;
            PointNumber = PointNum;
            IsActive = false;
            IsSelected = false;
            IsOptimal = false;
            IsFirstPoint = false;
            IsSecondPoint = false;
            IsRefBldg = isRefPoint;
            _endUseValues = new List<EndUseValue>();
            _outputPeriods = new List<OutputPeriod>();
            _optionsValues = new List<OptionsValue>();
            _outputPointOptions = new List<OutputPointOption>();
            _nominalCashFlows = new List<NominalCashFlowValue>();
            int analysis_pd = analysisPd;

            // Both designOptions and CurrentOutputPoints must be non-null to build options and
            // periods; otherwise the point has no options, no periods and a PV size of 0.
            if (designOptions != null & CurrentOutputPoints != null)
            {
                // With an analysis period of 0 no options or periods are created; the option count
                // then stays 0, so the PV-size step below is skipped as well.
                if (analysis_pd != 0)
                {
                    // Create OutputPointOptions
                    foreach (DesignOption designOption in designOptions)
                    {
                        // One OutputPointOption per design option, carrying the option's category,
                        // the option and its retrofit evaluation type.
                        _outputPointOptions.Add(new OutputPointOption(this, designOption.Option.Category, designOption.Option, designOption.RetrofitEvalType, aCase));
                    }

                    // Create OutputPeriods
                    if (applicationType == BEoptCase.ApplicationTypeEnum.Rated)
                    {
                        OutputPeriod NewPeriod;

                        NewPeriod = new OutputPeriod(this, 1, analysis_pd, designOptions, aCase);
                        // GetOrigSimIfEquivalent is checked against the existing output points; a
                        // non-null result replaces the period's own simulation, so an identical
                        // simulation is shared rather than duplicated.
                        Simulation NewSim = new Simulation(designOptions, sourceDesign.CoolingSizeType, sourceDesign.HeatingSizeType, sourceDesign.SupplHeatingSizeType,
                            sourceDesign.FixedCoolingSizeTons, sourceDesign.FixedHeatingSizekBtuh, sourceDesign.FixedSupplHeatingSizekBtuh, aCase).GetOrigSimIfEquivalent(CurrentOutputPoints, aCase);
                        
                        // No match was found, so the period keeps its own Sim and receives all six
                        // sizing settings from the source design.
                        if (NewSim == null)
                        {
                            NewPeriod.Sim.HeatingSizeType = sourceDesign.HeatingSizeType;
                            NewPeriod.Sim.CoolingSizeType = sourceDesign.CoolingSizeType;
                            NewPeriod.Sim.SupplHeatingSizeType = sourceDesign.SupplHeatingSizeType;
                            NewPeriod.Sim.FixedHeatingSizekBtuh = sourceDesign.FixedHeatingSizekBtuh;
                            NewPeriod.Sim.FixedSupplHeatingSizekBtuh = sourceDesign.FixedSupplHeatingSizekBtuh;
                            NewPeriod.Sim.FixedCoolingSizeTons = sourceDesign.FixedCoolingSizeTons;
                        }
                        else
                        {
                            NewPeriod.Sim = NewSim;
                        }
                        _outputPeriods.Add(NewPeriod);
                    }
                    else
                    {
                        // For other application types the analysis period is walked year by year,
                        // so existing equipment can stay in place until its replacement year and
                        // be resized from that year on.
                        IList<PhysicalProperty> currPropList;
                        string prevHashKey = string.Empty;
                        OutputPeriod newPeriod = null;
                        // The prev* values hold the previous year's property hash and HVAC sizing;
                        // each year is compared with them to decide whether it extends the current
                        // period.
                        float? prevHeatingKBtuh = null;
                        float? prevCoolingTons = null;
                        float? prevSupplHeatingKBtuh = null;

                        HVACsizeType PrevHeatingStrategy = HVACsizeType.autosize;
                        HVACsizeType PrevCoolingStrategy = HVACsizeType.autosize;
                        HVACsizeType PrevSupplHeatingStrategy = HVACsizeType.autosize;

                        // The replacement years are rounded up to whole years and floored at 1.
                        // For example, 3.2 becomes 4 and 0 becomes 1, so year 1 is never counted
                        // as before replacement.
                        float yearsUntilHeatingReplacement = GetYearsUntilReplacement(true, existingDesign, aCase, designOptions);
                        float yearsUntilCoolingReplacement = GetYearsUntilReplacement(false, existingDesign, aCase, designOptions);
                        yearsUntilHeatingReplacement = (float)Math.Max(Math.Ceiling(yearsUntilHeatingReplacement), 1);
                        yearsUntilCoolingReplacement = (float)Math.Max(Math.Ceiling(yearsUntilCoolingReplacement), 1);

                        for (int iYear = 1; iYear <= analysis_pd; iYear++)
                        {
                            // Returns, for each linking group, the existing design's properties
                            // while that group is not yet replaced, and the new option's
                            // properties otherwise.
                            currPropList = GetPropertiesForYear(iYear, designOptions, existingDesign);
                            // The hash identifies this year's property set; it decides period
                            // merging and also serves as the key for cachedSizingResults.
                            string currHashKey = Simulation.GetHashFromPropertyList(currPropList);
                            float? newHeatingKBtuh;
                            HVACsizeType newHeatingStrategy;
                            float? newSupplHeatingKBtuh;
                            HVACsizeType newSupplHeatingStrategy;
                            // Before the heating replacement year the existing equipment stays in
                            // place at the existing design's fixed sizes. With a replacement year
                            // of 4, years 1 to 3 take this branch.
                            if (yearsUntilHeatingReplacement > iYear)
                            {
                                newHeatingStrategy = HVACsizeType.fixedSize;
                                newHeatingKBtuh = existingDesign.FixedHeatingSizekBtuh;
                                newSupplHeatingStrategy = HVACsizeType.fixedSize;
                                newSupplHeatingKBtuh = existingDesign.FixedSupplHeatingSizekBtuh;
                            }
                            else
                            {
                                // sameAsExisting keeps that strategy value but takes the
                                // capacities from the existing design rather than the source
                                // design.
                                if (sourceDesign.HeatingSizeType == HVACsizeType.sameAsExisting)
                                {
                                    newHeatingStrategy = sourceDesign.HeatingSizeType;
                                    newHeatingKBtuh = existingDesign.FixedHeatingSizekBtuh;
                                    newSupplHeatingStrategy = sourceDesign.SupplHeatingSizeType;
                                    newSupplHeatingKBtuh = existingDesign.FixedSupplHeatingSizekBtuh;
                                }
                                else
                                {
                                    // Otherwise the source design's strategy and fixed sizes
                                    // apply; autosize on either heating or supplemental heating is
                                    // resolved below into concrete sizes.
                                    newHeatingStrategy = sourceDesign.HeatingSizeType;
                                    newHeatingKBtuh = sourceDesign.FixedHeatingSizekBtuh;
                                    newSupplHeatingStrategy = sourceDesign.SupplHeatingSizeType;
                                    newSupplHeatingKBtuh = sourceDesign.FixedSupplHeatingSizekBtuh;
                                    if (newHeatingStrategy == HVACsizeType.autosize || newSupplHeatingStrategy == HVACsizeType.autosize)
                                    {
                                        // Sizing runs only in the replacement year itself; its
                                        // result is turned into a fixed size so later years keep
                                        // the same equipment capacity.
                                        if (yearsUntilHeatingReplacement == iYear)
                                        {
                                            // All three sizes are autosized with no fixed values,
                                            // so the sizing run reflects only this year's property
                                            // list.
                                            Simulation tempSim = new Simulation(currPropList, HVACsizeType.autosize, HVACsizeType.autosize, HVACsizeType.autosize, null, null, null, aCase);
                                            Tuple<float?, float?, float?> sizingResult;
                                            // The caller-supplied cache, keyed by property hash,
                                            // avoids repeating a sizing run for identical property
                                            // sets; when the cache is null, every call runs
                                            // sizing.
                                            if (cachedSizingResults != null && cachedSizingResults.ContainsKey(currHashKey))
                                                sizingResult = cachedSizingResults[currHashKey];
                                            else
                                            {
                                                sizingResult = RunMgr.GetBuildingSizingResults(aCase, tempSim, SkipSizingRuns);
                                                if (cachedSizingResults != null)
                                                    cachedSizingResults[currHashKey] = sizingResult;
                                            }
                                            // Item2 is used as heating kBtuh and Item3 as
                                            // supplemental heating kBtuh; a null result leaves
                                            // that strategy at autosize.
                                            if (sizingResult.Item2 != null && newHeatingStrategy == HVACsizeType.autosize)
                                            {
                                                newHeatingStrategy = HVACsizeType.fixedSize;
                                                newHeatingKBtuh = sizingResult.Item2;
                                            }
                                            if (sizingResult.Item3 != null && newSupplHeatingStrategy == HVACsizeType.autosize)
                                            {
                                                newSupplHeatingStrategy = HVACsizeType.fixedSize;
                                                newSupplHeatingKBtuh = sizingResult.Item3;
                                            }
                                        }
                                        else
                                        {
                                            // After the replacement year the sizing is copied from
                                            // the simulation of the replacement year. That period
                                            // was added in an earlier iteration, because
                                            // yearsUntilHeatingReplacement is at least 1 and lower
                                            // than iYear here.
                                            if (newHeatingStrategy == HVACsizeType.autosize)
                                            {
                                                newHeatingStrategy = GetSimulationOfYear((int)yearsUntilHeatingReplacement).HeatingSizeType;
                                                newHeatingKBtuh = GetSimulationOfYear((int)yearsUntilHeatingReplacement).FixedHeatingSizekBtuh;
                                            }
                                            if (newSupplHeatingStrategy == HVACsizeType.autosize)
                                            {
                                                newSupplHeatingStrategy = GetSimulationOfYear((int)yearsUntilHeatingReplacement).SupplHeatingSizeType;
                                                newSupplHeatingKBtuh = GetSimulationOfYear((int)yearsUntilHeatingReplacement).FixedSupplHeatingSizekBtuh;
                                            }
                                        }
                                    }
                                }
                            }

                            // Cooling follows the same rules as heating, using only the cooling
                            // replacement year and Item1 of the sizing result as tons.
                            float? newCoolingTons;
                            HVACsizeType newCoolingStrategy;

                            // Before the cooling replacement year the existing cooling size is
                            // fixed in place.
                            if (yearsUntilCoolingReplacement > iYear)
                            {
                                newCoolingStrategy = HVACsizeType.fixedSize;
                                newCoolingTons = existingDesign.FixedCoolingSizeTons;
                            }
                            else
                            {
                                // sameAsExisting keeps that strategy value with the existing
                                // design's cooling tons.
                                if (sourceDesign.CoolingSizeType == HVACsizeType.sameAsExisting)
                                {
                                    newCoolingStrategy = sourceDesign.CoolingSizeType;
                                    newCoolingTons = existingDesign.FixedCoolingSizeTons;
                                }
                                else
                                {
                                    newCoolingStrategy = sourceDesign.CoolingSizeType;
                                    newCoolingTons = sourceDesign.FixedCoolingSizeTons;
                                    // Only autosized cooling is resolved here; fixedSize and other
                                    // strategies keep the source design's tons.
                                    if (newCoolingStrategy == HVACsizeType.autosize)
                                    {
                                        if (yearsUntilCoolingReplacement == iYear)
                                        {
                                            Simulation tempSim = new Simulation(currPropList, HVACsizeType.autosize, HVACsizeType.autosize, HVACsizeType.autosize, null, null, null, aCase);
                                            Tuple<float?, float?, float?> sizingResult;
                                            // The same hash-keyed cache serves heating and
                                            // cooling, so when both replace in the same year the
                                            // second lookup reuses the first run.
                                            if (cachedSizingResults != null && cachedSizingResults.ContainsKey(currHashKey))
                                                sizingResult = cachedSizingResults[currHashKey];
                                            else
                                            {
                                                sizingResult = RunMgr.GetBuildingSizingResults(aCase, tempSim, SkipSizingRuns);
                                                if (cachedSizingResults != null)
                                                    cachedSizingResults[currHashKey] = sizingResult;
                                            }
                                                
                                            // A null cooling result leaves the strategy at
                                            // autosize with the source design's fixed tons value.
                                            if (sizingResult.Item1 != null)
                                            {
                                                newCoolingStrategy = HVACsizeType.fixedSize;
                                                newCoolingTons = sizingResult.Item1;
                                            }
                                        }
                                        else
                                        {
                                            // Later years copy the cooling sizing of the period
                                            // that contains the cooling replacement year.
                                            newCoolingStrategy = GetSimulationOfYear((int)yearsUntilCoolingReplacement).CoolingSizeType;
                                            newCoolingTons = GetSimulationOfYear((int)yearsUntilCoolingReplacement).FixedCoolingSizeTons;
                                        }
                                    }
                                }
                            }

                            // Set the newPeriod at the end
                            if (currHashKey == prevHashKey &&
                                Simulation.EqualHVACcapacities(newCoolingStrategy, PrevCoolingStrategy,
                                                    newHeatingStrategy, PrevHeatingStrategy,
                                                    newSupplHeatingStrategy, PrevSupplHeatingStrategy, newCoolingTons, prevCoolingTons,
                                                    newHeatingKBtuh, prevHeatingKBtuh, newSupplHeatingKBtuh, prevSupplHeatingKBtuh))
                            {
                                // The year matches the previous year in properties and HVAC
                                // capacities, so the current period grows instead of a new one
                                // being added. For example, if years 1 to 3 match, one period
                                // spans 1..3.
                                if (newPeriod != null)
                                {
                                    newPeriod.EndYear = iYear;
                                    newPeriod.Sim.CoolingSizeType = newCoolingStrategy;
                                    newPeriod.Sim.HeatingSizeType = newHeatingStrategy;
                                    newPeriod.Sim.SupplHeatingSizeType = newSupplHeatingStrategy;

                                    // newPeriod is the most recent entry in this list, so this
                                    // loop matches it too; any period ending at the previous year
                                    // is moved to end at iYear and gets the same strategies.
                                    foreach (OutputPeriod p in this.OutputPeriods)
                                    {
                                        if (p.EndYear == iYear - 1)
                                        {
                                            p.EndYear = iYear;
                                            p.Sim.CoolingSizeType = newCoolingStrategy;
                                            p.Sim.HeatingSizeType = newHeatingStrategy;
                                            p.Sim.SupplHeatingSizeType = newSupplHeatingStrategy;
                                        }
                                    }
                                }
                            }
                            else
                            {
                                // A new period starts and ends at iYear; later matching years
                                // extend its EndYear through the branch above.
                                newPeriod = new OutputPeriod(this, iYear, iYear, currPropList, aCase);

                                // As in the Rated case, an equivalent simulation from an existing
                                // point is reused when one exists; otherwise the new period's Sim
                                // gets this year's sizing.
                                Simulation NewSim = new Simulation(currPropList, newCoolingStrategy, newHeatingStrategy, newSupplHeatingStrategy, newCoolingTons,
                                    newHeatingKBtuh, newSupplHeatingKBtuh, aCase).GetOrigSimIfEquivalent(CurrentOutputPoints, aCase);
                            
                                if (NewSim == null)
                                {
                                    newPeriod.Sim.HeatingSizeType = newHeatingStrategy;
                                    newPeriod.Sim.CoolingSizeType = newCoolingStrategy;
                                    newPeriod.Sim.SupplHeatingSizeType = newSupplHeatingStrategy;
                                    newPeriod.Sim.FixedHeatingSizekBtuh = newHeatingKBtuh;
                                    newPeriod.Sim.FixedCoolingSizeTons = newCoolingTons;
                                    newPeriod.Sim.FixedSupplHeatingSizekBtuh = newSupplHeatingKBtuh;
                                }
                                else
                                {
                                    newPeriod.Sim = NewSim;
                                }

                                _outputPeriods.Add(newPeriod);
                            }

                            // The previous-year state is updated every year, whether the year
                            // extended a period or started a new one.
                            prevHashKey = currHashKey;
                            prevHeatingKBtuh = newHeatingKBtuh;
                            prevCoolingTons = newCoolingTons;
                            prevSupplHeatingKBtuh = newSupplHeatingKBtuh;
                            PrevCoolingStrategy = newCoolingStrategy;
                            PrevHeatingStrategy = newHeatingStrategy;
                            PrevSupplHeatingStrategy = newSupplHeatingStrategy;
                        }
                    }
                }

                // OutputPointOptions returns the in-memory list here because it is non-empty. The
                // PV category's option must exist or the lookup returns null. A failed TryParse
                // gives 0.
                if (_outputPointOptions.Count > 0)
                {
                    float tempPVSize;
                    float.TryParse(OutputPointOptionInCategory(BEoptProject.PVCategory.ID).Option.PVSizeProperty.Value, out tempPVSize);
                    _pvSizeInKW = tempPVSize;
                }
            }
        }
        
        /// <summary>
        /// These flag accessors only get and set the field: no dirty marking and no persistence.
        /// </summary>
        public bool IsActive { get { return _isActive; } set { _isActive = value; } }
        public bool IsSelected { get { return _isSelected; } set { _isSelected = value; } }
        public bool IsFirstPoint { get { return _isFirstPoint; } set { _isFirstPoint = value; } }
        public bool IsSecondPoint { get { return _isSecondPoint; } set { _isSecondPoint = value; } }
        public bool IsAutoSelected { get { return _isAutoSelected; } set { _isAutoSelected = value; } }

        /// <summary>
        /// Reloads whenever the list is null or empty; the setter replaces the list wholesale and
        /// marks the object dirty.
        /// </summary>
        public IList<NominalCashFlowValue> NominalCashFlows
        {
            get
            {
                if (SkipLoadingFromDB)
                    return _nominalCashFlows;
                if (_nominalCashFlows == null || _nominalCashFlows.Count == 0)
                {
                    if (_nominalCashFlows == null)
                        _nominalCashFlows = new List<NominalCashFlowValue>();
                    // Money columns are stored in hundredths and divided by 100.0 in SQL, so a
                    // stored 12345 becomes 123.45. Column 0 is the row ID and column 1 the year;
                    // columns 2 to 11 must stay in the constructor's parameter order.
                    const string cmdText = "SELECT OutputPointCashFlowID, Year, LoanPrincipal/100.0, LoanInterest/100.0, ReplacementCost/100.0, UtilityBill/100.0, LoanTaxDeduction/100.0, " +
                                            "ResidualValue/100.0, Incentives/100.0, FederalTaxCredits/100.0, NonFederalTaxCredits/100.0, CashPayment/100.0 " +
                                            "FROM BEoptOutputPointCashFlow WHERE OutputPointID = @OutputPointID;";
                    // The same command object is shared by all getters, so parameters are cleared
                    // before this point's ID is bound.
                    var cmd = DBManagement.OutputTempDBCommand;
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add(new System.Data.SQLite.SQLiteParameter("@OutputPointID", ID));
                    cmd.CommandText = cmdText;
                    using (var reader = cmd.ExecuteReader())
                    {
                        // With no rows the list stays empty, so the next access queries the
                        // database again.
                        if (reader.HasRows)
                        {
                            while (reader.Read())
                            {
                                var nominalCashFlow = new NominalCashFlowValue(reader.GetInt32(0), reader.GetInt32(1), reader.GetFloat(2), reader.GetFloat(3), reader.GetFloat(4), reader.GetFloat(5), reader.GetFloat(6), reader.GetFloat(7), reader.GetFloat(8), reader.GetFloat(9), reader.GetFloat(10), reader.GetFloat(11));
                                _nominalCashFlows.Add(nominalCashFlow);
                            }
                        }
                    }
                }
                return _nominalCashFlows;
            }
            set
            {
                _nominalCashFlows = value;
                IsDirty = true;
            }
        }
        /// <summary>
        /// The reference output point's rows set which (metric, end use) pairs exist. This point's
        /// own diff row replaces a pair's value and ID when present; otherwise the reference value
        /// is used with ReusedRefValuesID. Pairs found only in this point's rows are not included.
        /// </summary>
        public IList<EndUseValue> AllEndUseValues
        {
            get
            {
                // Without a reference output point there is nothing to merge against, so only the
                // in-memory list is returned.
                if (SkipLoadingFromDB || Case.RefOutputPoint == null)
                    return _endUseValues;
                if (_endUseValues == null || _endUseValues.Count == 0)
                {
                    if (_endUseValues == null)
                        _endUseValues = new List<EndUseValue>();
                    var cmd = DBManagement.OutputTempDBCommand;
                    // Both queries run on the shared command; each helper rebinds @OutputPointID
                    // and resets CommandText before executing.
                    var refDict = GetEndUseValuesDict(cmd, Case.RefOutputPoint.ID);
                    var dict = GetEndUseValuesDict(cmd, ID);
                    foreach (var metricEndUse in refDict.Keys)
                    {
                        var value = refDict[metricEndUse];
                        // Values borrowed from the reference get ReusedRefValuesID instead of a
                        // row ID of this point.
                        int id = ReusedRefValuesID;
                        if (dict.ContainsKey(metricEndUse))
                        {
                            value = dict[metricEndUse];
                            id = value.Item1;
                        }
                        // The dictionary key holds the metric ID in Item1 and the end-use ID in
                        // Item2; the value holds the row ID in Item1 and the amount in Item2.
                        _endUseValues.Add(new EndUseValue(id, metricEndUse.Item1, metricEndUse.Item2, value.Item2, Case));
                    }
                }
                return _endUseValues;
            }
            set
            {
                _endUseValues = value;
                IsDirty = true;
            }
        }
        /// <summary>
        /// Same reference-merge pattern as AllEndUseValues, keyed by category ID; there is no
        /// setter, so the list can only be loaded or changed in place.
        /// </summary>
        public IList<OptionsValue> OptionsValues
        {
            get
            {
                if (SkipLoadingFromDB || Case.RefOutputPoint == null)
                    return _optionsValues;
                if (_optionsValues == null || _optionsValues.Count == 0)
                {
                    if (_optionsValues == null)
                        _optionsValues = new List<OptionsValue>();
                    var cmd = DBManagement.OutputTempDBCommand;
                    var refDict = GetOptionsValuesDict(cmd, Case.RefOutputPoint.ID);
                    var dict = GetOptionsValuesDict(cmd, ID);
                    foreach (var category in refDict.Keys)
                    {
                        var value = refDict[category];
                        int id = ReusedRefValuesID;
                        if (dict.ContainsKey(category))
                        {
                            value = dict[category];
                            id = value.Item1;
                        }
                        // The value tuple holds row ID, capital cost and present value, in the
                        // column order of GetOptionsValuesDict.
                        _optionsValues.Add(new OptionsValue(id, category, value.Item2, value.Item3, Case));
                    }
                }
                return _optionsValues;
            }
        }
        /// <summary>
        /// Same reference-merge pattern, keyed by category ID. A category this point does not store
        /// takes the reference point's option GUID and retrofit type.
        /// </summary>
        public IList<OutputPointOption> OutputPointOptions
        {
            get
            {
                if (SkipLoadingFromDB || Case.RefOutputPoint == null)
                    return _outputPointOptions;
                if (_outputPointOptions == null || _outputPointOptions.Count == 0)
                {
                    if (_outputPointOptions == null)
                        _outputPointOptions = new List<OutputPointOption>();
                    var cmd = DBManagement.OutputTempDBCommand;
                    var refDict = GetOutputPointOptionsDict(cmd, Case.RefOutputPoint.ID);
                    var dict = GetOutputPointOptionsDict(cmd, ID);
                    foreach (var category in refDict.Keys)
                    {
                        var value = refDict[category];
                        int id = ReusedRefValuesID;
                        if (dict.ContainsKey(category))
                        {
                            value = dict[category];
                            id = value.Item1;
                        }
                        // Item2 is the option GUID and Item3 the integer retrofit evaluation type
                        // ID, cast to RetrofitEvalType.
                        _outputPointOptions.Add(new OutputPointOption(id, ID, category, value.Item2, (RetrofitEvalType)value.Item3, Case));
                    }
                }

                return _outputPointOptions;
            }
        }
        /// <summary>
        /// Loaded only while the field is null. With no row it stays null, so X and Y return NaN
        /// and the next access queries again.
        /// </summary>
        public CostEnergyValue CostEnergyValue
        {
            get
            {
                if (SkipLoadingFromDB)
                    return _costEnergyValue;
                if (_costEnergyValue == null)
                {
                    const string cmdText = "SELECT OutputPointCostEnergyGraphID, OutputPointID, SourceEnergySavingsPercent, AnnualizedCosts, NetPresentValue, LifeCycleCost, " +
                                 "SourceEnergySavingsAbs, SiteEnergySavingsAbs, SiteEnergySavingsPercent, SourceEnergyUseAbs, SiteEnergyUseAbs, InternalRateOfReturn, ModifiedInternalRateOfReturn, " +
                                 "CO2SavingsAbs, CO2SavingsPercent, CO2UseAbs, SimplePayback, ModifiedPayback, LevelizedCostOfEnergy " +
                                 "FROM BEoptOutputPointCostEnergyGraph WHERE OutputPointID = @OutputPointID;";
                    var cmd = DBManagement.OutputTempDBCommand;
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add(new System.Data.SQLite.SQLiteParameter("@OutputPointID", ID));
                    cmd.CommandText = cmdText;
                    using (var reader = cmd.ExecuteReader())
                    {
                        if (reader.HasRows)
                        {
                            while (reader.Read())
                            {
                                // The 17 values map to SQL columns 2 through 18, from
                                // SourceEnergySavingsPercent to LevelizedCostOfEnergy; NULL
                                // columns become NaN. If several rows match, the last one read is
                                // kept.
                                var values = new float[17];
                                for (int i = 0; i < 17; i++)
                                {
                                    values[i] = float.NaN;
                                    if (!reader.IsDBNull(i + 2))
                                        values[i] = reader.GetFloat(i + 2);
                                }
                                _costEnergyValue = new CostEnergyValue(reader.GetInt32(0), reader.GetInt32(1), values[0], values[1], values[2], values[3], values[4], values[5], values[6],
                                    values[7], values[8], values[9], values[10], values[11], values[12], values[13], values[14], values[15], values[16]);
                            }
                        }
                    }
                }
                return _costEnergyValue;
            }
            set
            {
                _costEnergyValue = value;
                IsDirty = true;
            }
        }
        /// <summary>
        /// Periods are loaded with their simulation ID and start and end years; there is no setter,
        /// and the list comes back in the database's row order.
        /// </summary>
        public IList<OutputPeriod> OutputPeriods
        {
            get
            {
                if (SkipLoadingFromDB)
                    return _outputPeriods;
                if (_outputPeriods == null || _outputPeriods.Count == 0)
                {
                    if (_outputPeriods == null)
                        _outputPeriods = new List<OutputPeriod>();
                    const string cmdText = "SELECT OutputPeriodID, OutputPointID, SimulationID, StartYear, EndYear FROM BEoptOutputPeriod WHERE OutputPointID = @OutputPointID;";
                    var cmd = DBManagement.OutputTempDBCommand;
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add(new System.Data.SQLite.SQLiteParameter("@OutputPointID", ID));
                    cmd.CommandText = cmdText;
                    using (var reader = cmd.ExecuteReader())
                    {
                        if (reader.HasRows)
                        {
                            while (reader.Read())
                            {
                                var outputPeriod = new OutputPeriod(reader.GetInt32(0), reader.GetInt32(1), reader.GetInt32(2), reader.GetInt32(3), reader.GetInt32(4), Case);
                                _outputPeriods.Add(outputPeriod);
                            }
                        }
                    }                    
                }
                return _outputPeriods;
            }
        }
        /// <summary>
        /// Builds a new list on each call with one simulation per period, in period order.
        /// </summary>
        public IList<Simulation> Simulations
        {
            get
            {
                return OutputPeriods.Select(op => op.Sim).ToList();
            }
        }

        /// <summary>
        /// Name and the scalar properties below mark the object dirty when set, so that Save has
        /// something to write.
        /// </summary>
        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
                IsDirty = true;
            }
        }
        public int? OptimalDisplayOrder
        {
            get
            {
                return _optimalDisplayOrder;
            }
            set
            {
                _optimalDisplayOrder = value;
                IsDirty = true;
            }
        }
        public int IterationNumber
        {
            get
            {
                return _iterationNumber;
            }
            set
            {
                _iterationNumber = value;
                IsDirty = true;
            }
        }
        public int PointNumber
        {
            get
            {
                return _pointNumber;
            }
            set
            {
                _pointNumber = value;
                IsDirty = true;
            }
        }
        public bool IsOptimal
        {
            get
            {
                return _isOptimal;
            }
            set
            {
                _isOptimal = value;
                IsDirty = true;
            }
        }
        /// <summary>
        /// Changing the reference flag also resets Case.RefOutputPoint to null, which the merging
        /// getters check before loading.
        /// </summary>
        public bool IsRefBldg
        {
            get
            {
                return _isRefBldg;
            }
            set
            {
                _isRefBldg = value;
                IsDirty = true;
                Case.RefOutputPoint = null;
            }
        }
        /// <summary>
        /// Returns null when no project case has this CaseID. The setter reads value.ID, so it
        /// needs a non-null case.
        /// </summary>
        public BEoptCase Case
        {
            get
            {
                if (_case == null)
                {
                    _case = BEoptProject.Cases.Where(c => c.ID == CaseID).FirstOrDefault();
                }
                return _case;
            }
            set
            {
                _case = value;
                CaseID = value.ID;
                IsDirty = true;
            }
        }
        public float PVsizeInKW
        {
            get
            {
                return _pvSizeInKW;
            }
            set
            {
                _pvSizeInKW = value;
                IsDirty = true;
            }
        }

        /// <summary>
        /// Reads every lazy getter once so all child data is loaded into memory; the values are
        /// discarded.
        /// </summary>
        public void Hydrate()
        {
            object placeHolder = CostEnergyValue;
            placeHolder = AllEndUseValues;
            placeHolder = OutputPeriods;
            placeHolder = OutputPointOptions;
            placeHolder = OptionsValues;
            placeHolder = NominalCashFlows;
        }

        /// <summary>
        /// Wraps each output point option in a selected DesignOption with no owning design, keeping
        /// its retrofit type, then uses the DesignOption overload.
        /// </summary>
        public IList<PhysicalProperty> GetPropertiesForYear(int evalYear, IList<OutputPointOption> outputOptions, BEoptDesign existingDesign)
        {
            // Convert from IList<OutputPointOption> to IList<DesignOption>
            IList<DesignOption> retrofitOptions = new List<DesignOption>();
            foreach (OutputPointOption outopt in outputOptions)
            {
                DesignOption designopt = new DesignOption(null, outopt.Option);
                designopt.RetrofitEvalType = outopt.RetrofitEvalType;
                designopt.Selected = true;
                retrofitOptions.Add(designopt);
            }

            // Use other GetPropertiesForYear
            return GetPropertiesForYear(evalYear, retrofitOptions, existingDesign);
        }

        /// <summary>
        /// For each design option and each linking group of its category, takes the existing
        /// design's properties while that group's first replacement comes after evalYear, and the
        /// new option's properties otherwise. With replacement at year 5, year 3 uses existing
        /// properties and year 5 uses new ones.
        /// </summary>
        public IList<PhysicalProperty> GetPropertiesForYear(int evalYear, IList<DesignOption> designOptions, BEoptDesign existingDesign)
        {
            // Store a dictionary of option key and retrofit eval type
            IDictionary<Option, RetrofitEvalType> retrofitOptionsDictionary = new Dictionary<Option, RetrofitEvalType>();
            foreach (DesignOption designOption in designOptions)
            {
                // Options are the dictionary keys, so a repeated option keeps the retrofit type of
                // its last occurrence.
                retrofitOptionsDictionary[designOption.Option] = designOption.RetrofitEvalType;
            }

            IList<PhysicalProperty> propList = new List<PhysicalProperty>();

            foreach (DesignOption designOption in designOptions)
            {
                foreach (PropertyLinkingGroup linkGroup in designOption.Option.Category.LinkingGroups)
                {
                    // existingDesign and its Case are dereferenced here, so existingDesign must be
                    // non-null whenever any category has linking groups.
                    if (designOption.YearsUntilFirstReplacement(existingDesign, linkGroup, existingDesign.Case, retrofitOptionsDictionary) > evalYear)
                    {
                        foreach (DesignOption existingDesignOption in existingDesign.SelectedDesignOptionsInCategory(designOption.Option.Category))
                        {
                            foreach (PhysicalProperty physicalProperty in existingDesignOption.Option.Properties)
                            {
                                if (physicalProperty.PhysicalPropertyType.LinkingGroup == linkGroup)
                                    propList.Add(physicalProperty);
                            }
                        }
                        // Existing properties replace the new option's properties for this linking
                        // group, so the new ones are skipped.
                        continue;
                    }

                    foreach (PhysicalProperty physicalProperty in designOption.Option.Properties)
                    {
                        if (physicalProperty.PhysicalPropertyType.LinkingGroup == linkGroup)
                            propList.Add(physicalProperty);
                    }
                }
            }
            return propList;
        }

        /// <summary>
        /// First throws InvalidOperationException when no cash flow exists for the year.
        /// </summary>
        public NominalCashFlowValue NominalCashFlow(int year)
        {
            return NominalCashFlows.Where(cfv => cfv.Year == year).First();
        }

        /// <summary>
        /// Sorted by year, so the array index is the year's position in the cash flow series, not
        /// the year number itself.
        /// </summary>
        public float[] NominalCashFlowValues(EnumNominalCashFlowType type)
        {
            return NominalCashFlows.OrderBy(cfv => cfv.Year).Select(cfv => cfv.Value(type)).ToArray();
        }

        /// <summary>
        /// Returns the first match or null; no unit filter is applied.
        /// </summary>
        public EndUseValue EndUseValueForMetricAndEndUseAndUnit(int metricID, int endUseID)
        {
            return AllEndUseValues.Where(euv => euv.Metric.ID == metricID && euv.EndUse.ID == endUseID).FirstOrDefault();
        }

        /// <summary>
        /// Returns the first option in the category or null; callers that dereference the result
        /// need the category to be present.
        /// </summary>
        public OutputPointOption OutputPointOptionInCategory(int CatID)
        {
            return OutputPointOptions.Where(opo => opo.Option.Category.ID == CatID).FirstOrDefault();
        }

        public OptionsValue OptionsValueInCategory(int CatID)
        {
            return OptionsValues.Where(ov => ov.Category.ID == CatID).FirstOrDefault();
        }

        /// <summary>
        /// Options in the category, ordered by their display order.
        /// </summary>
        public List<Option> GetSelectedOptionsByCategory(int CatID)
        {
            return OutputPointOptions.Where(o => o.Option.Category.ID == CatID).OrderBy(o => o.Option.DisplayOrder).Select(o=>o.Option).ToList();
        }

        public List<OutputPointOption> GetSelectedOutputPointOptionsByCategory(int CatID)
        {
            return OutputPointOptions.Where(o => o.Option.Category.ID == CatID).OrderBy(o => o.Option.DisplayOrder).ToList();
        }

        /// <summary>
        /// Builds new DesignOptions with no owning design and copies only the retrofit type; unlike
        /// GetPropertiesForYear, these are not marked Selected.
        /// </summary>
        public IList<DesignOption> GetSelectedDesignOptionsByCategory(int CatID)
        {
            IList<DesignOption> ret = new List<DesignOption>();

            foreach (OutputPointOption ol in OutputPointOptions.Where(o => o.Option.Category.ID == CatID).OrderBy(o => o.Option.DisplayOrder).ToList())
            {
                DesignOption currOption = new DesignOption(null, ol.Option);
                currOption.RetrofitEvalType = ol.RetrofitEvalType;
                ret.Add(currOption);
            }

            return ret;
        }

        /// <summary>
        /// Net source energy is consumption minus production, scaled by the house-size multiplier.
        /// For example, 80 - 30 with a multiplier of 2 gives 100.
        /// </summary>
        public double GetNetSourceEnergyMBtu(float houseSizeMultiplier = 1)
        {
            var src_consumption = GetEndUseConsumptionTotal(EnumEndUseMetric.SourceEnergy);
            var src_production = GetEndUseProductionTotal(EnumEndUseMetric.SourceEnergy);
            return (src_consumption - src_production) * houseSizeMultiplier;
        }

        /// <summary>
        /// Same net calculation for site energy, without a multiplier.
        /// </summary>
        public double GetNetSiteEnergyMBtu()
        {
            var site_consumption = GetEndUseConsumptionTotal(EnumEndUseMetric.SiteEnergy);
            var site_production = GetEndUseProductionTotal(EnumEndUseMetric.SiteEnergy);
            return site_consumption - site_production;
        }
        public double GetNetCO2()
        {
            var co2_consumption = GetEndUseConsumptionTotal(EnumEndUseMetric.CO2Emissions);
            var co2_production = GetEndUseProductionTotal(EnumEndUseMetric.CO2Emissions);
            return co2_consumption - co2_production;
        }
        /// <summary>
        /// Sums SiteNonMBtuAnnualValue over site-energy end uses whose fuel name matches and whose
        /// consumption flag equals isConsumption. The year must fall inside a period, or
        /// GetSimulationOfYear returns null.
        /// </summary>
        public double GetEndUseTotalOfYear(CaseFuel fuelType, bool isConsumption, int year)
        {
            double t = 0;
            foreach (SimulationEndUse simEnduse in GetSimulationOfYear(year).EndUses)
            {
                if (simEnduse.EndUse.FuelType != null && simEnduse.EndUse.IsSiteEnergy && simEnduse.EndUse.FuelType.Name == fuelType.FuelType.Name
                    && simEnduse.EndUse.IsConsumption == isConsumption)
                {
                    t += simEnduse.SiteNonMBtuAnnualValue();
                }
            }
            return Math.Round(t, 2);
        }
        /// <summary>
        /// Matches end uses by the metric's name and sums consumption values, rounded to 2
        /// decimals; a null list gives 0.
        /// </summary>
        public double GetEndUseConsumptionTotal(EnumEndUseMetric metric)
        {
            double t = 0;
            var euList = AllEndUseValues;
            var metricName = OutputEndUseMetric.GetMetricFromEnum(metric).Name;
            if (euList == null)
                return t;

            for (int i = 0; i < euList.Count; i++)
            {
                if (euList[i].Metric.Name == metricName && euList[i].EndUse.IsConsumption)
                {
                    t += euList[i].Value;
                }
            }
            return Math.Round(t, 2);
        }
        /// <summary>
        /// Sums the production values for the metric's name; the total is returned as summed,
        /// without rounding.
        /// </summary>
        public double GetEndUseProductionTotal(EnumEndUseMetric metric)
        {
            double t = 0;
            var euList = AllEndUseValues;
            var metricName = OutputEndUseMetric.GetMetricFromEnum(metric).Name;
            if (euList == null)
                return t;

            for (int i = 0; i < euList.Count; i++)
            {
                if (euList[i].Metric.Name == metricName && euList[i].EndUse.IsProduction)
                {
                    t += euList[i].Value;
                }
            }
            return t;
        }
        /// <summary>
        /// Selects rows by comparing the metric ID with the enum's integer value; Dictionary.Add
        /// throws ArgumentException if two production end uses share an EndUseOutputName.
        /// </summary>
        public Dictionary<string, double> GetProductionEndUses(EnumEndUseMetric metric)
        {
            var retDict = new Dictionary<string, double>();
            var currEndUseValues = AllEndUseValues;
            for (int i = 0; i < currEndUseValues.Count; i++)
            {
                if (currEndUseValues[i].Metric.ID == (int)metric)
                {
                    if (!currEndUseValues[i].EndUse.IsConsumption)
                        retDict.Add(currEndUseValues[i].EndUse.EndUseOutputName, Math.Round(currEndUseValues[i].Value, 2));
                }
            }
            return retDict;
        }
        /// <summary>
        /// Consumption counterpart of GetProductionEndUses, with the same duplicate-name
        /// ArgumentException.
        /// </summary>
        public Dictionary<string, double> GetEndUses(EnumEndUseMetric metric)
        {
            var retDict = new Dictionary<string, double>();
            var currEndUseValues = AllEndUseValues;


            for (int i = 0; i < currEndUseValues.Count; i++)
            {
                if (currEndUseValues[i].Metric.ID == (int)metric)
                {
                    if (currEndUseValues[i].EndUse.IsConsumption)
                        retDict.Add(currEndUseValues[i].EndUse.EndUseOutputName, Math.Round(currEndUseValues[i].Value, 2));
                }
            }
            return retDict;
        }
        /// <summary>
        /// Groups consumption by OutputName, adding values after each is rounded. For example,
        /// 1.234 and 2.341 become 1.23 + 2.34 = 3.57.
        /// </summary>
        public Dictionary<string, double> GetEndUsesByEndUse(EnumEndUseMetric metric)
        {
            var retDict = new Dictionary<string, double>();
            var currEndUseValues = AllEndUseValues;


            for (int i = 0; i < currEndUseValues.Count; i++)
            {
                if (currEndUseValues[i].Metric.ID == (int)metric)
                {
                    if (currEndUseValues[i].EndUse.IsConsumption)
                    {
                        if (retDict.ContainsKey(currEndUseValues[i].EndUse.OutputName))
                        {
                            retDict[currEndUseValues[i].EndUse.OutputName] += Math.Round(currEndUseValues[i].Value, 2);
                        }
                        else
                            retDict.Add(currEndUseValues[i].EndUse.OutputName, Math.Round(currEndUseValues[i].Value, 2));
                    }
                }
            }
            return retDict;
        }

        /// <summary>
        /// Groups consumption by fuel type name; end uses without a fuel type are left out, and
        /// each value is rounded before adding.
        /// </summary>
        public Dictionary<string, double> GetEndUsesByFuelType(EnumEndUseMetric metric)
        {
            var retDict = new Dictionary<string, double>();
            var currEndUseValues = AllEndUseValues;

            for (int i = 0; i < currEndUseValues.Count; i++)
            {
                if (currEndUseValues[i].Metric.ID == (int)metric)
                {
                   if (currEndUseValues[i].EndUse.FuelType != null && currEndUseValues[i].EndUse.IsConsumption)
                    {
                        if (retDict.ContainsKey(currEndUseValues[i].EndUse.FuelType.Name))
                        {
                            retDict[currEndUseValues[i].EndUse.FuelType.Name] += Math.Round(currEndUseValues[i].Value, 2);
                        }
                        else
                            retDict.Add(currEndUseValues[i].EndUse.FuelType.Name, Math.Round(currEndUseValues[i].Value, 2));
                    }
                }
            }
            return retDict;
        }

        /// <summary>
        /// Adds the metric's value across every category's OptionsValue; once loaded, the getter
        /// returns the same list on each iteration.
        /// </summary>
        public double GetOptionsTotal(EnumOptionsMetric metric)
        {
            double ret = 0;
            for (int i = 0; i < OptionsValues.Count; i++)
            {
                ret += OptionsValues[i].Value(metric);
            }
            return ret;
        }

        /// <summary>
        /// Only clears the in-memory active flag of each point; nothing is marked dirty.
        /// </summary>
        public static void ClearActiveOutputPoint(IList<OutputPoint> theCollection)
        {
            for (int i = 0; i < theCollection.Count; i++)
                theCollection[i].IsActive = false;
        }

        public static void ClearSelectedOutputPoints(IList<OutputPoint> theCollection)
        {
            for (int i = 0; i < theCollection.Count; i++)
                theCollection[i].IsSelected = false;
        }

        /// <summary>
        /// Clears both comparison flags on each point in the collection.
        /// </summary>
        public static void ClearFirstAndSecondOutputPoints(IList<OutputPoint> theCollection)
        {
            for (int i = 0; i < theCollection.Count; i++)
            {
                theCollection[i].IsFirstPoint = false;
                theCollection[i].IsSecondPoint = false;
            }
        }

        /// <summary>
        /// Returns NaN when no cost/energy row is loaded; metrics stored as NULL were already
        /// loaded as NaN.
        /// </summary>
        public double X(EnumCostEnergyMetric metric)
        {
            if (CostEnergyValue == null)
                return double.NaN;
            return CostEnergyValue.Value(metric);
        }

        public double Y(EnumCostEnergyMetric metric)
        {
            if (CostEnergyValue == null)
                return double.NaN;
            return CostEnergyValue.Value(metric);
        }

        /// <summary>
        /// Sums all rows of the metric with the given EndUseOutputName, both consumption and
        /// production, without rounding.
        /// </summary>
        public double GetEndUseTotalByNone( EnumEndUseMetric metric, string endUse)
        {
            double t = 0;
            var euList = AllEndUseValues;
            for (int i = 0; i < euList.Count; i++)
            {
                if (euList[i].Metric.ID == (int)metric &&
                    euList[i].EndUse.EndUseOutputName == endUse)
                {

                    t += euList[i].Value;
                }
            }
            return t;
        }
        /// <summary>
        /// Same sum matched on the end use's OutputName instead.
        /// </summary>
        public double GetEndUseTotalByEndUse(EnumEndUseMetric metric, string endUse)
        {
            double t = 0;
            var euList = AllEndUseValues;
            for (int i = 0; i < euList.Count; i++)
            {
                if (euList[i].Metric.ID == (int)metric &&
                    euList[i].EndUse.OutputName == endUse)
                {
                    t += euList[i].Value;
                }
            }
            return t;
        }
        /// <summary>
        /// Same sum matched on the fuel type name; end uses without a fuel type never match.
        /// </summary>
        public double GetEndUseTotalByFuelType(EnumEndUseMetric metric, string fuelType)
        {
            double t = 0;
            var euList = AllEndUseValues;
            for (int i = 0; i < euList.Count; i++)
            {
                if (euList[i].Metric.ID == (int)metric &&
                    euList[i].EndUse.FuelType != null &&
                    euList[i].EndUse.FuelType.Name == fuelType)
                {
                    t += euList[i].Value;
                }
            }
            return t;
        }
        
        /// <summary>
        /// When RefBldgChanged is true, only metrics flagged for reprocessing run, unless this
        /// point is the reference, in which case every metric runs.
        /// </summary>
        public void ProcessAllMetrics(BEoptCase aCase, IList<EndUse> endUses, BEoptDesign existingDesign, bool RefBldgChanged = false)
        {
            foreach (OutputMetric metric in OutputMetric.GetAllMetrics().Cast<OutputMetric>())
            {
                if ((!RefBldgChanged || metric.GetReprocessWhenRefBldgChanges() || this.IsRefBldg))
                    metric.ProcessOutputPoint(this, aCase, endUses, existingDesign);
            }
        }

        /// <summary>
        /// Returns the simulation of the first period whose inclusive year range contains aYear, or
        /// null. With periods 1-3 and 4-30, year 4 gives the second.
        /// </summary>
        public Simulation GetSimulationOfYear(int aYear)
        {
            foreach (OutputPeriod op in OutputPeriods)
            {
                if (aYear >= op.StartYear && aYear <= op.EndYear)
                    return op.Sim;
            }
            return null;
        }

        /// <summary>
        /// Returns false as soon as any simulation lacks data or is not Complete; a point with no
        /// periods returns true.
        /// </summary>
        public bool HasFullSimResults()
        {
            foreach (Simulation sim in Simulations)
            {
                if (!sim.HasData() || sim.Status != SimulationStatus.Complete)
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Two points are equivalent when they have the same number of periods and each period
        /// pair, by list position, has equal start and end years and equivalent simulations.
        /// </summary>
        public bool IsEquivalentOutputPoint(OutputPoint outputPt)
        {
            if (outputPt.OutputPeriods.Count != this.OutputPeriods.Count)
                return false;
            for (int i = 0; i < this.OutputPeriods.Count; i++)
            {
                if (this.OutputPeriods[i].StartYear != outputPt.OutputPeriods[i].StartYear)
                    return false;
                if (this.OutputPeriods[i].EndYear != outputPt.OutputPeriods[i].EndYear)
                    return false;
                if (!this.OutputPeriods[i].Sim.IsEquivalentSimulation(outputPt.OutputPeriods[i].Sim, _case))
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Returns the first equivalent point in the list, or null; if this point is in the list it
        /// can match itself.
        /// </summary>
        public OutputPoint GetEquivalentOutputPointInList(IList<OutputPoint> outputPts)
        {
            foreach (OutputPoint outputPt in outputPts)
            {
                if (this.IsEquivalentOutputPoint(outputPt))
                    return outputPt;
            }
            return null;
        }

        #region Database Methods

        /// <summary>
        /// SkipLoadingFromDB makes the getters below return in-memory lists without querying while
        /// saving. Booleans are written as "1" or "0", and the PV size uses the invariant culture,
        /// so the decimal separator is always a period.
        /// </summary>
        public void Save(bool IsDeleted = false)
        {
            SkipLoadingFromDB = true;
            base.Save(new List<Tuple<string, string>>() {
                Tuple.Create("CaseID", CaseID.ToString())
                , Tuple.Create("OutputPointName", Name)
                , Tuple.Create("IsOptimal", IsOptimal ? "1" : "0")
                , Tuple.Create("OptimalDisplayOrder", OptimalDisplayOrder.ToString())
                , Tuple.Create("IsRefBldg", IsRefBldg ? "1" : "0")
                , Tuple.Create("IterationNum", IterationNumber.ToString())
                , Tuple.Create("PointNum", PointNumber.ToString())
                , Tuple.Create("PVsizeInKW", PVsizeInKW.ToString(System.Globalization.CultureInfo.InvariantCulture))
                });
            // Each child collection is saved with this point's ID; null collections are skipped.
            if (!IsDeleted)
            {
                if (AllEndUseValues != null)
                {
                    foreach (EndUseValue ev in AllEndUseValues)
                    {
                        ev.Save(this.ID);
                    }
                }
                if (CostEnergyValue != null)
                {
                    CostEnergyValue.Save(this.ID);
                }
                if (OptionsValues != null)
                {
                    foreach (OptionsValue ov in OptionsValues)
                    {
                        ov.Save(this.ID);
                    }
                }
                if (OutputPointOptions != null)
                {
                    foreach (OutputPointOption opo in OutputPointOptions)
                    {
                        opo.Save(this.ID);
                    }
                }
                if (OutputPeriods != null)
                {
                    foreach (OutputPeriod op in OutputPeriods)
                    {
                        op.Save(this.ID);
                    }
                }
                if (NominalCashFlows != null)
                {
                    foreach (NominalCashFlowValue ncf in NominalCashFlows)
                    {
                        ncf.Save(this.ID);
                    }
                }
            }
            else
            {
                // Deleting removes the point from its case's list before the orphaned simulations
                // are removed.
                Case.OutputPoints.Remove(this);
                // Delete simulations no longer referenced by any output period
                DBManagement.OutputTempDBCommand.CommandText = "DELETE FROM BEoptSimulation " +
                                        "WHERE SimulationID NOT IN (SELECT SimulationID FROM BEoptOutputPeriod)";
                // The shared command may still hold parameters from a getter; this statement takes
                // none.
                DBManagement.OutputTempDBCommand.Parameters.Clear();
                DBManagement.OutputTempDBCommand.ExecuteNonQuery();
            }
            // Turns loading back on, so later getter access can read from the database again.
            SkipLoadingFromDB = false;
        }
        #endregion

        #region Dehydration methods
        /// <summary>
        /// Drops the output point options of non-reference points; the next OutputPointOptions
        /// access reloads them, because a null field is reallocated and queried.
        /// </summary>
        public void DehydrateForCase()
        {
            if (this.IsRefBldg)
                return;
            if (_outputPointOptions != null)
            {
                _outputPointOptions.Clear();
                _outputPointOptions = null;
            }
        }
        /// <summary>
        /// Drops end-use and options values of non-reference points; both reload on next access.
        /// </summary>
        public void DehydrateForSelection()
        {
            if (this.IsRefBldg)
                return;
            if (_endUseValues != null)
            {
                _endUseValues.Clear();
                _endUseValues = null;
            }
            if (_optionsValues != null)
            {
                _optionsValues.Clear();
                _optionsValues = null;
            }
        }
        /// <summary>
        /// Drops the nominal cash flows of non-reference points; NominalCashFlows reloads them on
        /// next access.
        /// </summary>
        public void DehydratePermanently()
        {
            if (this.IsRefBldg)
                return;
            if (_nominalCashFlows != null)
            {
                _nominalCashFlows.Clear();
                _nominalCashFlows = null;
            }
        }
        #endregion

        #region Private methods
        /// <summary>
        /// Finds the provide type named "Space Heating" or "Space Cooling" and returns for its
        /// first category whose selected option is not None. The result is the smallest
        /// YearsUntilFirstReplacement over that category's linking groups, or 99999 if it has none.
        /// With no match, 0 is returned, which the constructor raises to 1.
        /// </summary>
        private float GetYearsUntilReplacement(bool isSpaceHeating, BEoptDesign existingDesign, BEoptCase aCase, IList<DesignOption> designOptions)
        {
            // Construct retrofitOptionsDictionary for YearsUntilFirstReplacement below
            IDictionary<Option, RetrofitEvalType> retrofitOptionsDictionary = new Dictionary<Option, RetrofitEvalType>();
            foreach (DesignOption designOption in designOptions)
            {
                retrofitOptionsDictionary[designOption.Option] = designOption.RetrofitEvalType;
            }

            // Get the years until replacement
            foreach (CategoryProvideType categoryProvideType in BEoptProject.CategoryProvideTypes)
            {
                if ( (isSpaceHeating && categoryProvideType.Name == "Space Heating")
                    || (!isSpaceHeating && categoryProvideType.Name == "Space Cooling"))
                {
                    foreach (Category category in categoryProvideType.Categories)
                    {
                        DesignOption designOption = null;
                        foreach (DesignOption opt in designOptions)
                        {
                            // If several design options fall in the category, the last one wins.
                            if (opt.Option.CategoryId == category.ID)
                                designOption = opt;
                        }
                        if (designOption.Option.IsNone)
                            continue;
                        float min = 99999;
                        foreach (PropertyLinkingGroup linkGroup in category.LinkingGroups)
                        {
                            float curValue = designOption.YearsUntilFirstReplacement(existingDesign, linkGroup, aCase, retrofitOptionsDictionary);
                            if (curValue < min)
                                min = curValue;
                        }
                        return min;
                    }
                }
            }
            return 0;
        }

        /// <summary>
        /// Maps (metric ID, end use ID) to (row ID, value) for one output point; a repeated key
        /// keeps the last row read.
        /// </summary>
        private IDictionary<Tuple<int, int>, Tuple<int, float>> GetEndUseValuesDict(System.Data.SQLite.SQLiteCommand cmd, int id)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new System.Data.SQLite.SQLiteParameter("@OutputPointID", id));
            cmd.CommandText = "SELECT OutputPointEndUseGraphID, EndUseGraphMetricID, EndUseID, OutputPointEndUseGraphValue " +
                "FROM BEoptOutputPointEndUseGraphDiff WHERE OutputPointID = @OutputPointID;";
            var dict = new Dictionary<Tuple<int, int>, Tuple<int, float>>();
            using (var reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        dict[new Tuple <int, int> (reader.GetInt32(1), reader.GetInt32(2))] = new Tuple<int, float>(reader.GetInt32(0), reader.GetFloat(3));
                    }
                }
            }
            return dict;
        }
        /// <summary>
        /// Maps category ID to (row ID, capital cost, present value); a repeated category keeps the
        /// last row read.
        /// </summary>
        private IDictionary<int, Tuple<int, float, float>> GetOptionsValuesDict(System.Data.SQLite.SQLiteCommand cmd, int id)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new System.Data.SQLite.SQLiteParameter("@OutputPointID", id));
            cmd.CommandText = "SELECT OutputPointOptionsGraphID, CategoryID, CapitalCost, PresentValue FROM BEoptOutputPointOptionsGraphDiff WHERE OutputPointID = @OutputPointID;";
            var dict = new Dictionary<int, Tuple<int, float, float>>();
            using (var reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        dict[reader.GetInt32(1)] = new Tuple<int, float, float>(reader.GetInt32(0), reader.GetFloat(2), reader.GetFloat(3));
                    }
                }
            }
            return dict;
        }
        /// <summary>
        /// Maps category ID to (row ID, option GUID, retrofit evaluation type ID); a repeated
        /// category keeps the last row read.
        /// </summary>
        private IDictionary<int, Tuple<int, Guid, int>> GetOutputPointOptionsDict(System.Data.SQLite.SQLiteCommand cmd, int id)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.Add(new System.Data.SQLite.SQLiteParameter("@OutputPointID", id));
            cmd.CommandText = "SELECT OutputPointOptionID, CategoryID, OptionGUID, OptionRetrofitEvalTypeID FROM BEoptOutputPointOptionDiff WHERE OutputPointID = @OutputPointID;";
            var dict = new Dictionary<int, Tuple<int, Guid, int>>();
            using (var reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        dict[reader.GetInt32(1)] = new Tuple<int, Guid, int>(reader.GetInt32(0), reader.GetGuid(2), reader.GetInt32(3));
                    }
                }
            }
            return dict;
        }
        #endregion
    }
}
