/*
 * Declares the enumerations shared across the projects, plus a parameterless void delegate. Where
 * two names are given for one value, the later name is an alias with the same number.
 */
namespace MELTEBEX.BEopt.BEoptCommon
{
    /// <summary>
    /// The enumerations shared by the parts. Where the parts use two names for one value, the
    /// second name is an alias of the first.
    /// </summary>
    public class CommonEnums
    {
        public enum EnumCostEnergyMetric
        {
            /// <summary>
            /// The numbers are explicit and have gaps (6, 9–16 and 24–26 are unused), so a value
            /// must be matched by number, not by position.
            /// </summary>
            SourceEnergySavingsPercent = 1, AnnualizedCosts = 2, SourceEnergySavingsAbs = 3, SiteEnergySavingsAbs = 4, SiteEnergySavingsPercent = 5,
            SourceEnergyUseAbs = 7, SiteEnergyUseAbs = 8, InternalRateOfReturn = 17, ModifiedInternalRateOfReturn = 18, NetPresentValue = 19, LifeCycleCost = 20,
            CO2SavingsAbs = 21, CO2SavingsPercent = 22, CO2UseAbs = 23, SimplePayback = 27, ModifiedPayback = 28, LevelizedCostOfEnergySource = 29,
            /// <summary>
            /// Each alias equals an earlier member: NPV is 19, Cost is 2, Energy and TEDI are both
            /// 1, and Loads is 7. Turning such a number back into a name may give either name.
            /// </summary>
            NPV = NetPresentValue, Cost = AnnualizedCosts, Energy = SourceEnergySavingsPercent, TEDI = SourceEnergySavingsPercent, Loads = SourceEnergyUseAbs
        }

        public enum SimulationStatus
        {
            idle, Waiting, INIT, Starting, SUBMITTING_JOB, STARTING_INSTANCES, RunningTranslation,
            Running, SIMULATING, RETRIEVING_RESULTS, SHUTTING_DOWN, POST_PROCESSED,
            /// <summary>
            /// Members without an explicit value are numbered in order from 0, so Successful is 12
            /// and failed is 13. Inserting a member earlier in the list shifts every later value
            /// and its aliases.
            /// </summary>
            Successful, failed, Success = Successful, Complete = Successful, FINISHED = Successful
        }

        public enum RunMgrState { Idle, Running, Paused, UserStopping, Cancelling, Stopped, Aborting = Cancelling, analysis_done_post_processing = Stopped, Done = Stopped }

        public enum EnumIncentiveType { Fixed, Percent, Capacity, Performance, Recurring, PerKWh, Percentage = Percent }

        public enum EnumIncentiveEntity { Federal, State, Utility, Local }

        public enum EnumIncentiveTierMinType { kW, MinPVEfficiency, MinPVCapacity = kW }

        public enum EnumToNextTier { Resume, Scale, Subtract }

        /// <summary>
        /// InitialCost is 0 and PresentValue is 1. OutputOptionsMetric.ProcessOutputPoint writes
        /// the initial cost for ID 0 and the present value for any other ID.
        /// </summary>
        public enum EnumOptionsMetric { InitialCost, PresentValue, IncrCapCost = InitialCost, TEDI = PresentValue, NPV = PresentValue }

        public enum DemandResponseSignalType { AvgDailyTemp, MaxDailyTemp, AvgDailyTDV, MaxDailyTDV }

        public enum DemandResponseDayType { Any, Weekday, Weekend }

        public enum ClickTypeEnum { Single, Double, DoubleClick = Double }
    }

    /// <summary>
    /// Match through InvalidFile are 0 to 3. The three aliases reuse those numbers and add no new
    /// results.
    /// </summary>
    public enum VersionComparisonEnum { Match, Upgradable, Incompatible, InvalidFile, isEqual = Match, isLess = Upgradable, NotCompatible = Incompatible }

    public enum SQLiteDataType { TEXT, INTEGER, REAL, BLOB }

    public enum ScheduleUnitsType { Generic, Temperature, OnOff, Battery, VSHPPowerRatio }

    public delegate void processExitDelegate();
}
