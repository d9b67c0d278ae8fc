using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Windows.Forms;
using static MELTEBEX.BEopt.BEoptCommon.CommonEnums;

namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// Base for the analysis modes; the factory hands out one shared instance per mode, so per-run
    /// state kept in a subclass field is shared by every caller of that mode.
    /// </summary>
    public abstract class AnalysisMode
    {
        public enum TabImageListEnum
        {
            INPUT_OPT,
            INPUT_PARAMETRICS,
            INPUT_SIMS,
            OUTPUT_OPT,
            OUTPUT_PARAMETRICS,
            OUTPUT_SIMS,
        }

        public string Name; //This is mostly for debugging purposes
        public AnalysisModeEnum Index;
        public bool IsIterative;

        /// <summary>
        /// These labels head the reference-building lists built by the subclasses.
        /// </summary>
        public static string ExistingStr = "Existing (w/ Min Replace)";
        public static string FirstSelectedStr = "1st Selected Option";
        public static string UserDefinedStr = "User-Defined";

        public abstract RefBldg[] GetReferenceBuildings(BEoptCase.ApplicationTypeEnum ApplicationType, BEoptCase Case);

        public abstract string GetCaseImage(bool HasOutput, ImageList tabImageList);

        public abstract IList<OutputPoint> GetIterOutputPoints(int IterationNum, IList<OutputPoint> CurrentOutputPoints, BEoptCase aCase, IDictionary<Category, IList<Option>> PreOptimizeOptions, bool SkipSizingRuns, int LimitCount = int.MaxValue);

        public abstract IList<OutputPoint> DetermineIterOptimalPoints(BEoptCase aCase, int IterationNum, IList<OutputPoint> outputPts, EnumCostEnergyMetric Ymetric, EnumCostEnergyMetric Xmetric);

        public abstract bool CheckIfFinishedIterating(IList<OutputPoint> prevOptimalList, BEoptCase aCase);

        public abstract void SelectDefaultIterPoints(IList<OutputPoint> outputPts);

        public abstract IList<Option> DetermineBestOptionCombinationForPreOptimization(BEoptCase aCase, Category CategoryProvider, string inputDirName);

        /// <summary>
        /// This method returns the total that the progress bar should be (always greater than 0).
        /// If a sim is a failure or successful, the progress should be incremented.
        /// This should be the only method you need to change if calculating progress bar differently
        /// e.g., always succeeds or maybe based on a defined property
        /// </summary>
        /// <returns>Count</returns>
        public abstract int GetProgressBarTotal();
        public abstract int GetProgressBarCurrent(IList<Simulation> iterSims, IList<OutputPoint> outputPts);

        public abstract int GetCurrFileNum(int CurrIterNum, BEoptCase aCase);

        /// <summary>
        /// Implicitly, the Ref building refers exactly to the Design named "Reference"
        /// RefBldgIsNewOutputPoint is to workaround a strange bug and should eventually go away entirely.
        /// </summary>
        /// <param name="aCase"></param>
        /// <param name="allOutputPts"></param>
        /// <param name="newOutputPts"></param>
        /// <param name="opts"></param>
        /// <returns>True if we added a new point to outputPoints</returns>
        public static bool AddRefOutputPoint
            (BEoptCase aCase,
            IList<OutputPoint> allOutputPts, IList<OutputPoint> newOutputPts,
            bool SkipSizingRuns,
            IDictionary<string, Tuple<float?, float?, float?>> cachedSizingResults = null)
        {
            // Assumes the case always has a Reference design; a null here fails on the next line's
            // SelectedDesignOptions.
            BEoptDesign refBldg = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Reference);

            // Built first only to test for an equivalent point; it enters the lists only when no
            // equivalent already exists.
            OutputPoint candidateNewRefBldgPoint = new OutputPoint(aCase, refBldg.SelectedDesignOptions, aCase.ApplicationType,
                (int)aCase.Economics.AnalysisPd, allOutputPts, aCase.ReferenceBuilding.Name, true,
                refBldg, SkipSizingRuns, cachedSizingResults,
                aCase.GetDesign(BEoptDesign.DesignTypeEnum.Existing));
            // A match means the reference options were already simulated, so the old point is
            // reused instead of adding a duplicate.
            OutputPoint existingNewRefBldgPoint = candidateNewRefBldgPoint.GetEquivalentOutputPointInList(allOutputPts);
            if (existingNewRefBldgPoint != null)
            {
                // This isn't a new Output point so much as it is a new Ref Bldg
                existingNewRefBldgPoint.IsRefBldg = true;
                BEoptDesign start = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Start);
                // A start point with the same options is renamed so it shows under the reference
                // building's name.
                if (start != null && existingNewRefBldgPoint.Name == start.Name)
                {
                    // The existing point was what the reference building will become. Switch it to ref. bldg. now.
                    existingNewRefBldgPoint.Name = aCase.ReferenceBuilding.Name;
                }
                // Remove before Insert keeps the point from appearing twice when it was already in
                // newOutputPts, and leaves it at index 0.
                newOutputPts.Remove(existingNewRefBldgPoint);
                // Make sure the point is at the head of the point list:
                newOutputPts.Insert(0, existingNewRefBldgPoint);
                // The flag tells later code whether the reference point is new; it is reset on
                // every call so it never carries over from a previous run.
                aCase.RefBldgIsNewOutputPoint = false;
                return false;
            }
            else
            {
                // This is a totally new point
                newOutputPts.Insert(0, candidateNewRefBldgPoint);
                // Only a new point is added to allOutputPts; a reused one is already there.
                allOutputPts.Add(candidateNewRefBldgPoint);
                aCase.RefBldgIsNewOutputPoint = true;
                return true;
            }
        }
    }
}
