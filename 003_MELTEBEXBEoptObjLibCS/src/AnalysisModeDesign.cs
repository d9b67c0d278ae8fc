/*
 * Implements a single-pass design analysis mode with no optimization: each user design in the
 * case, plus the reference building, becomes one output point. GetIterOutputPoints builds those
 * points for iteration 1 and stores the number of simulations they need in _iterNumSims.
 * GetProgressBarTotal later reports that number, so GetIterOutputPoints must run first.
 * GetReferenceBuildings lists the reference building choices, and SelectDefaultIterPoints sets
 * which finished points are selected and active. The iteration hooks return fixed answers, so a
 * caller's loop ends after one pass.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using static MELTEBEX.BEopt.BEoptCommon.CommonEnums;
using System.Data.SQLite;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public class AnalysisModeDesign : AnalysisMode
    {
        /// <summary>
        /// Simulation count for the points built by the last GetIterOutputPoints call; it stays
        /// zero until that call has run.
        /// </summary>
        protected int _iterNumSims;

        public AnalysisModeDesign(AnalysisModeEnum Index)
        {
            Name = "Design";
            this.Index = Index;
            IsIterative = false;
        }

        /// <summary>
        /// Builds the reference choices with each ordinal equal to its array position. With two
        /// user designs, new construction gives designs at 0 and 1 and User-Defined at 2. Retrofit
        /// gives Existing at 0, designs at 1 and 2, and User-Defined at 3. A null case gives only
        /// the fixed entries.
        /// </summary>
        public override RefBldg[] GetReferenceBuildings(BEoptCase.ApplicationTypeEnum ApplicationType, BEoptCase Case)
        {
            RefBldg[] RefBldgs;

            // count the number of designations
            int numExtraDesigns = 0;
            if (Case != null)
            {
                foreach (BEoptDesign beoptDesign in Case.Designs)
                {
                    if (beoptDesign.DesignType == BEoptDesign.DesignTypeEnum.UserDesign)
                    {
                        ++numExtraDesigns;
                    }
                }
            }
            if (ApplicationType == BEoptCase.ApplicationTypeEnum.newcons)
            {
                RefBldgs = new RefBldg[1 + numExtraDesigns];
                if (Case != null)
                {
                    AddUserDesigns(0, Case, ref RefBldgs);
                }
                RefBldgs[numExtraDesigns] = new RefBldg(UserDefinedStr, numExtraDesigns, RefBldgType.UserDefined);
            }
            else // retrofit
            {
                RefBldgs = new RefBldg[2 + numExtraDesigns];
                RefBldgs[0] = new RefBldg(ExistingStr, 0, RefBldgType.Existing);
                if (Case != null)
                {
                    AddUserDesigns(1, Case, ref RefBldgs);
                }
                RefBldgs[numExtraDesigns + 1] = new RefBldg(UserDefinedStr, numExtraDesigns + 1, RefBldgType.UserDefined);
            }

            return RefBldgs;
        }


        /// <summary>
        /// Fills consecutive slots from startingDesignOrdinal with user designs in DisplayOrder, so
        /// the array must already have room for every user design the caller counted.
        /// </summary>
        private void AddUserDesigns(int startingDesignOrdinal, BEoptCase Case, ref RefBldg[] RefBldgs)
        {
            foreach (BEoptDesign beoptDesign in Case.Designs.OrderBy(beoptDesign => beoptDesign.DisplayOrder))
            {
                if (beoptDesign.DesignType == BEoptDesign.DesignTypeEnum.UserDesign)
                {
                    RefBldgs[startingDesignOrdinal] = new RefBldg(beoptDesign.Name, startingDesignOrdinal, RefBldgType.UserDesign); 
                    ++startingDesignOrdinal;
                }
            }
        }

        /// <summary>
        /// The number of simulations determined for the output points of the current run.
        /// </summary>
        /// <returns></returns>
        public override int GetProgressBarTotal() { return _iterNumSims; }

        /// <summary>
        /// Only simulations with Successful status are counted, so failed ones never move the bar
        /// forward.
        /// </summary>
        public override int GetProgressBarCurrent(IList<Simulation> IterSims, IList<OutputPoint> outputPts) 
        {
            int totalSuccessfulSims = 0;
            foreach (var sim in IterSims)
            {
                if (sim.Status == MELTEBEX.BEopt.BEoptCommon.CommonEnums.SimulationStatus.Successful) { ++totalSuccessfulSims; }
            }

            return totalSuccessfulSims; 
        }


        /// <summary>
        /// The enum value is used as a position in the image keys, so the image list must be filled
        /// in the enum's order.
        /// </summary>
        public override string GetCaseImage(bool hasOutput, ImageList tabImageList)
        {
            if (hasOutput) { return tabImageList.Images.Keys[(int)AnalysisMode.TabImageListEnum.OUTPUT_SIMS]; }
            else { return tabImageList.Images.Keys[(int)AnalysisMode.TabImageListEnum.INPUT_SIMS]; }
        }

        public override IList<OutputPoint> GetIterOutputPoints(int IterationNum, IList<OutputPoint> CurrentOutputPoints, BEoptCase aCase, IDictionary<Category, IList<Option>> PreOptimizeOptions, bool SkipSizingRuns, int LimitCount = int.MaxValue)
        {
            // This is a non-iterative mode. The caller probably shouldn't call GetIterOutputPoints at all, but if they do,
            // they must be expecting an empty set of output points.
            if (IterationNum != 1)
            {
                return null;
            }
            // One sizing cache is shared by every point built in this call, including the
            // reference point.
            IDictionary<string, Tuple<float?, float?, float?>> cachedSizingResults = new Dictionary<string, Tuple<float?, float?, float?>>();

            IList<OutputPoint> outputPoints = new List<OutputPoint>();
            // Working copy of the existing points. Each new point is added to it so later
            // constructions and AddRefOutputPoint see it, and the caller's list is left unchanged.
            IList<OutputPoint> totalOutputPts = CurrentOutputPoints.ToList();

            BEoptDesign existingDesign = null;
            // Only retrofit cases pass an existing design; new construction passes null.
            if (aCase.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit)
            {
                existingDesign = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Existing);
            }
            int designIdCounter = 0;
            foreach (BEoptDesign beoptDesign in aCase.Designs.OrderBy(d => d.DisplayOrder))
            {
                if (beoptDesign.DesignType == BEoptDesign.DesignTypeEnum.UserDesign)
                {
                    // Ids start at 1 and count only user designs, in display order.
                    ++designIdCounter;
                    OutputPoint outputPoint = new OutputPoint(
                        aCase, beoptDesign.SelectedDesignOptions, aCase.ApplicationType, (int)aCase.Economics.AnalysisPd, totalOutputPts,
                        beoptDesign.Name, false, beoptDesign, SkipSizingRuns, cachedSizingResults,
                        existingDesign, IterationNum, designIdCounter);
                    outputPoints.Add(outputPoint);
                    totalOutputPts.Add(outputPoint);
                }
            }

            // If the reference design matches a point already built, that point is reused and
            // moved to the head instead of being added twice.
            AddRefOutputPoint(aCase, totalOutputPts, outputPoints, SkipSizingRuns, cachedSizingResults);

            // Saved so GetProgressBarTotal can size the progress bar for this run.
            _iterNumSims = RunMgr.GetSimulationsFromOutputPoints(aCase, outputPoints).Count;

            return outputPoints;
        }

        public override IList<OutputPoint> DetermineIterOptimalPoints(BEoptCase aCase, int IterationNum, IList<OutputPoint> outputPts, EnumCostEnergyMetric Ymetric, EnumCostEnergyMetric Xmetric)
        {
            return null;
        }

        /// <summary>
        /// Always true, so any loop that checks this stops after the first iteration.
        /// </summary>
        public override bool CheckIfFinishedIterating(IList<OutputPoint> prevOptimalList, BEoptCase aCase)
        {
            return true;
        }

        public override IList<Option> DetermineBestOptionCombinationForPreOptimization(BEoptCase aCase, Category CategoryProvider, string inputDirName)
        {
            // Not an optimization mode, doesn't even use the concept.
            return new List<Option>();
        }

        /// <summary>
        /// For simple sim results, we select the first one as the primaryActive and the second one as the 
        /// HC secondary active; with more points, all are selected and the reference building is active
        /// </summary>
        /// <param name="outputPts"></param>
        public override void SelectDefaultIterPoints(IList<OutputPoint> outputPts)
        {
            // Flags are cleared first so that none from an earlier selection remain.
            OutputPoint.ClearActiveOutputPoint(outputPts);
            OutputPoint.ClearFirstAndSecondOutputPoints(outputPts);
            OutputPoint.ClearSelectedOutputPoints(outputPts);

            int count = outputPts.Count;
            switch (count)
            {
                case 1: //New Construction
                    outputPts[0].IsSelected = true;
                    break;
                case 2: //Retrofit
                    outputPts[0].IsSelected = true;
                    outputPts[1].IsSelected = true;
                    outputPts[0].IsFirstPoint = true;
                    outputPts[1].IsSecondPoint = true;
                    break;
                // An empty list also lands here and leaves everything cleared. With three or more
                // points, all are selected and only the reference building is active.
                default:
                    foreach (var outputPt in outputPts)
                    {
                        outputPt.IsSelected = true;

                        if (outputPt.IsRefBldg) { outputPt.IsActive = true; }
                        else { outputPt.IsActive = false; }
                    }
                    break;
            }
        }

        /// <summary>
        /// Design runs have a single iteration, so the file number is always 1.
        /// </summary>
        public override int GetCurrFileNum(int CurrIterNum, BEoptCase aCase) { return 1; }

    }
}
