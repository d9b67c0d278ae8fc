/*
 * Holds one open project as static state. That state is the loaded library tree of groups,
 * categories, option types, options, measures and actions, the project's cases with their child
 * rows, and fixed lists of fuels, end uses and output metrics built once by the static
 * constructor. InitializeProject opens or creates a project: it prepares the databases through
 * DBManagement, runs LoadLibraryData, checks case-fuel counts, seeds lookup tables when needed,
 * then loads cases and output. SaveAs writes cases back through SaveProjectData and copies the
 * working output database into place, and ZipFiles packs the temporary databases and referenced
 * files into the project file. Close clears the state and deletes the temporary files.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Data.SQLite;
using System.Windows.Forms;
using System.ComponentModel;
using MELTEBEX.BEopt.ObjLibVB;
using NLog;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.BEoptCommon.Properties;
using System.IO.Compression;




namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// Every member is static, so a process holds one project at a time and every loader fills the
    /// same shared lists. InitializeProject and Close reset most of them. The loaders add child
    /// objects through parent objects reached from each new child, so tables must be read
    /// parent-first, in the order the load methods use.
    /// </summary>
    public static class BEoptProject
    {

        #region Instance Properties

        /// <summary>
        /// A null or empty value marks a new, unsaved project. InitializeProject uses it to choose
        /// between DBManagement.InitializeDB and ProcessConflicts and to decide whether cases are
        /// loaded from disk. ZipFiles returns at once when handed an empty name, and Close sets it
        /// back to empty.
        /// </summary>
        public static string SaveFilename { get; set; } // absolute path file name

        /// <summary>
        /// Close resets this to null; nothing else in this class assigns it.
        /// </summary>
        public static BEoptCase CurrentlySelectedCase { get; set; }

        /// <summary>
        /// Filled either by LoadProjectData, one entry per BEoptCase row that has a matching
        /// BEoptGeometry row, or by CreateCase. DeleteCase removes entries and records their IDs in
        /// DeletedCases so the database rows can be deleted on the next save.
        /// </summary>
        public static IList<BEoptCase> Cases { get; set; }
        /// <summary>
        /// Built once by the static constructor and never cleared by Close, so it survives across
        /// projects. InitializeProject writes it into the BEoptEndUse table for a new project or
        /// for a file whose BEoptEndUse table is empty.
        /// </summary>
        public static IList<EndUse> EndUses { get; set; }
        /// <summary>
        /// Holds the four fuels created by the static constructor. InitializeProject requires the
        /// BEoptCaseFuel row count to equal this count times the number of cases, so a file with 3
        /// cases must hold 12 case-fuel rows.
        /// </summary>
        public static IList<FuelType> FuelTypes { get; set; }
        /// <summary>
        /// Fixed list of cost and energy graph metrics. It is written to BEoptCostEnergyGraphMetric
        /// keyed by each metric's ID, so only IDs missing from the table are inserted.
        /// </summary>
        public static IList<OutputCostEnergyMetric> OutputCostEnergyMetrics { get; set; }
        /// <summary>
        /// Starts with the fuel-independent end-use metrics. The static constructor then appends
        /// one site-use metric per known fuel, and the whole list is written to
        /// BEoptEndUseGraphMetric.
        /// </summary>
        public static IList<OutputEndUseMetric> OutputEndUseMetrics { get; set; }
        /// <summary>
        /// Fixed list of options graph metrics, written to BEoptOptionsGraphMetric for a new or
        /// upgraded project.
        /// </summary>
        public static IList<OutputOptionsMetric> OutputOptionsMetrics { get; set; }

        /// <summary>
        /// Filled by LoadLibraryData before the CategoryProvide rows are read, because those rows
        /// look their type up here by CategoryProvideTypeId.
        /// </summary>
        public static IList<CategoryProvideType> CategoryProvideTypes{get;set;}
        /// <summary>
        /// The setter is private, so this list object is created once and afterwards only cleared
        /// and refilled, never replaced.
        /// </summary>
        public static IList<ActionType> ActionTypes{get; private set;}

        public static IList<PerformanceLevelType> PerformanceLevelTypes { get; set; }
        /// <summary>
        /// Starts empty at declaration. Unlike most lists here, Close does not clear it.
        /// </summary>
        public static IList<EconomicPropertySelectionGroup> EconomicPropertySelectionGroups { get; set; } = new List<EconomicPropertySelectionGroup>();
        public static IList<EconomicDataset> EconomicDatasets { get; set; } = new List<EconomicDataset>();

        /// <summary>
        /// Root of the library tree. AllCategories, AllOptionTypes, AllActions, AllOptions and
        /// AllMeasures all flatten from it, so they are empty until LoadLibraryData has filled the
        /// groups and their categories.
        /// </summary>
        public static IList<Group> Groups{get; internal set;}

        /// <summary>
        /// Set by InitializeProject to true when it is given a null or empty file name.
        /// </summary>
        public static bool isNewProject;
        public static int numDViewDialogsOpen;

        internal static readonly string NotLoadedMsg = "The Library has not been loaded.  Call the Reload method before referencing any of its methods or properties.";
        internal static readonly string OptionLockedMsg = "You can't modify or delete an option that is selected in a case with output.";
        /// <summary>
        /// Kept lowercase because PVCategory compares it with lowercased category names. That makes
        /// the match case-insensitive: a category named "PV System" is found.
        /// </summary>
        private const string pvCategoryName = "pv system";
        /// <summary>
        /// Cache behind AllCategories; an empty list means it has not been built yet.
        /// InitializeProject and Close clear it so the next access rebuilds it from the current
        /// Groups.
        /// </summary>
        private static IList<Category> _allCategories = new List<Category>();
        /// <summary>
        /// Cache behind PVCategory; null means the lookup runs again on the next access.
        /// InitializeProject resets it, and Close leaves it as is.
        /// </summary>
        private static Category _pvCategory;

        /// <summary>
        /// Twenty ascending values from 0.5 to 10.0 in steps of 0.5.
        /// </summary>
        public static float[] coolingSizes = new float[]
        {
            0.5f, 1.0f, 1.5f, 2.0f, 2.5f, 3.0f, 3.5f, 4.0f, 4.5f, 5.0f, 5.5f, 6.0f, 6.5f, 7.0f, 7.5f, 8.0f,  8.5f, 9.0f, 9.5f, 10.0f
        };
        /// <summary>
        /// Thirty ascending values from 5 to 150 in steps of 5.
        /// </summary>
        public static float[] heatingSizes = new float[]
        {
            5.0f, 10.0f, 15.0f, 20.0f, 25.0f, 30.0f, 35.0f, 40.0f, 45.0f, 50.0f, 55.0f, 60.0f, 65.0f, 70.0f, 75.0f, 80.0f, 85.0f, 90.0f, 95.0f, 100.0f, 
            105.0f, 110.0f, 115.0f, 120.0f, 125.0f, 130.0f, 135.0f, 140.0f, 145.0f, 150.0f
        };

        /// <summary>
        /// Name given by CreateCase to any case created without a source case. A case made this way
        /// is always named this, even when another case already uses the name.
        /// </summary>
        private const string DefaultCaseName = "My Case";

        /// <summary>
        /// ZipFiles sets this to false before starting the worker, and BgWorker_ZipFiles sets it to
        /// true on each of its exit paths; the waiting loop in ZipFiles polls it.
        /// </summary>
        private static bool _zipFinished = false;
        #endregion
        #region Instance Methods

        /// <summary>
        /// Finds the first category whose lowercased name equals pvCategoryName and caches it. When
        /// no category matches, null is returned and the cache stays null, so the search repeats on
        /// every later access.
        /// </summary>
        public static Category PVCategory
        {
            get
            {
                if (_pvCategory is null)
                {
                    // Reading AllCategories here also builds that cache as a side effect when it
                    // is still empty.
                    _pvCategory = (from c in AllCategories
                                   where c.Name.ToLower() == BEoptProject.pvCategoryName
                                   select c).FirstOrDefault();
                }

                return _pvCategory;
            }
        }

        /// <summary>
        /// Combines the IDs of live cases with those of cases deleted since the last save. Union
        /// drops duplicates and keeps first-seen order: live {1, 3} with deleted {2, 3} gives {1,
        /// 3, 2}.
        /// </summary>
        internal static IList<int> AllCaseIDs
        {
            get
            {
                return (from c in Cases select c.ID).Union(from d in DeletedCases select d).ToList();
            }
        }

        /// <summary>
        /// Flattens every group's categories into one cached list on the first access that finds
        /// the cache empty. If Groups is still empty, the result is empty and the next access tries
        /// again. Categories added to a group after the cache is built do not appear until
        /// InitializeProject or Close clears it.
        /// </summary>
        public static IList<Category> AllCategories
        {
            get
            {
                if (_allCategories.Count == 0) //Loads the first time
                {
                    _allCategories = (from g in Groups from c in g.Categories select c).ToList();
                }

                return _allCategories;
            }
            
        }

        /// <summary>
        /// Builds a new flattened list on every access, so changing the returned list does not
        /// change the tree. LoadLibraryData calls this once per distinct option type ID while it
        /// links property types.
        /// </summary>
        public static IList<OptionType> AllOptionTypes
        {
            get
            {
                return (from g in Groups from c in g.Categories from ot in c.OptionTypes select ot).ToList();
            }
            
        }

        /// <summary>
        /// Builds a new list of every category's actions on each access; nothing is cached.
        /// </summary>
        public static IList<Action> AllActions
        {
            get
            {
                return (from g in Groups from c in g.Categories from a in c.Actions select a).ToList();
            }
        }

    /// <summary>
    /// Builds a new list of every category's options on each access. GetComparisonSchedules walks
    /// it once per call.
    /// </summary>
    public static IList<Option> AllOptions
    {
        get
        {
            return (from g in Groups from c in g.Categories from o in c.Options select  o).ToList();
        }
    }

    /// <summary>
    /// Builds a new list of every category's measures on each access; nothing is cached.
    /// </summary>
    public static IList<Measure> AllMeasures
    {
        get
        {
            return (from g in Groups from c in g.Categories from m in c.Measures select  m).ToList() ;
        }
    }

        /// <summary>
        /// IDs of cases removed by DeleteCase whose BEoptCase rows still exist in the project
        /// database. SaveProjectData deletes those rows and empties the list. Close empties it
        /// without deleting anything.
        /// </summary>
        private static IList<int> DeletedCases { get; set; }
        /// <summary>
        /// Read from DBSettings when a file is loaded, or from the application settings for a new
        /// or upgraded project. SaveAs writes it back to DBSettings.
        /// </summary>
        public static bool ShowNonMeasureOptions { get; set; }
        /// <summary>
        /// Names of expanded tree nodes. The static constructor splits them from the settings
        /// string on '|', and SaveExpandedNodeState joins them back.
        /// </summary>
        public static IList<string> ExpandedNodes { get; set; }

        public static IList<string> allRates = new List<string>();

        /// <summary>
        /// Passed to CommonMethods.FileDeleteIfExists so failed deletes of temporary files can be
        /// logged.
        /// </summary>
        private static readonly Logger projectLogger = LogManager.GetCurrentClassLogger();
        
        public static bool IsLoading { get; set; } // intentionally set back and forth between updates    
        public static bool IsClosed { get; set; } // intentionally persists
        /// <summary>
        /// When true, SaveAs vacuums the project database. InitializeProject is the only place that
        /// sets it back to false, so every SaveAs until then vacuums again.
        /// </summary>
        public static bool DeletedCase { get; set; } // intentionally persists
        /// <summary>
        /// When true, SaveAs vacuums the working output database. Like DeletedCase, it is reset
        /// only by InitializeProject.
        /// </summary>
        public static bool DeletedLargeOutputData { get; set; } // intentionally persists

        #endregion

        /// <summary>
        /// Runs once, before the first use of the class. It restores the expanded-node list,
        /// unlocks the library when this is the only running instance, and creates all the lists.
        /// It then fills the fixed lookup tables. FuelTypes must be filled before the fuel loop and
        /// before EndUses, because both look fuels up by name.
        /// </summary>
        static BEoptProject()
        {
            // An empty setting splits into a single empty string, not an empty list.
            // InitializeProject checks for that case explicitly.
            ExpandedNodes = Settings.Default.ExpandedNodeList.Split(new char[] { '|' }).ToList();
            // The library is unlocked only when fewer than two instances are running, so the lock
            // held for another running instance is left alone.
            if (CommonMethods.GetCurrentNumberOfBEoptApplicationInstances() < 2)
            {
                DBManagement.UnlockLibrary();
            }
            Cases = new List<BEoptCase>();
            DeletedCases = new List<int>();
            EndUses = new List<EndUse>();
            FuelTypes = new List<FuelType>();
            OutputCostEnergyMetrics = new List<OutputCostEnergyMetric>();
            OutputEndUseMetrics = new List<OutputEndUseMetric>();
            OutputOptionsMetrics = new List<OutputOptionsMetric>();
            ActionTypes = new List<ActionType>();
            PerformanceLevelTypes = new List<PerformanceLevelType>();
            CategoryProvideTypes = new List<CategoryProvideType>();
            Groups = new List<Group>();

            if (EndUses == null)
            {
                EndUses = new List<EndUse>();
            }
            if (FuelTypes == null)
            {
                FuelTypes = new List<FuelType>();
            }

            // Cost/energy graph metrics
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.SourceEnergySavingsPercent, "SourceEnergySavingsPercent", "Source Energy Savings", "Source Energy Savings", "%/yr", "X", false, "Max Savings", true));
            // Metrics are written to BEoptCostEnergyGraphMetric in this list order, each keyed by
            // its enum value as ID.
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.AnnualizedCosts, "AnnualizedCosts", "Energy Related Costs, Annualized", "Energy Related Costs", "$/yr", "Y", true, "Min Cost", true));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.NetPresentValue, "NetPresentValue", "Energy Related Costs, Net Present Value", string.Empty, "$", "Y", false, "Max Value", true));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.LifeCycleCost, "LifeCycleCost", "Energy Related Costs, Life Cycle Cost", string.Empty, "$", "Y", true, "Min Cost", true));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.SourceEnergySavingsAbs, "SourceEnergySavingsAbs", "Source Energy Savings", string.Empty, "MBtu/yr", "X", false, "Max Savings", true));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.SiteEnergySavingsPercent, "SiteEnergySavingsPercent", "Site Energy Savings", "Site Energy Savings", "%/yr", "X", false, "Max Savings", true));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.SiteEnergySavingsAbs, "SiteEnergySavingsAbs", "Site Energy Savings", string.Empty, "MBtu/yr", "X", false, "Max Savings", true));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.SourceEnergyUseAbs, "SourceEnergyUseAbs", "Source Energy Consumption", string.Empty, "MBtu/yr", "X", true, "Min Energy", false));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.SiteEnergyUseAbs, "SiteEnergyUseAbs", "Site Energy Consumption", string.Empty, "MBtu/yr", "X", true, "Min Energy", false));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.InternalRateOfReturn, "InternalRateOfReturn", "Internal Rate of Return", string.Empty, "%", "Y", false, "Max Rate", true));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.ModifiedInternalRateOfReturn, "ModifiedInternalRateOfReturn", "Modified Internal Rate of Return", string.Empty, "%", "Y", false, "Max Rate", true));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.CO2SavingsAbs, "CO2SavingsAbs", "CO2e Savings", string.Empty, "Lbs/yr", "X", false, "Max Savings", true));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.CO2SavingsPercent, "CO2SavingsPercent", "CO2e Savings", "CO2e Savings", "%/yr", "X", false, "Max Savings", true));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.CO2UseAbs, "CO2UseAbs", "CO2e Emissions", string.Empty, "Lbs/yr", "X", true, "Min Emissions", false));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.SimplePayback, "SimplePayback", "Payback, Simple", string.Empty, "yrs", "Y", true, "Min Payback", true));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.ModifiedPayback, "ModifiedPayback", "Payback, Modified", string.Empty, "yrs", "Y", true, "Min Payback", true));
            OutputCostEnergyMetrics.Add(new OutputCostEnergyMetric(CommonEnums.EnumCostEnergyMetric.LevelizedCostOfEnergySource, "LevelizedCostOfEnergySource", "Levelized Cost of Energy, Source", string.Empty, "$/MBtu", "Y", true, "Min Cost", true));

            // Options graph metrics
            OutputOptionsMetrics.Add(new OutputOptionsMetric(CommonEnums.EnumOptionsMetric.PresentValue, "PresentValue", "Present Value", "$", false));
            // Only two options metrics exist; both are written to BEoptOptionsGraphMetric keyed by
            // their enum IDs.
            OutputOptionsMetrics.Add(new OutputOptionsMetric(CommonEnums.EnumOptionsMetric.InitialCost, "InitialCost", "Initial Cost", "$", false));

            // End use graph metrics
            OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.SourceEnergy, "SourceEnergy", "Source Energy Use", "MBtu/yr", null, EnumEndUseCalcType.Average, false));
            // Every end-use metric in this block passes a null fuel, so its FuelTypeID column is
            // written as DBNull.
            OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.SiteEnergy, "SiteEnergy", "Site Energy Use", "MBtu/yr", null, EnumEndUseCalcType.Average, false));
            OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.UtilityBills, "UtilityBills", "Annualized Utility Bills", "$/yr", null, EnumEndUseCalcType.Annualized, false));
            OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.CO2Emissions, "CO2Emissions", "CO2e Emissions", "Lbs/yr", null, EnumEndUseCalcType.Average, false));
            OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.LoadsNotMet, "LoadsNotMet", "Loads Not Met", "hrs", null, EnumEndUseCalcType.Average, false));
            OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.Loads, "Loads", "Loads", "MBtu/yr", null, EnumEndUseCalcType.Average, false));
            OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.HeatingComponentLoads, "HeatingComponentLoads", "Loads - Heating Components", "MBtu/yr", null, EnumEndUseCalcType.Average, false));
            OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.CoolingComponentLoads, "CoolingComponentLoads", "Loads - Cooling Components", "MBtu/yr", null, EnumEndUseCalcType.Average, false));
            OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.HVACCapacities, "HVACCapacities", "HVAC Capacities", "kBtu/hr", null, EnumEndUseCalcType.Average, false));
            OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.DesignLoads, "DesignLoads", "HVAC Design Loads", "kBtu/hr", null, EnumEndUseCalcType.Average, false));
            OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.HeatingComponentDesignLoads, "HeatingComponentDesignLoads", "HVAC Design Loads - Heating Components", "kBtu/hr", null, EnumEndUseCalcType.Average, false));
            OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.CoolingComponentDesignLoads, "CoolingComponentDesignLoads", "HVAC Design Loads - Cooling Components", "kBtu/hr", null, EnumEndUseCalcType.Average, false));
            OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.ResilienceBattery, "ResilienceBattery", "Resilience - Battery", "hrs", null, EnumEndUseCalcType.Average, false));

            // Fuel types
            FuelTypes.Add(new FuelType("Electricity", 1, "E", "kWh", 2.44f, 767f, "NA", 0.15f, true, 12f, MarginalRateTypes.User, true, 0f));
            // Four fuels are defined here, which is the multiplier in InitializeProject's
            // case-fuel count check. Their names must match the lowercase cases in the switch
            // below and the names passed to FuelType.GetFuelType when end uses are built.
            FuelTypes.Add(new FuelType("Natural gas", 2, "G", "Therms", 1.05f, 117f, "NA", 1.2f, true, 12f, MarginalRateTypes.User, false, 0f));
            FuelTypes.Add(new FuelType("Oil", 3, "O", "gal", 1.01f, 163f, "139000", 3.3f, false, 0f, MarginalRateTypes.User, false, 0f));
            FuelTypes.Add(new FuelType("Propane", 4, "P", "gal", 1.01f, 139f, "91600", 2.5f, false, 0f, MarginalRateTypes.User, false, 0f));

            // Adds one site-use end-use metric for each fuel whose lowercased name is one of the
            // four cases, tied to that fuel object. A fuel name that matches no case adds nothing.
            foreach (FuelType aFuelType in FuelTypes)
            {
                switch (aFuelType.Name.ToLower())
                {
                    case "electricity":
                        OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.SiteEnergyElectricity, "SiteEnergyElectricity", "Site Electricity Use", "kWh/yr", aFuelType, EnumEndUseCalcType.Average, false));
                        break;
                    case "natural gas":
                        OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.SiteEnergyNaturalGas, "SiteEnergyNaturalGas", "Site Natural Gas Use", "Therms/yr", aFuelType, EnumEndUseCalcType.Average, false));
                        break;
                    case "oil":
                        OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.SiteEnergyOil, "SiteEnergyOil", "Site Oil Use", "gal/yr", aFuelType, EnumEndUseCalcType.Average, false));
                        break;
                    case "propane":
                        OutputEndUseMetrics.Add(new OutputEndUseMetric(EnumEndUseMetric.SiteEnergyPropane, "SiteEnergyPropane", "Site Propane Use", "gal/yr", aFuelType, EnumEndUseCalcType.Average, false));
                        break;
                }
            }

            // End uses
            EndUses.Add(new EndUse("Energy - Battery", "MBtu", "Battery", 1, true, true, FuelType.GetFuelType(FuelTypes, "Electricity"), 1));
            // End-use IDs run from 1 to 68 and then from 75 to 104. The last argument restarts at
            // 1 within each block of related entries.
            EndUses.Add(new EndUse("Energy - Misc", "MBtu", "Misc.", 2, true, true, FuelType.GetFuelType(FuelTypes, "Electricity"), 2));
            EndUses.Add(new EndUse("Energy - Mech Vent", "MBtu", "Vent Fan", 3, true, true, FuelType.GetFuelType(FuelTypes, "Electricity"), 3));
            EndUses.Add(new EndUse("Energy - Lg Appl", "MBtu", "Lg. Appl.", 4, true, true, FuelType.GetFuelType(FuelTypes, "Electricity"), 4));
            EndUses.Add(new EndUse("Energy - Lights", "MBtu", "Lights", 5, true, true, FuelType.GetFuelType(FuelTypes, "Electricity"), 5));
            EndUses.Add(new EndUse("Energy - Cooling Fan Pump", "MBtu", "Cooling Fan/Pump", 6, true, true, FuelType.GetFuelType(FuelTypes, "Electricity"), 6));
            EndUses.Add(new EndUse("Energy - Cooling", "MBtu", "Cooling", 7, true, true, FuelType.GetFuelType(FuelTypes, "Electricity"), 7));
            EndUses.Add(new EndUse("Energy - Heating Fan Pump", "MBtu", "Heating Fan/Pump", 8, true, true, FuelType.GetFuelType(FuelTypes, "Electricity"), 8));
            EndUses.Add(new EndUse("Energy - Heating Backup", "MBtu", "Heating, Backup", 9, true, true, FuelType.GetFuelType(FuelTypes, "Electricity"), 9));
            // Names and output labels repeat once per fuel; only the ID and fuel differ. The ID is
            // therefore the unique key, and it is also the NOT EXISTS key when these rows are
            // written to BEoptEndUse.
            EndUses.Add(new EndUse("Energy - Heating Backup", "MBtu", "Heating, Backup", 10, true, true, FuelType.GetFuelType(FuelTypes, "Natural gas"), 10));
            EndUses.Add(new EndUse("Energy - Heating Backup", "MBtu", "Heating, Backup", 11, true, true, FuelType.GetFuelType(FuelTypes, "Oil"), 11));
            EndUses.Add(new EndUse("Energy - Heating Backup", "MBtu", "Heating, Backup", 12, true, true, FuelType.GetFuelType(FuelTypes, "Propane"), 12));
            EndUses.Add(new EndUse("Energy - Heating", "MBtu", "Heating", 13, true, true, FuelType.GetFuelType(FuelTypes, "Electricity"), 13));
            EndUses.Add(new EndUse("Energy - Heating", "MBtu", "Heating", 14, true, true, FuelType.GetFuelType(FuelTypes, "Natural gas"), 14));
            EndUses.Add(new EndUse("Energy - Heating", "MBtu", "Heating", 15, true, true, FuelType.GetFuelType(FuelTypes, "Oil"), 15));
            EndUses.Add(new EndUse("Energy - Heating", "MBtu", "Heating", 16, true, true, FuelType.GetFuelType(FuelTypes, "Propane"), 16));
            EndUses.Add(new EndUse("Energy - Hot Water", "MBtu", "Hot Water", 17, true, true, FuelType.GetFuelType(FuelTypes, "Electricity"), 17));
            EndUses.Add(new EndUse("Energy - Hot Water", "MBtu", "Hot Water", 18, true, true, FuelType.GetFuelType(FuelTypes, "Natural gas"), 18));
            EndUses.Add(new EndUse("Energy - Hot Water", "MBtu", "Hot Water", 19, true, true, FuelType.GetFuelType(FuelTypes, "Oil"), 19));
            EndUses.Add(new EndUse("Energy - Hot Water", "MBtu", "Hot Water", 20, true, true, FuelType.GetFuelType(FuelTypes, "Propane"), 20));
            EndUses.Add(new EndUse("Energy - Lg Appl", "MBtu", "Lg. Appl.", 21, true, true, FuelType.GetFuelType(FuelTypes, "Natural gas"), 21));
            EndUses.Add(new EndUse("Energy - Lg Appl", "MBtu", "Lg. Appl.", 22, true, true, FuelType.GetFuelType(FuelTypes, "Propane"), 22));
            EndUses.Add(new EndUse("Energy - Misc", "MBtu", "Misc.", 23, true, true, FuelType.GetFuelType(FuelTypes, "Natural gas"), 23));
            EndUses.Add(new EndUse("Energy - PV", "MBtu", "PV", 24, true, false, FuelType.GetFuelType(FuelTypes, "Electricity"), 24));
            // Capacity, load, design-load and resilience entries carry no fuel, so their
            // FuelTypeID is written as DBNull.
            EndUses.Add(new EndUse("Capacity - Cooling", "kBtu/hr", "Cooling Capacity", 25, false, true, null, 1));
            EndUses.Add(new EndUse("Capacity - Heating", "kBtu/hr", "Heating Capacity", 26, false, true, null, 2));
            EndUses.Add(new EndUse("Capacity - Heating Supplemental", "kBtu/hr", "Heating Capacity, Suppl.", 27, false, true, null, 3));
            EndUses.Add(new EndUse("Loads - Cooling", "MBtu", "Clg Delivered", 28, false, true, null, 1));
            EndUses.Add(new EndUse("Loads - Heating", "MBtu", "Htg Delivered", 29, false, true, null, 2));
            EndUses.Add(new EndUse("Loads - Water Heating", "MBtu", "Wtr Htg Delivered", 30, false, true, null, 3));
            EndUses.Add(new EndUse("Heating Loads - Internal Gains", "MBtu", "Internal Gains", 31, false, true, null, 1));
            EndUses.Add(new EndUse("Heating Loads - Ducts", "MBtu", "Ducts", 32, false, true, null, 2));
            EndUses.Add(new EndUse("Heating Loads - Whole House Fan", "MBtu", "Whole House Fan", 33, false, true, null, 3));
            EndUses.Add(new EndUse("Heating Loads - Mechanical Ventilation", "MBtu", "Mechanical Ventilation", 34, false, true, null, 4));
            EndUses.Add(new EndUse("Heating Loads - Natural Ventilation", "MBtu", "Natural Ventilation", 35, false, true, null, 5));
            EndUses.Add(new EndUse("Heating Loads - Infiltration", "MBtu", "Infiltration", 36, false, true, null, 6));
            EndUses.Add(new EndUse("Heating Loads - Internal Mass", "MBtu", "Internal Mass", 37, false, true, null, 7));
            EndUses.Add(new EndUse("Heating Loads - Slabs", "MBtu", "Slabs", 38, false, true, null, 8));
            EndUses.Add(new EndUse("Heating Loads - Floors", "MBtu", "Floors", 39, false, true, null, 9));
            EndUses.Add(new EndUse("Heating Loads - Skylights", "MBtu", "Skylights", 40, false, true, null, 10));
            EndUses.Add(new EndUse("Heating Loads - Windows", "MBtu", "Windows", 41, false, true, null, 11));
            EndUses.Add(new EndUse("Heating Loads - Doors", "MBtu", "Doors", 42, false, true, null, 12));
            EndUses.Add(new EndUse("Heating Loads - Foundation Walls", "MBtu", "Foundation Walls", 43, false, true, null, 13));
            EndUses.Add(new EndUse("Heating Loads - Rim Joists", "MBtu", "Rim Joists", 44, false, true, null, 14));
            EndUses.Add(new EndUse("Heating Loads - Walls", "MBtu", "Walls", 45, false, true, null, 15));
            EndUses.Add(new EndUse("Heating Loads - Ceilings", "MBtu", "Ceilings", 46, false, true, null, 16));
            EndUses.Add(new EndUse("Heating Loads - Roofs", "MBtu", "Roofs", 47, false, true, null, 17));
            EndUses.Add(new EndUse("Cooling Loads - Internal Gains", "MBtu", "Internal Gains", 48, false, true, null, 1));
            EndUses.Add(new EndUse("Cooling Loads - Ducts", "MBtu", "Ducts", 49, false, true, null, 2));
            EndUses.Add(new EndUse("Cooling Loads - Whole House Fan", "MBtu", "Whole House Fan", 50, false, true, null, 3));
            EndUses.Add(new EndUse("Cooling Loads - Mechanical Ventilation", "MBtu", "Mechanical Ventilation", 51, false, true, null, 4));
            EndUses.Add(new EndUse("Cooling Loads - Natural Ventilation", "MBtu", "Natural Ventilation", 52, false, true, null, 5));
            EndUses.Add(new EndUse("Cooling Loads - Infiltration", "MBtu", "Infiltration", 53, false, true, null, 6));
            EndUses.Add(new EndUse("Cooling Loads - Internal Mass", "MBtu", "Internal Mass", 54, false, true, null, 7));
            EndUses.Add(new EndUse("Cooling Loads - Slabs", "MBtu", "Slabs", 55, false, true, null, 8));
            EndUses.Add(new EndUse("Cooling Loads - Floors", "MBtu", "Floors", 56, false, true, null, 9));
            EndUses.Add(new EndUse("Cooling Loads - Skylights", "MBtu", "Skylights", 57, false, true, null, 10));
            EndUses.Add(new EndUse("Cooling Loads - Windows", "MBtu", "Windows", 58, false, true, null, 11));
            EndUses.Add(new EndUse("Cooling Loads - Doors", "MBtu", "Doors", 59, false, true, null, 12));
            EndUses.Add(new EndUse("Cooling Loads - Foundation Walls", "MBtu", "Foundation Walls", 60, false, true, null, 13));
            EndUses.Add(new EndUse("Cooling Loads - Rim Joists", "MBtu", "Rim Joists", 61, false, true, null, 14));
            EndUses.Add(new EndUse("Cooling Loads - Walls", "MBtu", "Walls", 62, false, true, null, 15));
            EndUses.Add(new EndUse("Cooling Loads - Ceilings", "MBtu", "Ceilings", 63, false, true, null, 16));
            EndUses.Add(new EndUse("Cooling Loads - Roofs", "MBtu", "Roofs", 64, false, true, null, 17));
            EndUses.Add(new EndUse("Loads Not Met - Cooling", "hours", "Cooling", 65, false, true, null, 1));
            EndUses.Add(new EndUse("Loads Not Met - Heating", "hours", "Heating", 66, false, true, null, 2));
            // Fixed and energy charge entries are tied to fuels again: fixed charges only to
            // electricity and natural gas, energy charges to all four fuels.
            EndUses.Add(new EndUse("Fixed Charges", "$/yr", "Fixed Charge", 67, false, true, FuelType.GetFuelType(FuelTypes, "Electricity"), 1));
            EndUses.Add(new EndUse("Fixed Charges", "$/yr", "Fixed Charge", 68, false, true, FuelType.GetFuelType(FuelTypes, "Natural gas"), 2));
            EndUses.Add(new EndUse("Energy Charges", "$/yr", "Energy Charge", 75, false, true, FuelType.GetFuelType(FuelTypes, "Electricity"), 9));
            EndUses.Add(new EndUse("Energy Charges", "$/yr", "Energy Charge", 76, false, true, FuelType.GetFuelType(FuelTypes, "Natural gas"), 10));
            EndUses.Add(new EndUse("Energy Charges", "$/yr", "Energy Charge", 77, false, true, FuelType.GetFuelType(FuelTypes, "Oil"), 11));
            EndUses.Add(new EndUse("Energy Charges", "$/yr", "Energy Charge", 78, false, true, FuelType.GetFuelType(FuelTypes, "Propane"), 12));
            EndUses.Add(new EndUse("Production Credit", "$/yr", "PV Credit", 79, false, false, FuelType.GetFuelType(FuelTypes, "Electricity"), 13));
            EndUses.Add(new EndUse("Design Loads - Sensible Cooling", "kBtu/hr", "Cooling, Sensible", 80, false, true, null, 1));
            EndUses.Add(new EndUse("Design Loads - Latent Cooling", "kBtu/hr", "Cooling, Latent", 81, false, true, null, 2));
            EndUses.Add(new EndUse("Design Loads - Heating", "kBtu/hr", "Heating", 82, false, true, null, 3));
            EndUses.Add(new EndUse("Heating Design Loads - Ducts", "kBtu/hr", "Ducts", 83, false, true, null, 1));
            EndUses.Add(new EndUse("Heating Design Loads - Infiltration/Ventilation", "kBtu/hr", "Infiltration/Ventilation", 84, false, true, null, 2));
            EndUses.Add(new EndUse("Heating Design Loads - Slabs", "kBtu/hr", "Slabs", 85, false, true, null, 3));
            EndUses.Add(new EndUse("Heating Design Loads - Floors", "kBtu/hr", "Floors", 86, false, true, null, 4));
            EndUses.Add(new EndUse("Heating Design Loads - Skylights", "kBtu/hr", "Skylights", 87, false, true, null, 5));
            EndUses.Add(new EndUse("Heating Design Loads - Windows", "kBtu/hr", "Windows", 88, false, true, null, 6));
            EndUses.Add(new EndUse("Heating Design Loads - Doors", "kBtu/hr", "Doors", 89, false, true, null, 7));
            EndUses.Add(new EndUse("Heating Design Loads - Walls", "kBtu/hr", "Walls", 90, false, true, null, 8));
            EndUses.Add(new EndUse("Heating Design Loads - Ceilings", "kBtu/hr", "Ceilings", 91, false, true, null, 9));
            EndUses.Add(new EndUse("Heating Design Loads - Roofs", "kBtu/hr", "Roofs", 92, false, true, null, 10));
            EndUses.Add(new EndUse("Cooling Design Loads - Internal Gains", "kBtu/hr", "Internal Gains", 93, false, true, null, 1));
            EndUses.Add(new EndUse("Cooling Design Loads - Ducts", "kBtu/hr", "Ducts", 94, false, true, null, 2));
            EndUses.Add(new EndUse("Cooling Design Loads - Infiltration/Ventilation", "kBtu/hr", "Infiltration/Ventilation", 95, false, true, null, 3));
            EndUses.Add(new EndUse("Cooling Design Loads - Slabs", "kBtu/hr", "Slabs", 96, false, true, null, 4));
            EndUses.Add(new EndUse("Cooling Design Loads - Floors", "kBtu/hr", "Floors", 97, false, true, null, 5));
            EndUses.Add(new EndUse("Cooling Design Loads - Skylights", "kBtu/hr", "Skylights", 98, false, true, null, 6));
            EndUses.Add(new EndUse("Cooling Design Loads - Windows", "kBtu/hr", "Windows", 99, false, true, null, 7));
            EndUses.Add(new EndUse("Cooling Design Loads - Doors", "kBtu/hr", "Doors", 100, false, true, null, 8));
            EndUses.Add(new EndUse("Cooling Design Loads - Walls", "kBtu/hr", "Walls", 101, false, true, null, 9));
            EndUses.Add(new EndUse("Cooling Design Loads - Ceilings", "kBtu/hr", "Ceilings", 102, false, true, null, 10));
            EndUses.Add(new EndUse("Cooling Design Loads - Roofs", "kBtu/hr", "Roofs", 103, false, true, null, 11));
            EndUses.Add(new EndUse("Resilience - Battery", "hrs", "Battery", 104, false, true, null, 1));
        }

        /// <summary>
        /// Resets per-project flags and caches, then prepares the project database: InitializeDB
        /// for a new project, ProcessConflicts for an existing file. It loads the library tree,
        /// makes sure one tree node is expanded, and validates the case-fuel count. Lookup tables
        /// are seeded and a default case created when needed. For a file, cases and output are then
        /// loaded. Finally the project is marked clean and, if conflicts were reported, re-zipped.
        /// </summary>
        public static void InitializeProject(string filename)
        {
            bool conflicts = false;
            IsLoading = true;
            IsClosed = false;
            DeletedCase = false;
            DeletedLargeOutputData = false;
            isNewProject = string.IsNullOrEmpty(filename);
            // The caches are cleared before LoadLibraryData refills Groups, so AllCategories and
            // PVCategory rebuild from the new tree rather than from the previous project's.
            _allCategories.Clear();
            _pvCategory = null;

            bool outputCheck = false;
            int fuelCount=0;
            int caseCount=0;
            SQLiteCommand tempProjectDBCommand = null;

            SaveFilename = filename;

            // ProcessConflicts runs only for an existing file. Its result is kept until the end of
            // this method, where a true result causes ZipFiles to rewrite the project file from
            // the temporary databases.
            if (string.IsNullOrEmpty(SaveFilename))
            {
                DBManagement.InitializeDB();
            }
            else
            {
                conflicts = DBManagement.ProcessConflicts();
            }

            //Load category, group, option, measure, and performance level information
            LoadLibraryData(DBManagement.ProjectDBCommand);

            // Picks the group with the lowest DisplayOrder so that at least one node is shown
            // expanded when no saved state exists.
            if (ExpandedNodes.Count == 0 || string.IsNullOrEmpty(ExpandedNodes[0])) // ExpandedNodes.Count > 0, but ExpandedNodes[0] = ""
            {
                var grp = (from g in Groups
                    orderby g.DisplayOrder
                    select g).FirstOrDefault();
                ExpandedNodes.Add(grp.Name);
            }

            //check for caseFuels in the project file.  Add this code June 2016 as a static list of fuels was replaced when fuels became dynamic.
            tempProjectDBCommand = DBManagement.ProjectDBCommand;
            // The command object is shared, so parameters left from an earlier use are removed
            // before these parameterless counts run.
            tempProjectDBCommand.Parameters.Clear();
            tempProjectDBCommand.CommandText = @"SELECT COUNT(*) FROM BEoptCaseFuel;";
            using (SQLiteDataReader reader = tempProjectDBCommand.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    reader.Read();
                    fuelCount = reader.GetInt32(0);
                }
            }
            //See how many cases we have
            tempProjectDBCommand.CommandText = @"SELECT COUNT(*) FROM BEoptCase;";
            using (SQLiteDataReader reader = tempProjectDBCommand.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    reader.Read();
                    caseCount = reader.GetInt32(0);
                }
            }
            // Four fuels and three cases require exactly 12 BEoptCaseFuel rows; 11 or 13 rows
            // throw here and stop the load. A database with no cases and no case fuels passes,
            // because 4 × 0 = 0.
            if (fuelCount != FuelTypes.Count * caseCount)
            {
                throw new Exception("Count of CaseFuels from the database does not match the count of cases from the database and FuelType count for this version.  There should be a CaseFuel for each combination of Case and FuelType.");
            }


            // Handles the situation where a new version of the datamodel has been saved with an existing existing version of BEopt
            if (!string.IsNullOrEmpty(SaveFilename))
            {
                // A file whose BEoptEndUse table has no rows sets outputCheck. The seeding block
                // below then runs for that file just as it does for a new project.
                tempProjectDBCommand.CommandText = @"SELECT * FROM BEoptEndUse;";

                using (SQLiteDataReader reader = tempProjectDBCommand.ExecuteReader())
                {
                    if (!reader.HasRows)
                    {
                        outputCheck = true;
                    }
                }
            }

            // create or update new tables for this version of the data model (created or upgraded)
            
            if (string.IsNullOrEmpty(SaveFilename) | outputCheck)
            {
                tempProjectDBCommand.Parameters.Clear();
                //Populate FuelType table
                tempProjectDBCommand.CommandText =
                    @"INSERT INTO BEoptFuelType (FuelTypeID, FuelTypeName, Letter, FuelSiteUnits, DefaultMarginalRateTypeID, DefaultSellbackRateTypeID, DefaultSourceToSiteRatio, DefaultCO2eFactor, DefaultBtuPerGalConversionFactor, DefaultAvgRate, DefaultMarginalRate, DefaultHasFixedCharge, DefaultMonthlyFixedCharge, DefaultHasSellbackRate, DefaultSellbackRate, DefaultRealEscalationRate) 
                        SELECT @FuelTypeID, @FuelTypeName, @Letter, @FuelSiteUnits, @DefaultMarginalRateTypeID, @DefaultSellbackRateTypeID, @DefaultSourceToSiteRatio, @DefaultCO2eFactor, @DefaultBtuPerGalConversionFactor, @DefaultAvgRate, @DefaultMarginalRate, @DefaultHasFixedCharge, @DefaultMonthlyFixedCharge, @DefaultHasSellbackRate, @DefaultSellbackRate, @DefaultRealEscalationRate 
                        WHERE NOT EXISTS (SELECT* FROM BEoptFuelType WHERE FuelTypeID = @FuelTypeID);";
                // Parameters are added in the same order as the indexes used in the loop: index 0
                // is @FuelTypeID, 1 is @FuelTypeName, and so on. Reordering these Add calls would
                // write values into the wrong columns.
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@FuelTypeID"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@FuelTypeName"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@Letter"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@FuelSiteUnits"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DefaultMarginalRateTypeID"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DefaultSellbackRateTypeID"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DefaultSourceToSiteRatio"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DefaultCO2eFactor"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DefaultBtuPerGalConversionFactor"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DefaultAvgRate"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DefaultMarginalRate"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DefaultHasFixedCharge"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DefaultMonthlyFixedCharge"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DefaultHasSellbackRate"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DefaultSellbackRate"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DefaultRealEscalationRate"));
                // The statement runs once per fuel, reusing the same parameter objects with new
                // values each time.
                foreach (FuelType aFuelType in FuelTypes)
                {
                    tempProjectDBCommand.Parameters[0].Value = aFuelType.ID;
                    tempProjectDBCommand.Parameters[1].Value = aFuelType.Name;
                    tempProjectDBCommand.Parameters[2].Value = aFuelType.Letter;
                    tempProjectDBCommand.Parameters[3].Value = aFuelType.FuelSiteUnits;
                    // ToString("d") renders an enum as its underlying integer in decimal text,
                    // which int.Parse turns back into the number stored in the ID column. An enum
                    // member whose value is 2 becomes "2" and then 2.
                    tempProjectDBCommand.Parameters[4].Value = int.Parse(aFuelType.DefaultMarginalRateType.ToString("d"));
                    tempProjectDBCommand.Parameters[5].Value = int.Parse(aFuelType.DefaultSellbackRateType.ToString("d"));
                    tempProjectDBCommand.Parameters[6].Value = aFuelType.DefaultSourceToSiteRatio;
                    tempProjectDBCommand.Parameters[7].Value = aFuelType.DefaultCO2eFactor;
                    tempProjectDBCommand.Parameters[8].Value = aFuelType.DefaultBTUPerGalConversionFactor;
                    tempProjectDBCommand.Parameters[9].Value = aFuelType.DefaultAvgRate;
                    tempProjectDBCommand.Parameters[10].Value = aFuelType.DefaultMarginalRate;
                    tempProjectDBCommand.Parameters[11].Value = aFuelType.DefaultHasFixedCharge;
                    tempProjectDBCommand.Parameters[12].Value = aFuelType.DefaultMonthlyFixedCharge;
                    tempProjectDBCommand.Parameters[13].Value = aFuelType.DefaultHasSellbackRate;
                    tempProjectDBCommand.Parameters[14].Value = aFuelType.DefaultSellbackRate;
                    tempProjectDBCommand.Parameters[15].Value = aFuelType.DefaultRealEscalationRate;
                    tempProjectDBCommand.ExecuteNonQuery();
                }
                //Populate EndUse table
                tempProjectDBCommand.Parameters.Clear();
                tempProjectDBCommand.CommandText =
                    @"INSERT INTO BEoptEndUse (EndUseID, FuelTypeID, EndUseName, Units, IsSiteEnergy, OutputName, IsConsumption, IsProduction, OutputOrderNum) 
                        SELECT @EndUseID, @FuelTypeID, @EndUseName, @Units, @IsSiteEnergy, @OutputName, @IsConsumption, @IsProduction, @OutputOrderNum
                        WHERE NOT EXISTS (SELECT* FROM BEoptEndUse WHERE EndUseID = @EndUseID);";
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@EndUseID"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@FuelTypeID"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@EndUseName"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@Units"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@IsSiteEnergy"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@OutputName"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@IsConsumption"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@IsProduction"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@OutputOrderNum"));
                foreach (EndUse anEndU in EndUses)
                {
                    tempProjectDBCommand.Parameters[0].Value = anEndU.ID;
                    // End uses without a fuel, such as capacities and loads, store DBNull rather
                    // than an ID.
                    if (anEndU.FuelType == null)
                    {
                        tempProjectDBCommand.Parameters[1].Value = DBNull.Value;
                    }
                    else {
                        tempProjectDBCommand.Parameters[1].Value = anEndU.FuelType.ID;
                    }
                    tempProjectDBCommand.Parameters[2].Value = anEndU.Name;
                    tempProjectDBCommand.Parameters[3].Value = anEndU.Units;
                    tempProjectDBCommand.Parameters[4].Value = anEndU.IsSiteEnergy;
                    tempProjectDBCommand.Parameters[5].Value = anEndU.OutputName;
                    tempProjectDBCommand.Parameters[6].Value = anEndU.IsConsumption;
                    tempProjectDBCommand.Parameters[7].Value = anEndU.IsProduction;
                    tempProjectDBCommand.Parameters[8].Value = anEndU.OutputOrderNum;
                    tempProjectDBCommand.ExecuteNonQuery();
                }

                //populate output options
                tempProjectDBCommand.Parameters.Clear();
                tempProjectDBCommand.CommandText =
                    @"INSERT INTO BEoptCostEnergyGraphMetric (CostEnergyGraphMetricID, CostEnergyGraphMetricName, DisplayName, OptimizationName, Units, Axis, WantToMinimize, BestValueText, ReprocessWhenRefBldgChanges) 
                        SELECT @CostEnergyGraphMetricID, @CostEnergyGraphMetricName, @DisplayName, @OptimizationName, @Units, @Axis, @WantToMinimize, @BestValueText, @ReprocessWhenRefBldgChanges
                        WHERE NOT EXISTS (SELECT* FROM BEoptCostEnergyGraphMetric WHERE CostEnergyGraphMetricID = @CostEnergyGraphMetricID);";
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@CostEnergyGraphMetricID"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@CostEnergyGraphMetricName"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DisplayName"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@OptimizationName"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@Units"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@Axis"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@WantToMinimize"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@BestValueText"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@ReprocessWhenRefBldgChanges"));
                foreach (OutputCostEnergyMetric outputOption in OutputCostEnergyMetrics)
                {
                    tempProjectDBCommand.Parameters[0].Value = outputOption.ID;
                    tempProjectDBCommand.Parameters[1].Value = outputOption.Name;
                    tempProjectDBCommand.Parameters[2].Value = outputOption.DisplayName;
                    tempProjectDBCommand.Parameters[3].Value = outputOption.OptimizationName;
                    tempProjectDBCommand.Parameters[4].Value = outputOption.Units;
                    tempProjectDBCommand.Parameters[5].Value = outputOption.Axis;
                    tempProjectDBCommand.Parameters[6].Value = outputOption.WantToMinimize;
                    tempProjectDBCommand.Parameters[7].Value = outputOption.BestValueText;
                    tempProjectDBCommand.Parameters[8].Value = outputOption.ReprocessWhenRefBldgChanges;
                    tempProjectDBCommand.ExecuteNonQuery();
                }
                tempProjectDBCommand.Parameters.Clear();
                tempProjectDBCommand.CommandText =
                    @"INSERT INTO BEoptEndUseGraphMetric (EndUseGraphMetricID, FuelTypeID, CalcTypeID, EndUseGraphMetricName, DisplayName, Units, ReprocessWhenRefBldgChanges) 
                        SELECT @EndUseGraphMetricID, @FuelTypeID, @CalcTypeID, @EndUseGraphMetricName, @DisplayName, @Units, @ReprocessWhenRefBldgChanges
                        WHERE NOT EXISTS (SELECT* FROM BEoptEndUseGraphMetric WHERE EndUseGraphMetricID = @EndUseGraphMetricID);";
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@EndUseGraphMetricID"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@FuelTypeID"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@CalcTypeID"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@EndUseGraphMetricName"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DisplayName"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@Units"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@ReprocessWhenRefBldgChanges"));
                foreach (OutputEndUseMetric anEnd in OutputEndUseMetrics)
                {
                    tempProjectDBCommand.Parameters[0].Value = anEnd.ID;
                    if (anEnd.FuelType == null)
                    {
                        tempProjectDBCommand.Parameters[1].Value = DBNull.Value;
                    }
                    else {
                        tempProjectDBCommand.Parameters[1].Value = anEnd.FuelType.ID;
                    }
                    // The calculation type is stored as its underlying integer, using the same
                    // ToString("d") and int.Parse conversion as the rate types.
                    tempProjectDBCommand.Parameters[2].Value =  int.Parse(anEnd.CalcType.ToString("d"));
                    tempProjectDBCommand.Parameters[3].Value = anEnd.Name;
                    tempProjectDBCommand.Parameters[4].Value = anEnd.DisplayName;
                    tempProjectDBCommand.Parameters[5].Value = anEnd.Units;
                    tempProjectDBCommand.Parameters[6].Value = anEnd.ReprocessWhenRefBldgChanges;
                    tempProjectDBCommand.ExecuteNonQuery();
                }
                tempProjectDBCommand.Parameters.Clear();
                tempProjectDBCommand.CommandText =
                    @"INSERT INTO BEoptOptionsGraphMetric (OptionsGraphMetricID, OptionsGraphMetricName, DisplayName, Units, ReprocessWhenRefBldgChanges) 
                        SELECT @OptionsGraphMetricID, @OptionsGraphMetricName, @DisplayName, @Units, @ReprocessWhenRefBldgChanges
                        WHERE NOT EXISTS (SELECT* FROM BEoptOptionsGraphMetric WHERE OptionsGraphMetricID = @OptionsGraphMetricID);";
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@OptionsGraphMetricID"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@OptionsGraphMetricName"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@DisplayName"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@Units"));
                tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@ReprocessWhenRefBldgChanges"));
                foreach (OutputOptionsMetric aMetric in OutputOptionsMetrics)
                {
                    tempProjectDBCommand.Parameters[0].Value = aMetric.ID;
                    tempProjectDBCommand.Parameters[1].Value = aMetric.Name;
                    tempProjectDBCommand.Parameters[2].Value = aMetric.DisplayName;
                    tempProjectDBCommand.Parameters[3].Value = aMetric.Units;
                    tempProjectDBCommand.Parameters[4].Value = aMetric.ReprocessWhenRefBldgChanges;
                    tempProjectDBCommand.ExecuteNonQuery();
                }

                // Runs only for a new project or an upgraded file. It takes the show-all setting
                // and creates one default case with the default weather file. For a file that
                // reaches here through outputCheck, LoadProjectData below begins by clearing
                // Cases, so that case does not stay in the list.
                ShowNonMeasureOptions = Settings.Default.ShowAllOptions;
                CreateCase(Settings.Default.DefaultWeatherFile);
            }

            // For an existing file, cases come from the project database, and the saved output
            // database is copied to the working copy that later saves copy back.
            if (!string.IsNullOrEmpty(SaveFilename))
            {
                LoadProjectData();
                LoadOutputData();
            }
            // Loading and seeding are not user edits, so the project starts clean.
            ApplicationInfo.IsProjectDirty = false;

            // ZipFiles rewrites the project file from the temporary databases whenever
            // ProcessConflicts reported conflicts.
            if (conflicts)
            {
                ZipFiles(SaveFilename);
            }
        }

        /// <summary>
        /// Without a source case, the new case is named DefaultCaseName. With one,
        /// CommonMethods.GetNewName derives a name from the source's name and the names of all
        /// existing cases. The case gets the factory's default analysis mode and the given weather
        /// file, is appended to Cases and is returned.
        /// </summary>
        public static BEoptCase CreateCase(string defaultWeatherFileName, BEoptCase sourceCase = null)
        {
            string caseName = DefaultCaseName;
            // The is-object pattern is a non-null test.
            if (sourceCase is object)
            {
                string newName = sourceCase.Name;
                IList<string> allNames = new List<string>();
                foreach (BEoptCase aCase in Cases)
                {
                    allNames.Add(aCase.Name);
                }
                caseName = CommonMethods.GetNewName(newName, allNames);
            }
            BEoptCase bEoptCase = new BEoptCase(caseName, AnalysisModeFactory.GetDefaultAnalysisModeObject(), defaultWeatherFileName, sourceCase);
            Cases.Add(bEoptCase);
            return bEoptCase;
        }

        /// <summary>
        /// Records whether the case had large output before that output is deleted, marks the
        /// project as having a deleted case and as dirty, and then removes the case. The flags and
        /// the dirty mark are set even when the case is not found in Cases.
        /// </summary>
        public static void DeleteCase(BEoptCase aCase)
        {
            SetDeletedLargeOutputDataState(aCase);
            DeletedCase = true;
            ApplicationInfo.IsProjectDirty = true;
            // Searches from the end and compares with ==. It removes the first match found and
            // stops, so at most one entry is removed.
            for (int i = Cases.Count - 1; i >= 0; i -= 1)
            {
                if (Cases[i] == aCase)
                {
                    // The ID is queued so that SaveProjectData later deletes the case's BEoptCase
                    // row.
                    DeletedCases.Add(Cases[i].ID);
                    Cases[i].DeleteCaseDBOutputData("",true);
                    Cases.RemoveAt(i);
                    break;
                }
            }
        }

        public static void SetDeletedLargeOutputDataState(BEoptCase aCase)
        {
            // Only output with more than 50 points counts: 51 points set the flag, 50 do not. The
            // flag is only ever set to true here, never cleared.
            if (aCase.HasOutput && aCase.OutputPoints.Count > 50)
            {
                DeletedLargeOutputData = true;
            }
        }

        /// <summary>
        /// Empties the case and library lists and the category cache and releases the library lock
        /// when this is the only running instance. It then disposes the database manager before
        /// deleting the three temporary database files. EndUses, FuelTypes, the metric lists and
        /// the PV cache are left untouched. The project is marked clean and closed.
        /// </summary>
        public static void Close()
        {
            SaveFilename = string.Empty;
            CurrentlySelectedCase = null;
            DeletedCases.Clear();
            Cases.Clear();
            ActionTypes.Clear();
            PerformanceLevelTypes.Clear();
            CategoryProvideTypes.Clear();
            Groups.Clear();
            _allCategories.Clear();
            if (CommonMethods.GetCurrentNumberOfBEoptApplicationInstances() < 2)
            {
                DBManagement.UnlockLibrary(); // If this is not the last instance of BEopt running, then we don't want to unlock the library since the library is dynamically update when a new project is created or loaded.
            }
            DBManagement.Dispose();
            // The database connections are disposed on the line above so the temporary database
            // files can be deleted here.
            CommonMethods.FileDeleteIfExists(DBManagement.TempProjectDBPath, 5, 1000, projectLogger);
            CommonMethods.FileDeleteIfExists(DBManagement.TempOutputDBPath, 5, 1000, projectLogger);
            CommonMethods.FileDeleteIfExists(DBManagement.TempOutputTempDBPath, 5, 1000, projectLogger);
            ApplicationInfo.IsProjectDirty = false;
            IsClosed = true;
        }

        /// <summary>
        /// Runs BgWorker_ZipFiles on a background worker and then waits for it to finish. While
        /// waiting, the wait cursor is kept up only when UseWaitCursor is true. An empty target
        /// name returns at once and writes nothing.
        /// </summary>
        public static void ZipFiles(string SaveFile, bool UseWaitCursor = false)
        {
            if (string.IsNullOrEmpty(SaveFile))
            {
                return;
            }
            _zipFinished = false;
            BackgroundWorker bgWorker = new BackgroundWorker();
            bgWorker.DoWork += new DoWorkEventHandler(BgWorker_ZipFiles);
            bgWorker.RunWorkerAsync(SaveFile); // actual resulting file is projectName.beopt (on the .zip extension)
            // The calling thread blocks in 100 ms steps until the worker sets _zipFinished, so
            // ZipFiles behaves synchronously. The early return, the normal end of the worker and
            // a failed zip all set the flag.
            while (!_zipFinished)
            {
                System.Threading.Thread.Sleep(100);
                if (UseWaitCursor)
                {
                    // The cursor is set only when it differs, so the poll loop does not reassign
                    // it every 100 ms.
                    if (Cursor.Current != Cursors.WaitCursor)
                    {
                        Cursor.Current = Cursors.WaitCursor;
                    }
                }
            }
        }

        /// <summary>
        /// Deletes the existing project file first; if that fails, it shows a message and signals
        /// completion. It then collects the project and output temporary databases plus every
        /// existing weather file and custom rate file the cases reference. Both connections are
        /// closed and everything is written into a new archive. Success or failure both end by
        /// setting _zipFinished.
        /// </summary>
        private static void BgWorker_ZipFiles(object sender, DoWorkEventArgs e)
        {
            string SaveFile = e.Argument.ToString();
            if (!CommonMethods.FileDeleteIfExists(SaveFile, 5, 1000, projectLogger))
            {
                MessageBox.Show("Unable to save project file. Perhaps you do not have write access to the directory or the file is read-only.", "BEopt Save", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                _zipFinished = true;
                return;
            }
            IList<string> FilesToZip = new List<string>()
            {
                DBManagement.TempProjectDBPath,
                DBManagement.TempOutputDBPath
            };
            foreach (BEoptCase aCase in Cases)
            {
                // A weather file shared by several cases is added once, because the list is
                // checked before adding.
                if (File.Exists(aCase.WeatherFileName) && !FilesToZip.Contains(aCase.WeatherFileName))
                {
                    FilesToZip.Add(aCase.WeatherFileName);
                }
                // The custom rate path is built from the case's electricity fuel (a case that never
                // had one has none). Only an existing file is added.
                string customRateFile = Path.Combine(ApplicationInfo.GetTempInputDir(), Settings.Default.DataDirectory, "CustomRates", CaseFuel.GetFuel(aCase.Fuels, "Electricity").CustomRateFilename ?? "");
                if (!string.IsNullOrEmpty(customRateFile) && File.Exists(customRateFile) && !FilesToZip.Contains(customRateFile))
                {
                    FilesToZip.Add(customRateFile);
                }
            }
            // Both database connections are closed here so the database files can be read into the
            // archive. They are not reopened in this method.
            DBManagement.CloseProjectConnection();
            DBManagement.CloseOutputTempConnection();
            try
            {
                // Create mode opens the path as a new file and throws if one already exists, so
                // the delete at the start of the worker is required.
                using (ZipArchive zipOut = ZipFile.Open(SaveFile, ZipArchiveMode.Create))
                {
                    foreach (string file in FilesToZip)
                    {
                        // Each entry is named by file name only; the folder part of the path is
                        // dropped.
                        zipOut.CreateEntryFromFile(file, Path.GetFileName(file));
                    }
                }
            }
            catch (Exception ex)
            {
                // A failed write is reported in a message box, and the flag below is still set so
                // that the waiting ZipFiles call returns.
                MessageBox.Show("Unable to save project file. " + ex.Message, "BEopt Save", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            _zipFinished = true;
        }

        #region Load in Categories, Groups, Options, Measures, Performance Levels

        /// <summary>
        /// Maps the two known application types to display text. Any other value, including an
        /// integer cast to the enum, falls back to "New Construction".
        /// </summary>
        public static string AppTypeName(BEoptCase.ApplicationTypeEnum at)
        {
            switch (at)
            {
                case BEoptCase.ApplicationTypeEnum.newConstruction:
                    return "New Construction";
                case BEoptCase.ApplicationTypeEnum.retrofit:
                    return "Retrofit";
                default:
                    break;
            }
            return "New Construction";
        }
        #endregion
        /// <summary>
        /// Builds a map from (option key, property name) to a property value. The key is each
        /// option's FullName, or "Current Option" for the option passed in. A candidate property
        /// must have the same data type and units as PropType, be editable for the option's type
        /// and hold a value that is neither empty nor "NA". For option X with a matching "Schedule
        /// A" valued "1,2,3", the map gains (X, "&lt;No Schedule Selected&gt;") → "" and (X,
        /// "Schedule A") → "1,2,3".
        /// </summary>
        public static IDictionary<Tuple<string, string>, string> GetComparisonSchedules(PhysicalPropertyType PropType, Option option) // option is the currently selected option in the cost picker
        {
            // The map always starts with a placeholder for the current option, even when that
            // option contributes no schedules.
            IDictionary<Tuple<string, string>, string> retval = new Dictionary<Tuple<string, string>, string>()
            {
                { Tuple.Create("Current Option", "<No Schedule Selected>"), string.Empty }
            };
            foreach (Option o in AllOptions)
            {
                string _key = o.FullName;
                if (o == option)
                {
                    _key = "Current Option";
                }
                // Property types are visited in DisplayOrder, so each option's entries are added
                // in display order.
                foreach (PhysicalPropertyType ppt in from ppt in o.Category.PhysicalPropertyTypes orderby ppt.DisplayOrder select ppt)
                {
                    // The indexer needs an entry for every property type in the option's category.
                    // LoadLibraryData fills these entries from
                    // CategoryOptionTypePhysicalPropertyType.
                    if (ppt.DataType == PropType.DataType && (o.OptionType.PhysicalPropertyTypeIsEditable[ppt.PropertyTypeId]))
                    {
                        // Only the exact property being edited on the current option is skipped.
                        // Other properties of the current option, and the same property on other
                        // options, can still be listed.
                        if (ppt != PropType || o != option)
                        {
                            // The comparison uses ToUpper, so "na", "Na" and "NA" are all
                            // excluded.
                            if (o.PropertyValueForPropertyType(ppt).ToUpper() != "NA" && !string.IsNullOrEmpty(o.PropertyValueForPropertyType(ppt)) && PropType.Units == ppt.Units)
                            {
                                // Each option gets its placeholder entry once, before its first
                                // matching property.
                                if (!retval.ContainsKey(Tuple.Create(_key, "<No Schedule Selected>")))
                                {
                                    retval.Add(Tuple.Create(_key, "<No Schedule Selected>"), string.Empty);
                                }
                                retval.Add(Tuple.Create(_key, ppt.Name), o.PropertyValueForPropertyType(ppt));
                            }
                        }
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Joins the node names with '|', and saving the settings stores the result at once.
        /// Leading empty names are dropped: ["", "A", "B"] becomes "A|B". An empty name between two
        /// others stays: ["A", "", "B"] becomes "A||B".
        /// </summary>
        public static void SaveExpandedNodeState()
        {
            string joinedNodes = string.Empty;
            foreach (string node in ExpandedNodes)
            {
                if (string.IsNullOrEmpty(joinedNodes))
                {
                    joinedNodes = node;
                }
                else {
                    joinedNodes = joinedNodes + "|" + node;
                }
            }
            Settings.Default.ExpandedNodeList = joinedNodes;
            Settings.Default.Save();
        }

        /// <summary>
        /// Returns true at the first parametric case whose point count is 10000 or more, and false
        /// for an empty list. The count is computed for every case scanned, including
        /// non-parametric ones, but only parametric cases can make it true. A count of 9999 does
        /// not qualify; 10000 does.
        /// </summary>
        public static bool HasVeryLargeParametricCase(IList<BEoptCase> CasesToBeRun)
        {
            // Not larger or equal to 10,001...  Parametric run can go over count before the case is deleted.
            foreach (BEoptCase aCase in CasesToBeRun)
            {
                int count = aCase.AnalysisMode.GetIterOutputPoints(1, new List<OutputPoint>(), aCase, new Dictionary<Category, IList<Option>>(), true, 10001).Count();
                if (aCase.AnalysisMode.Index == AnalysisModeEnum.parametric && count >= 10000)
                {
                    return true;
                }
            }
            return false;
        }

        #region Load In Project From File

        /// <summary>
        /// Rebuilds Cases from the project database in parent-first order. It reads cases with
        /// geometry, then stories, case categories, fuels, designs, design options, retrofit ages,
        /// incentives, incentive limits and incentive tiers, and finally the show-options setting.
        /// Each child is added through a parent reached from the new object, such as
        /// newCaseCategory.Case, so a table is read only after its parent table.
        /// </summary>
        public static void LoadProjectData()
        {
            Cases.Clear();
            SQLiteCommand tempProjectDBCommand = DBManagement.ProjectDBCommand;
            tempProjectDBCommand.Parameters.Clear();

            // Add BEopt Cases
            tempProjectDBCommand.CommandText = @"SELECT c.CaseID, DisplayOrder, AnalysisModeID, ApplicationTypeID, ReferenceBuildingTypeID, TerrainTypeID, GeometryErrorID, GeometryWarningID, CaseName, ReferenceBuildingDesignName, RealDiscountRate, NomLoanInterestRate, FederalIncomeTaxRate, AnalysisPeriod, LoanPeriod, InflationRate, RetrofitPaymentType, EfficiencyMaterialCostMultiplier, EfficiencyLaborCostMultiplier, RetrofitAgeOfHome, CrawlspaceHeight, BasementHeight, FoundationAboveGradeHeight, SpacesDrawn, IFNULL(WeatherFileName, 0) AS WeatherFileName, HasOutput, OptimizationStopContraint, OptimizationXmetric, OptimizationYmetric, RefBldgIsNewOutputPoint, StateIncomeTaxRate, DownPayment, RefBldgChanged, IFNULL(BuildingName, '') AS BuildingName, IFNULL(BuildingStreet, '') AS BuildingStreet, IFNULL(BuildingCity, '') AS BuildingCity, IFNULL(BuildingState, '') AS BuildingState, IFNULL(BuildingZip, '') AS BuildingZip, IFNULL(BuildingCountry, '') AS BuildingCountry, IFNULL(BuildingNotes, '') AS BuildingNotes, IFNULL(SimulationRuntime, '') AS SimulationRuntime, IFNULL(PierBeamHeight, 0) AS PierBeamHeight, Timestep, DViewSelected, PVMaterialCostMultiplier, PVLaborCostMultiplier, ZoomScale, ScrollHorizontalPosition, ScrollVerticalPosition, RenderingRotateAngleVertical, RenderingRotateAngleZ, RenderingZoomFactor, NumBeds, NumBaths, NumOccupants, GroundConductivity FROM BEoptCase c JOIN BEoptGeometry g ON c.CaseID = g.CaseID;";
            using (SQLiteDataReader reader = tempProjectDBCommand.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    Economics newEcons;
                    DrawingGeometry newGeo;
                    while (reader.Read())
                    {
                        newEcons = new Economics(reader.GetInt32(0), 
                                                                                                        reader.GetFloat(10), 
                                                                                                        reader.GetFloat(11), 
                                                                                                        reader.GetFloat(12),
                                                                                                        reader.GetInt16(13), 
                                                                                                        reader.GetInt16(14), 
                                                                                                        reader.GetFloat(15),
                                                                                                        (EnumRetrofitPaymentType)reader.GetInt32(16),
                                                                                                        reader.GetFloat(17),
                                                                                                        reader.GetFloat(18), 
                                                                                                        reader.GetFloat(30), 
                                                                                                        reader.GetFloat(31),
                                                                                                        reader.GetFloat(44), 
                                                                                                        reader.GetFloat(45));



                        int CaseId = reader.GetInt32(0); // This is assumed to return a value
                        float FoundationWidthFt = reader.GetFloat(19);
                        float FoundationLengthFt = reader.GetFloat(20);
                        float RoofPitch = reader.GetFloat(21);
                        float AtticKneeWallHeight = reader.GetFloat(22);
                        int DefaultMarineNewConstructionOptionID = reader.GetInt32(6);
                        int DefaultMarineRetrofitOptionID = reader.GetInt32(7);
                        float DefaultMarineNewConstructionOptionOrientation = reader.GetFloat(41);
                        string ShapeType = reader.GetString(23);
                        int NumStoriesAboveGradeIncludingFinishedBasementsRounded = reader.GetInt32(46);
                        int BedroomsAbovePrimaryBedroom = reader.GetInt32(47);
                        int BedroomsBelowPrimaryBedroom = reader.GetInt32(48);
                        float GarageAttachedSFPerUnit = reader.GetFloat(49);
                        float GarageDetachedSFPerUnit = reader.GetFloat(50);
                        float PierBeamHeight = reader.GetFloat(51);
                        int PrimaryFoundationTypeID = reader.GetInt32(52);
                        int PrimaryWindowAreaID = reader.GetInt32(53);
                        // The primary bedroom window area is the one geometry column read with a
                        // null check; it stays null rather than becoming 0.
                        int? PrimaryBedroomWindowAreaID = reader.IsDBNull(54) ? ((int?)null) : reader.GetInt32(54);
                        newGeo = new DrawingGeometry(CaseId, 
                                                                            FoundationWidthFt, 
                                                                            FoundationLengthFt, 
                                                                            RoofPitch, 
                                                                            AtticKneeWallHeight, 
                                                                            DefaultMarineNewConstructionOptionID, 
                                                                            DefaultMarineRetrofitOptionID, 
                                                                            DefaultMarineNewConstructionOptionOrientation, 
                                                                            ShapeType, 
                                                                            NumStoriesAboveGradeIncludingFinishedBasementsRounded, 
                                                                            BedroomsAbovePrimaryBedroom, 
                                                                            BedroomsBelowPrimaryBedroom,
                                                                            GarageAttachedSFPerUnit, 
                                                                            GarageDetachedSFPerUnit, 
                                                                            PierBeamHeight, 
                                                                            PrimaryFoundationTypeID, 
                                                                            PrimaryWindowAreaID, 
                                                                            PrimaryBedroomWindowAreaID);
                        newGeo.IsLoading = false;

                        var currentCase = new BEoptCase(reader.GetInt32(0), 
                                                        reader.GetString(8), 
                                                        reader.GetInt32(1),
                                                        (AnalysisModeEnum)reader.GetInt32(2), 
                                                        (BEoptCase.ApplicationTypeEnum)reader.GetInt32(3), 
                                                        (RefBldgType)reader.GetInt32(4),
                                                        (BEoptCase.TerrainTypeEnum)reader.GetInt32(5),
                                                        reader.GetString(9),
                                                        reader.GetBoolean(25),
                                                        reader.GetString(26),
                                                        (CommonEnums.EnumCostEnergyMetric)reader.GetInt32(27), 
                                                        (CommonEnums.EnumCostEnergyMetric)reader.GetInt32(28),
                                                        reader.GetBoolean(29),
                                                        reader.GetBoolean(32),
                                                        reader.GetString(24), // do not flip order on this and the next line
                                                        newEcons, // do not flip order on this and the one after it
                                                        newGeo,
                                                        reader.GetString(33),
                                                        reader.GetString(34),
                                                        reader.GetString(35),
                                                        reader.GetString(36),
                                                        reader.GetString(37),
                                                        reader.GetString(38),
                                                        reader.GetString(39),
                                                        reader.GetString(40),
                                                        reader.GetInt32(42),
                                                        reader.GetBoolean(43),
                                                        reader.GetFloat(55));
                        Cases.Add(currentCase);
                    }
                }
            }

            //Add geometry Stories

            tempProjectDBCommand.Parameters.Clear();
            // One parameterized query runs per case. With no ORDER BY, the order of DwgGeo.stories
            // is whatever order SQLite returns the rows in.
            tempProjectDBCommand.CommandText = @"SELECT GeometryStoryID, GeometryStoryTypeID, RoofTypeID, StoryHeight, RoofPitch, RoofStructureID FROM BEoptGeometryStory WHERE CaseID = @CaseID;";
            tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@CaseID"));
            foreach (var currentCase in Cases)
            {
                tempProjectDBCommand.Parameters[0].Value = currentCase.ID;
                using (SQLiteDataReader reader = tempProjectDBCommand.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        Story newStory;
                        while (reader.Read())
                        {
                            int GeometryStoryID = reader.GetInt32(0);
                            // Story height and roof pitch can be NULL in the table and are kept as
                            // null doubles.
                            double? StoryHeight = reader.IsDBNull(3) ? ((double?)null) : reader.GetDouble(3);
                            Story.RoofTypeNum RoofTypeID = (Story.RoofTypeNum) reader.GetInt32(2);
                            Story.RoofStructureType RoofStructureTypeID = (Story.RoofStructureType)reader.GetInt32(5);
                            double? RoofPitch = reader.IsDBNull(4) ? ((double?)null) : reader.GetDouble(4);

                            // The story type is read as an int and narrowed to short before the
                            // enum cast.
                            newStory = new Story(geometryStoryId: GeometryStoryID, storyHeight: StoryHeight, roofTypeID: RoofTypeID, roofStructureTypeID: RoofStructureTypeID, roofPitch: RoofPitch, storyType: (Story.StoryTypeEnum)(short)reader.GetInt32(1));
                            currentCase.DwgGeo.stories.Add(newStory);
                        }
                    }
                }
            }


            // Case Categories
            tempProjectDBCommand.Parameters.Clear();
            // Case categories are read for all cases at once; each row is added to the case named
            // by its own CaseID.
            tempProjectDBCommand.CommandText = @"SELECT CaseCategoryID, CaseID, CategoryID, IsCategoryVisible FROM BEoptCaseCategory;";
            using (SQLiteDataReader reader = tempProjectDBCommand.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    CaseCategory newCaseCategory;
                    while (reader.Read())
                    {
                        newCaseCategory = new CaseCategory(reader.GetInt32(0), reader.GetInt32(1), reader.GetInt32(2), reader.GetBoolean(3));
                        newCaseCategory.Case.CaseCategories.Add(newCaseCategory);
                    }
                }
            }


            // Case Fuels
            tempProjectDBCommand.Parameters.Clear();
            // IFNULL turns missing OpenEI and custom rate file names into empty strings. ZipFiles
            // builds a path from the custom rate file name when collecting files to pack.
            tempProjectDBCommand.CommandText = @"SELECT CaseFuelID, CaseID, FuelTypeID, MarginalRateTypeID, SellbackRateTypeID, SourceToSiteRatio, CO2eType, CO2eFactor, CO2eFile, BtuPerGalConversionFactor, AvgRate, MarginalRate, HasFixedCharge, MonthlyFixedCharge, HasSellbackRate, SellbackRate, RealEscalationRate, IFNULL(OpenEIfilename, '') AS OpenEIfilename, IFNULL(CustomRateFilename, '') AS CustomRateFilename, PVProductionType, FeedInTariffHourlyValue, FeedInTariffEscalationRate, PVGridConnectionFee, PVGridConnectionFeePerkW FROM BEoptCaseFuel;";
            using (SQLiteDataReader reader = tempProjectDBCommand.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    CaseFuel newCaseFuel;
                    while (reader.Read())
                    {
                        newCaseFuel = new CaseFuel(reader.GetInt32(0), reader.GetInt32(1), reader.GetInt32(2), (MarginalRateTypes)reader.GetInt32(3), (SellbackRateTypes)reader.GetInt32(4), reader.GetFloat(5), (CO2eTypes)reader.GetInt32(6), reader.GetFloat(7), reader.GetString(8), reader.GetString(9), reader.GetFloat(10), reader.GetFloat(11), reader.GetBoolean(12), reader.GetFloat(13), reader.GetBoolean(14), reader.GetFloat(15), reader.GetFloat(16), reader.GetString(17), reader.GetString(18), (PVProductionTypes)reader.GetInt32(19), reader.GetFloat(20), reader.GetFloat(21), reader.GetFloat(22), reader.GetFloat(23));
                        newCaseFuel.Case.Fuels.Add(newCaseFuel);
                    }
                }
            }


            // Designs
            tempProjectDBCommand.Parameters.Clear();
            tempProjectDBCommand.CommandText = @"SELECT DesignID, CaseID, DisplayOrder, DesignTypeID, DesignName, HasOutput, CoolingSizeType, HeatingSizeType, SupplHeatingSizeType, FixedCoolingSizeTons, FixedHeatingSizekBtuh, FixedSupplHeatingSizekBtuh FROM BEoptDesign;";
            using (SQLiteDataReader reader = tempProjectDBCommand.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    BEoptDesign newDesign;
                    while (reader.Read())
                    {
                        int DesignID = reader.GetInt32(0);
                        int DisplayOrder = reader.GetInt32(2);
                        string DesignName = reader.GetString(4);
                        int CaseID = reader.GetInt32(1);
                        bool HasOutput = reader.GetBoolean(5);
                        int DesignType = reader.GetInt32(3);
                        int CoolingSizeType = reader.GetInt32(6);
                        int HeatingSizeType = reader.GetInt32(7);
                        int SuppHeatingSizeType = reader.GetInt32(8);
                        // The three fixed sizes stay null when the column is NULL, rather than
                        // becoming 0.
                        float? FixedCoolingSizeTons = reader.IsDBNull(9) ? ((float?)null) : reader.GetFloat(9);
                        float? FixedHeatingSizekBtuh = reader.IsDBNull(10) ? ((float?)null) : reader.GetFloat(10);
                        float? FixedSupplHeatingSizekBtuh = reader.IsDBNull(11) ? ((float?)null) : reader.GetFloat(11);

                        newDesign = new BEoptDesign(DesignID, DisplayOrder, DesignName, CaseID, HasOutput, (BEoptDesign.DesignTypeEnum)DesignType, (HVACsizeType)CoolingSizeType, (HVACsizeType)HeatingSizeType, (HVACsizeType)SuppHeatingSizeType, FixedCoolingSizeTons, FixedHeatingSizekBtuh, FixedSupplHeatingSizekBtuh);
                        newDesign.Case.Designs.Add(newDesign);
                    }
                }
            }


            // Design Options
            tempProjectDBCommand.Parameters.Clear();
            // Design options link a design to a library option by OptionGUID. Each is added to the
            // design reached from the new object, so designs are read first.
            tempProjectDBCommand.CommandText = @"SELECT DesignOptionID, DesignID, OptionGUID, OptionRetrofitEvalTypeID, IsSelected FROM BEoptDesignOption;";
            using (SQLiteDataReader reader = tempProjectDBCommand.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    DesignOption newDesOption;
                    while (reader.Read())
                    {
                        newDesOption = new DesignOption(reader.GetInt32(0), reader.GetGuid(2), reader.GetInt32(1), (RetrofitEvalType)reader.GetInt32(3), reader.GetBoolean(4));
                        newDesOption.Design.DesignOptions.Add(newDesOption);
                    }
                }
            }

            // Design Option Age - No Test Procedure
            tempProjectDBCommand.Parameters.Clear();
            // Retrofit ages are attached to their design option, so design options must already be
            // loaded.
            tempProjectDBCommand.CommandText = @"SELECT DesignOptionRetrofitExistingAgeID, DesignOptionID, PropertyLinkingGroupID, Value FROM BEoptDesignOptionRetrofitExistingAge;";
            using (SQLiteDataReader reader = tempProjectDBCommand.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    DesignOptionAge newDesOptAge;
                    while (reader.Read())
                    {
                        newDesOptAge = new DesignOptionAge(reader.GetInt32(0), reader.GetInt32(1), reader.GetInt32(2), reader.GetFloat(3));
                        newDesOptAge.DesignOption.RetrofitExistingAges.Add(newDesOptAge);
                    }
                }
            }

            // Economics Incentives
            tempProjectDBCommand.Parameters.Clear();
            // A NULL FuelTypeID reaches the Incentive constructor as 0 through IFNULL.
            tempProjectDBCommand.CommandText = @"SELECT CaseIncentiveID, CaseID, EntityID, TypeID, IFNULL(FuelTypeID, 0) AS FuelTypeID, isTaxCredit, isPV, Enabled, Value, Term, Escalation, UseTiers, TiersMinType FROM BEoptCaseIncentive;";
            using (SQLiteDataReader reader = tempProjectDBCommand.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    Incentive newIncent;
                    while (reader.Read())
                    {
                        // The argument order differs from the column order. The fuel (4) comes
                        // before the entity (2) and type (3), and the tier flag (11) and tier
                        // minimum type (12) come before the term (9) and escalation (10).
                        newIncent = new Incentive(reader.GetInt32(0), reader.GetInt32(1), reader.GetInt32(4), (CommonEnums.EnumIncentiveEntity)reader.GetInt32(2), (CommonEnums.EnumIncentiveType)reader.GetInt32(3), reader.GetBoolean(5), reader.GetBoolean(6), reader.GetBoolean(7), reader.GetFloat(8), reader.GetBoolean(11), (CommonEnums.EnumIncentiveTierMinType)reader.GetInt32(12), reader.GetInt16(9), reader.GetFloat(10));

                        newIncent.Case.Economics.Incentives.Add(newIncent);
                    }
                }
            }

            // Economics Incentive Limits
            tempProjectDBCommand.Parameters.Clear();
            tempProjectDBCommand.CommandText = @"SELECT CaseIncentiveLimitID, CaseID, EntityID, IFNULL(FuelTypeID, 0) AS FuelTypeID, isTaxCredit, isPV, MaxAmount, MaxPercent, ApplyToRef FROM BEoptCaseIncentiveLimit;";
            using (SQLiteDataReader reader = tempProjectDBCommand.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    IncentiveLimit newIncentLimit;
                    while (reader.Read())
                    {
                        int CaseIncentiveLimitID = reader.GetInt32(0);
                        int CaseId = reader.GetInt32(1);
                        int FuelTypeId = reader.GetInt32(3);
                        int EntityType = reader.GetInt32(2);
                        bool IsTaxCreditt = reader.GetBoolean(4);
                        bool IsPV = reader.GetBoolean(5);
                        // The maximum amount and maximum percent can each be NULL and are passed
                        // on as null floats.
                        float? limitAmount = reader.IsDBNull(6) ? ((float?)null) : reader.GetFloat(6);
                        float? limitPercent = reader.IsDBNull(7) ? ((float?)null) : reader.GetFloat(7);
                        newIncentLimit = new IncentiveLimit(CaseIncentiveLimitID, CaseId, FuelTypeId, (CommonEnums.EnumIncentiveEntity)EntityType, IsTaxCreditt, IsPV, limitAmount, limitPercent, reader.GetBoolean(8));

                        newIncentLimit.Case.Economics.IncentiveLimits.Add(newIncentLimit);
                    }
                }
            }

            // Economics Incentive Tiers
            tempProjectDBCommand.Parameters.Clear();
            // Tiers are added to their incentive, so incentives must be loaded before this query
            // runs.
            tempProjectDBCommand.CommandText = @"SELECT CaseIncentiveTierID, CaseIncentiveID, Number, Min, Value, ToNextTier FROM BEoptCaseIncentiveTier;";
            using (SQLiteDataReader reader = tempProjectDBCommand.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    IncentiveTier newIncentTier;
                    while (reader.Read())
                    {
                        newIncentTier = new IncentiveTier(reader.GetInt32(0), reader.GetInt32(1), reader.GetInt32(2), reader.GetFloat(3), reader.GetFloat(4), (CommonEnums.EnumToNextTier)reader.GetInt32(5));
                        newIncentTier.Incentive.Tiers.Add(newIncentTier);
                    }
                }
            }

            // whether or not user wants to see measures in "detailed mode"
            tempProjectDBCommand.Parameters.Clear();
            tempProjectDBCommand.CommandText = @"SELECT ShowNonMeasureOptions FROM DBSettings;";
            try
            {
                // Only a stored value whose text is "1" turns the option on. Any exception, such
                // as a missing column or table, or a null scalar from an empty table, leaves it
                // off.
                ShowNonMeasureOptions = tempProjectDBCommand.ExecuteScalar().ToString() == "1";
            }
            catch
            {
                ShowNonMeasureOptions = false;
            }
        }

        /// <summary>
        /// Rebuilds the library tree from the project database. It reads the lookup types and
        /// groups first, then categories and their property types, linking groups, provide and
        /// pre-optimize relations, and option types. It then attaches the local library database.
        /// That lets options, performance levels, physical properties, measures and economic
        /// properties be flagged by whether their GUID also exists in the library. The attachment
        /// is always detached at the end.
        /// </summary>
        public static void LoadLibraryData(SQLiteCommand cmd)
        {
            Guid TempEcoID = Guid.Empty;
            int OptTypeID = 0;
            int CatID = 0;
            ActionType anActionType = null;
            PerformanceLevelType aPLType = null;
            PerformanceLevel aPerfLevel = null;
            CategoryProvideType aProvType = null;
            PropertyLinkingGroup aLinkGroup = null;
            Group aGroup = null;
            PhysicalPropertyType aPhysicalPropertyType = null;
            EconomicPropertyType aEconpropertyType = null;
            Category aCat =null;
            OptionType anOptionType = null;
            PhysicalProperty aPhysicalProperty = null;
            EconomicProperty aEconProp = null;
            Action anAction = null;
            Option aPackage = null;
            Measure aMeasure = null;

            // The lists are cleared rather than replaced. Clearing Groups drops the whole previous
            // category tree, since categories hang off groups.
            ActionTypes.Clear();
            PerformanceLevelTypes.Clear();
            CategoryProvideTypes.Clear();
            Groups.Clear();

            //Populate ActionType table (no library table, no changes needed)
            cmd.Parameters.Clear();
            cmd.CommandText = @"SELECT ActionTypeID, ActionTypeName, BeforeMultiplier, AfterMultiplier, ApplicationTypeID FROM ActionType;";
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        anActionType = new ActionType(Convert.ToInt32(reader["ActionTypeID"]), Convert.ToString(reader["ActionTypeName"]), reader.GetInt32(2), reader.GetInt32(3), (BEoptCase.ApplicationTypeEnum)reader.GetInt32(4));
                        ActionTypes.Add(anActionType);
                    }
                }
            }

            //Populate PerformanceLevelType table (no library table, no changes needed)
            cmd.Parameters.Clear();
            cmd.CommandText = @"SELECT PerformanceLevelTypeID, PerformanceLevelTypeName, IFNULL(ClimateZone, '') AS ClimateZone FROM PerformanceLevelType;";
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        aPLType = new PerformanceLevelType(Convert.ToInt32(reader["PerformanceLevelTypeID"]), Convert.ToString(reader["PerformanceLevelTypeName"]), Convert.ToString(reader["ClimateZone"]));
                        PerformanceLevelTypes.Add(aPLType);
                    }
                }
            }

            //Populate CategoryProvideType table (no library table, no changes needed)
            cmd.Parameters.Clear();
            cmd.CommandText = @"SELECT CategoryProvideTypeID, CategoryProvideTypeName, RequiresOption FROM CategoryProvideType;";
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        aProvType = new CategoryProvideType(reader.GetInt32(0), reader.GetString(1), reader.GetBoolean(2));
                        CategoryProvideTypes.Add(aProvType);
                    }
                }
            }

            //Populate Group table (no library table, no changes needed)
            cmd.Parameters.Clear();
            // Groups are read in DisplayOrder, so Groups itself ends up in display order.
            cmd.CommandText = @"SELECT CategoryGroupID, GroupName, DisplayOrder FROM CategoryGroup ORDER BY DisplayOrder;";
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        aGroup = new Group(reader.GetInt32(0), reader.GetString(1), reader.GetInt32(2));
                        Groups.Add(aGroup);
                    }
                }
            }



            //Populate Category table
            cmd.CommandText = @"SELECT c.CategoryID, c.CategoryGroupID, IFNULL(c.NoneOptionGUID, '" + Guid.Empty.ToString() + @"') NoneOptionGUID, c.NewConstructionDefaultOptionGUID, c.RetrofitDefaultOptionGUID, c.CategoryName, IFNULL(c.CategoryDescription, '') CatDesc, c.xmlName, c.DisplayOrder, c.AffectsRendering FROM Category c JOIN CategoryGroup g ON c.CategoryGroupID = g.CategoryGroupID ORDER BY g.DisplayOrder, c.DisplayOrder;";
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        // aCat.Group resolves the parent group, so Groups must be filled before
                        // this query runs.
                        aCat = new Category(reader.GetInt32(0), reader.GetInt32(1), reader.GetGuid(2), reader.GetGuid(3), reader.GetGuid(4), reader.GetString(5), reader.GetString(6), reader.GetString(7), reader.GetInt32(8), reader.GetBoolean(9));
                        aCat.Group.Categories.Add(aCat);
                    }
                }
            }


            //Populate PhysicalPropertyType table
            cmd.CommandText = @"SELECT PhysicalPropertyTypeID, CategoryID, PropertyTypeName, IFNULL(xmlName, '') AS xmlName, Units, Definition, PropertyLinkingGroupID, DisplayOrder, DataType, MinInclude, MinExclude, MaxInclude, MaxExclude FROM PhysicalPropertyType ORDER BY DisplayOrder;";
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {

                        int PhysicalPropertyTypeID = reader.GetInt32(0);
                        int CategoryID = reader.GetInt32(1);
                        string PropertyTypeName = reader.GetString(2);
                        string xmlName = reader.GetString(3);
                        string Units = reader.GetString(4);
                        string Definition = reader.GetString(5);
                        int LinkingGroupID = reader.GetInt32(6);
                        int DisplayOrder = reader.GetInt32(7);
                        string DataType = reader.GetString(8);
                        float? MinInclude = reader.IsDBNull(9) ? ((float?)null) : reader.GetFloat(9);
                        float? MinExclude = reader.IsDBNull(10) ? ((float?)null) : reader.GetFloat(10);
                        float? MaxInclude = reader.IsDBNull(11) ? ((float?)null) : reader.GetFloat(11);
                        float? MaxExclude = reader.IsDBNull(12) ? ((float?)null) : reader.GetFloat(12);



                        aPhysicalPropertyType = new PhysicalPropertyType(PhysicalPropertyTypeID, CategoryID, PropertyTypeName, xmlName, Units, Definition, LinkingGroupID, DisplayOrder, DataType, MinInclude, MinExclude, MaxInclude, MaxExclude);


                        aPhysicalPropertyType.Category.PhysicalPropertyTypes.Add(aPhysicalPropertyType);
                    }
                }
            }

            //Populate EconomicPropertyType table
            cmd.CommandText = @"SELECT EconomicPropertyTypeID, CategoryID, PropertyLinkingGroupID, IFNULL(PhysicalPropertyTypeMultiplierID, 0) AS PhysicalPropertyTypeMultiplierID, EconomicPropertyTypeName, Units, DisplayUnits, Definition, EconomicTypeID, IsOptionType FROM EconomicPropertyType;";
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        aEconpropertyType = new EconomicPropertyType(reader.GetInt32(0), reader.GetInt32(1), reader.GetInt32(2), reader.GetInt32(3), reader.GetString(4), reader.GetString(5), reader.GetString(6), reader.GetString(7), (EconomicType)reader.GetInt32(8), reader.GetBoolean(9));
                        aEconpropertyType.Category.EconomicPropertyTypes.Add(aEconpropertyType);
                    }
                }
            }



            //Populate PropertyLinkingGroup table
            cmd.CommandText = @"SELECT PropertyLinkingGroupID, CategoryID, PropertyLinkingGroupName FROM PropertyLinkingGroup;";
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        aLinkGroup = new PropertyLinkingGroup(reader.GetInt32(0), reader.GetInt32(1), reader.GetString(2));
                        aLinkGroup.Category.LinkingGroups.Add(aLinkGroup);
                    }
                }
            }



            //Populate CategoryProvide table
            CatID = 0;
            // Rows are sorted by CategoryID, so the category is looked up once per distinct ID.
            // Rows (5,1), (5,2), (7,1) look up category 5 once, give it two provide types, then
            // look up 7. This is the first AllCategories access after the tree is rebuilt, so it
            // builds the category cache from the complete tree.
            cmd.CommandText = @"SELECT CategoryID, CategoryProvideTypeID FROM CategoryProvide ORDER BY CategoryID;";
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        if (CatID != reader.GetInt32(0))
                        {
                            CatID = reader.GetInt32(0);
                            aCat = AllCategories.Where(c => c.ID == CatID).FirstOrDefault();

                        }
                        // The lambda reads column 1 of the current row, so the provide type is
                        // looked up again for each row.
                        aCat.ProvideTypes.Add(CategoryProvideTypes.Where(t => t.CategoryProvideTypeId == reader.GetInt32(1)).FirstOrDefault());
                    }
                }
            }

            //Populate CategoryPreOptimize table
            CatID = 0;
            // Uses the same grouping as the provide loop: each provider category is looked up
            // once, and every dependent category in its rows is appended to its
            // PreOptimizeDependents.
            cmd.CommandText = @"SELECT ProviderCategoryID, DependentCategoryID FROM CategoryPreOptimize ORDER BY ProviderCategoryID;";
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        if (CatID != reader.GetInt32(0))
                        {
                            CatID = reader.GetInt32(0);
                            aCat = AllCategories.Where(c => c.ID == CatID).FirstOrDefault();
                        }
                        aCat.PreOptimizeDependents.Add(AllCategories.Where(c => c.ID == reader.GetInt32(1)).FirstOrDefault());
                    }
                }
            }


            //Populate CategoryOptionType table
            CatID = 0;
            // do NOT keep table name qualifiers below, they will lead to not populating the category option type lists and cause ultimately this will fill in Optiontype to defaults instead of what's saved in the model file.
            cmd.CommandText = @"SELECT CategoryOptionTypeID, CategoryID, CategoryOptionTypeName, XmlName FROM main.CategoryOptionType ORDER BY CategoryID;";
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        // Rows arrive sorted by CategoryID, so consecutive option types of one
                        // category reuse the category already found.
                        if (CatID != reader.GetInt32(1))
                        {
                            CatID = reader.GetInt32(1);
                            aCat = AllCategories.Where(c => c.ID == CatID).FirstOrDefault();
                        }
                        anOptionType = new OptionType(reader.GetInt32(0), reader.GetString(2), reader.GetString(3), reader.GetInt32(1));
                        aCat.OptionTypes.Add(anOptionType);
                    }
                }
            }


            //Populate CategoryOptionTypePhysicalPropertyType table
            cmd.CommandText = @"SELECT PhysicalPropertyTypeID, IsEditable, ValueWhenNotEditable, CategoryOptionTypeID FROM CategoryOptionTypePhysicalPropertyType ORDER BY CategoryOptionTypeID;";
            using (SQLiteDataReader reader = cmd.ExecuteReader())
            {
                if (reader.HasRows)
                {
                    while (reader.Read())
                    {
                        if (OptTypeID != reader.GetInt32(3))
                        {
                            OptTypeID = reader.GetInt32(3);
                            anOptionType = AllOptionTypes.Where(t => t.OptionTypeId == OptTypeID).FirstOrDefault();
                        }
                        // The property type is searched only within the option type's own
                        // category. It is then added to the type list and to two dictionaries
                        // keyed by PropertyTypeId; Dictionary.Add throws if one option type lists
                        // the same property type twice.
                        aPhysicalPropertyType = anOptionType.Category.PhysicalPropertyTypes.Where(t => t.PropertyTypeId == reader.GetInt32(0)).FirstOrDefault();
                        anOptionType.PhysicalPropertyTypes.Add(aPhysicalPropertyType);
                        anOptionType.PhysicalPropertyTypeNonEditableValues.Add(aPhysicalPropertyType.PropertyTypeId, reader.GetString(2));
                        anOptionType.PhysicalPropertyTypeIsEditable.Add(aPhysicalPropertyType.PropertyTypeId, reader.GetBoolean(1));
                    }
                }
            }


            // Now get library options that we need for the project
            cmd.CommandText = @"ATTACH '" + DBManagement.LocalLibraryDBPath.Replace("'", "''") + "' AS LIBRARYDB";
            cmd.ExecuteNonQuery();

            // The try/finally makes sure LIBRARYDB is detached even when a load fails, so a later
            // ATTACH under the same alias does not collide with it.
            try
            {
                //Populate Option table
                cmd.CommandText = @"SELECT p.OptionGUID, p.CategoryID, p.CategoryOptionTypeID, p.OptionName, p.IsNewProjectDefault, p.IsRequiredByProject, p.IsUserDefined, CASE WHEN l.OptionGUID IS NOT NULL THEN 1 ELSE 0 END AS IsInLibrary, 1 AS IsInProject, p.DisplayOrder AS OptionOrder, p.RunInSimulationTests FROM main.Option p LEFT JOIN LIBRARYDB.Option l ON l.OptionGUID = p.OptionGUID;";
                using (SQLiteDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            aPackage = new Option(
                                    reader.GetGuid(0), 
                                    reader.GetBoolean(7), 
                                    reader.GetBoolean(8), 
                                    reader.GetBoolean(5), 
                                    reader.GetBoolean(6),
                                    reader.GetInt32(1),
                                    reader.GetInt32(2),
                                    reader.GetString(3), 
                                    reader.GetBoolean(4),
                                    reader.GetInt32(9),
                                    reader.GetBoolean(10),
                                    false
                                    );
                            aPackage.Category.Options.Add(aPackage);
                        }
                    }
                }



                // populate PerformanceLevel table
                cmd.CommandText = @"SELECT p.PerformanceLevelGUID, p.PerformanceLevelTypeID, p.OptionGUID, p.HowClose, p.FilterByPhysicalPropertyTypeID, p.PerformanceLevelDate, CASE WHEN l.PerformanceLevelGUID IS NOT NULL THEN 1 ELSE 0 END AS IsInLibrary, 1 AS IsInProject FROM main.PerformanceLevel p LEFT JOIN LIBRARYDB.PerformanceLevel l ON l.PerformanceLevelGUID = p.PerformanceLevelGUID;";
                using (SQLiteDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            Guid PerformanceLevelGUID = reader.GetGuid(0);
                            int PerformanceLevelTypeID = reader.GetInt32(1);
                            int? FilterByPhysicalPropertyTypeID = reader.IsDBNull(4) ? ((int?)null) : reader.GetInt32(4);
                            aPerfLevel = new PerformanceLevel(PerformanceLevelGUID, PerformanceLevelTypeID, FilterByPhysicalPropertyTypeID, reader.GetGuid(2), reader.GetString(3), reader.GetString(5), reader.GetBoolean(6), reader.GetBoolean(7), null);
                            aPerfLevel.Option.PerformanceLevels.Add(aPerfLevel);
                        }
                    }
                }


                //Populate PhysicalProperty table
                cmd.CommandText = @"SELECT pp.PhysicalPropertyGUID, pp.PhysicalPropertyValue, pp.PhysicalPropertyTypeID, pp.OptionGUID, CASE WHEN p.PhysicalPropertyGUID IS NOT NULL THEN 1 ELSE 0 END AS IsInLibrary, 1 AS IsInProject FROM main.PhysicalProperty pp JOIN main.PhysicalPropertyType ppt ON pp.PhysicalPropertyTypeID = ppt.PhysicalPropertyTypeID JOIN main.Option o ON o.OptionGUID = pp.OptionGUID LEFT JOIN LIBRARYDB.PhysicalProperty p ON p.PhysicalPropertyGUID = pp.PhysicalPropertyGUID;";
                using (SQLiteDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            aPhysicalProperty = new PhysicalProperty(reader.GetGuid(0), reader.GetString(1), reader.GetInt32(2), reader.GetGuid(3), reader.GetBoolean(4), reader.GetBoolean(5), null);
                            aPhysicalProperty.Option.Properties.Add(aPhysicalProperty);
                        }
                    }
                }


                //Populate Action table
                cmd.CommandText = @"SELECT ActionID, ActionTypeID, CategoryID, ActionName FROM main.Action";
                using (SQLiteDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            anAction = new Action(reader.GetInt32(0), reader.GetInt32(1), reader.GetInt32(2), reader.GetString(3));
                            anAction.Category.Actions.Add(anAction);
                        }
                    }
                }



                //Populate Measure table
                cmd.CommandText = @"SELECT m.MeasureGUID, m.CategoryID, CASE WHEN m.BeforeOptionGUID IS NULL THEN '" + Guid.Empty.ToString() + @"' ELSE m.BeforeOptionGUID END AS BeforeOptionGUID, CASE WHEN m.AfterOptionGUID IS NULL THEN '" + Guid.Empty.ToString() + @"' ELSE m.AfterOptionGUID END AS AfterOptionGUID, IFNULL(m.ActionID, 0) AS ActionID, CASE WHEN p.MeasureGUID IS NOT NULL THEN 1 ELSE 0 END AS IsInLibrary, 1 AS IsInProject FROM main.Measure m LEFT JOIN LIBRARYDB.Measure p ON p.MeasureGUID = m.MeasureGUID;";
                using (SQLiteDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            aMeasure = new Measure(reader.GetGuid(0), reader.GetBoolean(5), reader.GetBoolean(6), reader.GetInt32(1), reader.IsDBNull(2) ? Guid.Empty : reader.GetGuid(2), reader.IsDBNull(3) ? Guid.Empty : reader.GetGuid(3), reader.GetInt32(4));
                            aMeasure.Category.Measures.Add(aMeasure);
                        }
                    }
                }



                //Populate EconomicProperty table
                cmd.CommandText = @"SELECT CASE WHEN ep.ActionID IS NULL THEN 0 ELSE 1 END AS ActionFlag, ep.EconomicPropertyGUID, ep.EconomicPropertyTypeID, ep.EconomicPropertyValue, CASE WHEN p.EconomicPropertyGUID IS NOT NULL THEN 1 ELSE 0 END AS IsInLibrary, 1 AS IsInProject, ep.ActionID, IFNULL(ep.OptionGUID, ep.MeasureGUID) AS ID, CASE WHEN ep.OptionGUID IS NULL THEN 0 ELSE 1 END AS OptionFlag FROM main.EconomicProperty ep LEFT JOIN LIBRARYDB.EconomicProperty p ON p.EconomicPropertyGUID = ep.EconomicPropertyGUID ORDER BY ep.EconomicPropertyGUID;";
                using (SQLiteDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            // Action-owned rows skip the GUID check, so each of them creates its
                            // own object in the action's DefaultEcoProperties.
                            if (reader.GetBoolean(0))
                            {
                                aEconProp = new EconomicProperty(reader.GetGuid(1), reader.GetInt32(2), reader.GetFloat(3), reader.GetBoolean(4), reader.GetBoolean(5), reader.GetInt32(6), ParentPropertyType.Action);
                                aEconProp.Action.DefaultEcoProperties.Add(aEconProp);
                            }
                            else
                            {
                                if (reader.GetGuid(1) != TempEcoID)
                                {
                                    TempEcoID = reader.GetGuid(1);
                                    // Column 7 holds the OptionGUID, or the MeasureGUID when the
                                    // option is NULL. Column 8 decides which kind of parent, and
                                    // so which list, receives the property.
                                    aEconProp = new EconomicProperty(TempEcoID, reader.GetInt32(2), reader.GetFloat(3), reader.GetBoolean(4), reader.GetBoolean(5), reader.GetGuid(7), reader.GetBoolean(8) ? ParentPropertyType.Option : ParentPropertyType.Measure);
                                    if (aEconProp.ParentPropType == ParentPropertyType.Option)
                                    {
                                        aEconProp.Option.EconProperties.Add(aEconProp);
                                    }
                                    else if (aEconProp.ParentPropType == ParentPropertyType.Measure)
                                    {
                                        aEconProp.Measure.EconProperties.Add(aEconProp);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                // Detaching runs in the finally block, whether or not the loads above succeeded.
                cmd.CommandText = @"DETACH LIBRARYDB";
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Closes the working output connection, deletes the old working copy and copies the saved
        /// output database over it. SaveAs later copies the working copy back the other way.
        /// </summary>
        public static void LoadOutputData()
        {
            DBManagement.CloseOutputTempConnection();
            CommonMethods.FileDeleteIfExists(DBManagement.TempOutputTempDBPath);
            CommonMethods.FileCopy(DBManagement.TempOutputDBPath, DBManagement.TempOutputTempDBPath);
        }
        #endregion

        /// <summary>
        /// Adds library items that the project lacks, flagged IsInLibrary 1 and IsInProject 0.
        /// Those items are possible property values, options, physical properties, performance
        /// levels, measures and economic properties not owned by an action. It relies on
        /// LoadLibraryData having built the categories, property types and options these rows
        /// attach to. UnloadLibraryOnlyData removes the options and measures again.
        /// </summary>
        public static void LoadLibraryOnlyData()
        {
            Guid TempEcoID = Guid.Empty;
            int PropTypeID = 0;
            PhysicalPropertyType aPhysicalPropertyType = null;
            EconomicProperty aEconProp = null;
            PhysicalProperty aPhysicalProperty = null;
            PerformanceLevel aPerfLevel = null;
            Option aPackage = null;
            Measure aMeasure = null;

            SQLiteCommand cmd = null;
            
            cmd = DBManagement.ProjectDBCommand;
            cmd.Parameters.Clear();

            // Attach the library database
            cmd.CommandText = @"ATTACH '" + DBManagement.LocalLibraryDBPath.Replace("'", "''") + "' AS LIBRARYDB";
            cmd.ExecuteNonQuery();

            // Load in whatever is needed from the library database
            try
            {
                //Populate PhysicalPropertyType possible values
                cmd.CommandText = @"SELECT PhysicalPropertyTypeID, PossibleValue FROM LIBRARYDB.PhysicalPropertyTypePossibleValue ORDER BY PhysicalPropertyTypeID;";
                using (SQLiteDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            if (PropTypeID != reader.GetInt32(0))
                            {
                                PropTypeID = reader.GetInt32(0);
                                aPhysicalPropertyType = (from c in AllCategories
                                                         from p in c.PhysicalPropertyTypes
                                                         where p.PropertyTypeId == PropTypeID
                                                         select p).FirstOrDefault();
                                aPhysicalPropertyType.PossibleValues.Clear();
                            }
                            aPhysicalPropertyType.PossibleValues.Add(reader.GetString(1));
                        }
                    }
                }
                //Populate Option table
                cmd.CommandText = @"SELECT l.OptionGUID, l.CategoryID, l.CategoryOptionTypeID, l.OptionName, l.IsNewProjectDefault, l.IsRequiredByProject, l.IsUserDefined, 1 AS IsInLibrary, 0 AS IsInProject, l.DisplayOrder AS OptionOrder, l.RunInSimulationTests FROM LIBRARYDB.Option l LEFT JOIN main.Option p ON l.OptionGUID = p.OptionGUID WHERE p.OptionGUID IS NULL;";
                using (SQLiteDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {


                            aPackage = new Option(
                                    reader.GetGuid(0), 
                                    reader.GetBoolean(7), 
                                    reader.GetBoolean(8), 
                                    reader.GetBoolean(5), 
                                    reader.GetBoolean(6),
                                    reader.GetInt32(1), 
                                    reader.GetInt32(2), reader.GetString(3), reader.GetBoolean(4), reader.GetInt32(9), reader.GetBoolean(10), false);
                            aPackage.Category.Options.Add(aPackage);
                        }
                    }
                }


                //Populate PhysicalProperty table
                cmd.CommandText = @"SELECT pp.PhysicalPropertyGUID, pp.PhysicalPropertyValue, pp.PhysicalPropertyTypeID, pp.OptionGUID, 1 AS IsInLibrary, 0 AS IsInProject FROM LIBRARYDB.PhysicalProperty pp JOIN main.PhysicalPropertyType ppt ON pp.PhysicalPropertyTypeID = ppt.PhysicalPropertyTypeID JOIN LIBRARYDB.Option o ON o.OptionGUID = pp.OptionGUID LEFT JOIN main.PhysicalProperty l ON l.PhysicalPropertyGUID = pp.PhysicalPropertyGUID WHERE l.PhysicalPropertyGUID IS NULL ORDER BY ppt.DisplayOrder;";
                using (SQLiteDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            aPhysicalProperty = new PhysicalProperty(reader.GetGuid(0), reader.GetString(1), reader.GetInt32(2), reader.GetGuid(3), reader.GetBoolean(4), reader.GetBoolean(5), null);
                            aPhysicalProperty.Option.Properties.Add(aPhysicalProperty);
                        }
                    }
                }



                // populate PerformanceLevel table
                cmd.CommandText = @"SELECT p.PerformanceLevelGUID, p.PerformanceLevelTypeID, p.OptionGUID, p.HowClose, p.FilterByPhysicalPropertyTypeID, p.PerformanceLevelDate, 1 AS IsInLibrary, 0 AS IsInProject FROM LIBRARYDB.PerformanceLevel p LEFT JOIN main.PerformanceLevel l ON l.PerformanceLevelGUID = p.PerformanceLevelGUID WHERE l.PerformanceLevelGUID IS NULL;";
                using (SQLiteDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            Guid PerformanceLevelGUID = reader.GetGuid(0);
                            int PerformanceLevelTypeID = reader.GetInt32(1);
                            int? FilterByPhysicalPropertyTypeID = reader.IsDBNull(4) ? ((int?)null) : reader.GetInt32(4);
                            aPerfLevel = new PerformanceLevel(PerformanceLevelGUID, PerformanceLevelTypeID, FilterByPhysicalPropertyTypeID, reader.GetGuid(2), reader.GetString(3), reader.GetString(5), reader.GetBoolean(6), reader.GetBoolean(7), null);
                            aPerfLevel.Option.PerformanceLevels.Add(aPerfLevel);
                        }
                    }
                }


                //Populate Measure table
                cmd.CommandText = @"SELECT l.MeasureGUID, l.CategoryID, CASE WHEN l.BeforeOptionGUID IS NULL THEN '" + Guid.Empty.ToString() + @"' ELSE l.BeforeOptionGUID END AS BeforeOptionGUID, CASE WHEN l.AfterOptionGUID IS NULL THEN '" + Guid.Empty.ToString() + @"' ELSE l.AfterOptionGUID END AS AfterOptionGUID, IFNULL(l.ActionID, 0) AS ActionID, 1 AS IsInLibrary, 0 AS IsInProject FROM LIBRARYDB.Measure l LEFT JOIN main.Measure p ON p.MeasureGUID = l.MeasureGUID WHERE p.MeasureGUID IS NULL;";
                using (SQLiteDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            aMeasure = new Measure(reader.GetGuid(0), reader.GetBoolean(5), reader.GetBoolean(6), reader.GetInt32(1),
                                reader.IsDBNull(2) ? Guid.Empty : reader.GetGuid(2),
                                reader.IsDBNull(3) ? Guid.Empty : reader.GetGuid(3),
                                reader.GetInt32(4));

                            aMeasure.Category.Measures.Add(aMeasure);
                        }
                    }
                }



                //Populate EconomicProperty table
                cmd.CommandText = @"SELECT ep.EconomicPropertyGUID, ep.EconomicPropertyTypeID, ep.EconomicPropertyValue, 1 AS IsInLibrary, 0 AS IsInProject, IFNULL(ep.OptionGUID, ep.MeasureGUID) AS ID, CASE WHEN ep.OptionGUID IS NULL THEN 0 ELSE 1 END AS OptionFlag FROM LIBRARYDB.EconomicProperty ep LEFT JOIN main.EconomicProperty p ON p.EconomicPropertyGUID = ep.EconomicPropertyGUID WHERE ep.ActionID IS NULL AND p.EconomicPropertyGUID IS NULL ORDER BY ep.EconomicPropertyGUID;";
                using (SQLiteDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        while (reader.Read())
                        {
                            if (reader.GetGuid(0) != TempEcoID)
                            {
                                TempEcoID = reader.GetGuid(0);
                                aEconProp = new EconomicProperty(TempEcoID, reader.GetInt32(1), reader.GetFloat(2), reader.GetBoolean(3), reader.GetBoolean(4), reader.GetGuid(5), reader.GetBoolean(6) ? ParentPropertyType.Option : ParentPropertyType.Measure);
                                if (aEconProp.ParentPropType == ParentPropertyType.Option)
                                {
                                    aEconProp.Option.EconProperties.Add(aEconProp);
                                }
                                else if (aEconProp.ParentPropType == ParentPropertyType.Measure)
                                {
                                    aEconProp.Measure.EconProperties.Add(aEconProp);
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                // Detaching runs in the finally block so LIBRARYDB is released even after a failed
                // load.
                cmd.CommandText = @"DETACH LIBRARYDB";
                cmd.ExecuteNonQuery();
            }

        }

        /// <summary>
        /// Removes, from every category, the measures and options whose SaveToLibrary is true and
        /// SaveToProject false. Items the project keeps stay in place.
        /// </summary>
        public static void UnloadLibraryOnlyData()
        {
            // Remove those options that came from the library but were not selected for the project
            foreach (Group aGroup in Groups)
            {
                foreach (Category aCat in aGroup.Categories)
                {
                    // Iterating from the end keeps RemoveAt from shifting entries that have not
                    // been visited yet: removing index 3 of 5 leaves indexes 0–2 untouched for the
                    // next steps.
                    for (int measInd = aCat.Measures.Count - 1; measInd >= 0; measInd -= 1)
                    {
                        if (aCat.Measures[measInd].SaveToLibrary && !aCat.Measures[measInd].SaveToProject)
                        {
                            aCat.Measures.RemoveAt(measInd);
                        }
                    }
                    for (int optInd = aCat.Options.Count - 1; optInd >= 0; optInd -= 1)
                    {
                        if (aCat.Options[optInd].SaveToLibrary && !aCat.Options[optInd].SaveToProject)
                        {
                            aCat.Options.RemoveAt(optInd);
                        }
                    }
                }
            }
        }

        #region Save Project To File

        /// <summary>
        /// Deletes the BEoptCase rows of cases removed since the last save and empties that queue.
        /// It then stamps DBSettings with the running application's product version and has each
        /// remaining case save itself.
        /// </summary>
        public static void SaveProjectData()
        {
            SQLiteCommand tempProjectDBCommand = DBManagement.ProjectDBCommand;
            tempProjectDBCommand.Parameters.Clear();
            // One @ID parameter is reused for every delete, with only its value changed.
            tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@ID"));

            tempProjectDBCommand.CommandText = @"DELETE FROM BEoptCase WHERE CaseID = @ID;";
            foreach (var i in DeletedCases)
            {
                tempProjectDBCommand.Parameters[0].Value = i;
                tempProjectDBCommand.ExecuteNonQuery();
            }
            DeletedCases.Clear();

            // Update DBVersion
            tempProjectDBCommand.Parameters.Clear();
            // Application.ProductVersion is the version of the running executable.
            tempProjectDBCommand.Parameters.Add(new SQLiteParameter("@Version", Application.ProductVersion));
            tempProjectDBCommand.CommandText = @"UPDATE DBSettings SET DatabaseVersion = @Version;";
            tempProjectDBCommand.ExecuteNonQuery();

            foreach (BEoptCase aCase in Cases)
            {
                aCase.Save();
            }
        }
        #endregion
        public static void SaveAs(string dbFileName)
        {
            
            // Only the branch with a file name updates SaveFilename, stores the show-options flag
            // and saves project data. The vacuums and the output copy below run in both cases.
            if (!string.IsNullOrEmpty(dbFileName)) // Save has already been processed in Project object, so let's not reprocess it below.
            {
                SaveFilename = dbFileName;
                SQLiteCommand cmd = DBManagement.ProjectDBCommand;
                cmd.Parameters.Clear();

                // The boolean is passed as a parameter, so SQLite stores it as an integer.
                // LoadProjectData later compares that stored value with "1".
                cmd.Parameters.Add(new SQLiteParameter("@ShowNonMeasureOptions", ShowNonMeasureOptions));
                cmd.CommandText = @"UPDATE DBSettings SET ShowNonMeasureOptions = @ShowNonMeasureOptions;";
                cmd.ExecuteNonQuery();


                SaveProjectData();

            }



            // DeletedLargeOutputData is not reset here, so every SaveAs until the next
            // InitializeProject vacuums the output database again.
            if (DeletedLargeOutputData)
            {
                SQLiteCommand cmdOutput = DBManagement.OutputTempDBCommand;
                cmdOutput.Parameters.Clear();
                cmdOutput.CommandText = @"vacuum;";
                cmdOutput.ExecuteNonQuery();
            }

            // The project database is vacuumed only after a case deletion. DeletedCase also stays
            // set until the next InitializeProject.
            if (DeletedCase)
            {
                SQLiteCommand tempProjectDBCommand = DBManagement.ProjectDBCommand;
                tempProjectDBCommand.Parameters.Clear();
                tempProjectDBCommand.CommandText = @"vacuum;";
                tempProjectDBCommand.ExecuteNonQuery();
            }

            // The working output database is closed before the copy. Its contents then replace the
            // saved output database, the reverse of the copy made by LoadOutputData. Writing the
            // project file itself is left to ZipFiles.
            DBManagement.CloseOutputTempConnection();
            CommonMethods.FileDeleteIfExists(DBManagement.TempOutputDBPath);
            CommonMethods.FileCopy(DBManagement.TempOutputTempDBPath, DBManagement.TempOutputDBPath);
            // The dirty mark is cleared only when a file name was given.
            if (!string.IsNullOrEmpty(dbFileName)) // Save has already been processed in Project object, so let's not reprocess it below.
            {
                ApplicationInfo.IsProjectDirty = false;
            }
        }

    }
}
