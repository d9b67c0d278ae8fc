// Parametric mode: every combination of the options selected in each category of the parametric design, simulated once with no iteration.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using static MELTEBEX.BEopt.BEoptCommon.CommonEnums;

namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// Like the design mode, one pass of simulations with no iteration; only the points differ.
    /// </summary>
    public class AnalysisModeParametric : AnalysisModeDesign
    {
        public AnalysisModeParametric(AnalysisModeEnum Index) : base(Index)
        {
            Name = "Parametric";
        }

        public override RefBldg[] GetReferenceBuildings(BEoptCase.ApplicationTypeEnum ApplicationType, BEoptCase Case)
        {
            if (ApplicationType == BEoptCase.ApplicationTypeEnum.newConstruction)
                return new RefBldg[] { new RefBldg(FirstSelectedStr, 0, RefBldgType.FirstSelectedOption), new RefBldg(UserDefinedStr, 1, RefBldgType.UserDefined) };
            return new RefBldg[] { new RefBldg(ExistingStr, 0, RefBldgType.Existing), new RefBldg(FirstSelectedStr, 1, RefBldgType.FirstSelectedOption), new RefBldg(UserDefinedStr, 2, RefBldgType.UserDefined) };
        }

        public override string GetCaseImage(bool hasOutput, ImageList tabImageList)
        {
            return tabImageList.Images.Keys[(int)(hasOutput ? TabImageListEnum.OUTPUT_PARAMETRICS : TabImageListEnum.INPUT_PARAMETRICS)];
        }

        /// <summary>
        /// One point per combination (at most LimitCount of them), then the reference point.
        /// </summary>
        public override IList<OutputPoint> GetIterOutputPoints(int IterationNum, IList<OutputPoint> CurrentOutputPoints, BEoptCase aCase, IDictionary<Category, IList<Option>> PreOptimizeOptions, bool SkipSizingRuns, int LimitCount = int.MaxValue)
        {
            if (IterationNum != 1) return null;
            var cachedSizingResults = new Dictionary<string, Tuple<float?, float?, float?>>();
            IList<OutputPoint> outputPoints = new List<OutputPoint>();
            IList<OutputPoint> totalOutputPts = CurrentOutputPoints.ToList();
            BEoptDesign design = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Parametric);
            BEoptDesign existingDesign = aCase.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit ? aCase.GetDesign(BEoptDesign.DesignTypeEnum.Existing) : null;

            IList<IList<DesignOption>> selected = BEoptProject.AllCategories.Select(c => design.SelectedDesignOptionsInCategory(c)).Where(s => s.Count > 0).ToList();
            int[] numValues = selected.Select(s => s.Count).ToArray();
            long count = numValues.Aggregate(1L, (product, n) => Math.Min(product * n, int.MaxValue));
            for (int i = 0; i < Math.Min(count, LimitCount); i++)
            {
                short[] combination = Combination(numValues, i, false);
                IList<DesignOption> options = combination.Select((optionNo, cat) => selected[cat][optionNo]).ToList();
                OutputPoint outputPoint = new OutputPoint(aCase, options, aCase.ApplicationType, (int)aCase.Economics.AnalysisPd, totalOutputPts,
                    "Pt " + (i + 1), false, design, SkipSizingRuns, cachedSizingResults, existingDesign, IterationNum, i + 1);
                outputPoints.Add(outputPoint);
                totalOutputPts.Add(outputPoint);
            }
            AddRefOutputPoint(aCase, totalOutputPts, outputPoints, SkipSizingRuns, cachedSizingResults);
            _iterNumSims = RunMgr.GetSimulationsFromOutputPoints(aCase, outputPoints).Count;
            return outputPoints;
        }

        /// <summary>
        /// Rows of option numbers (one column per category) covering every combination of numValues[i] options.
        /// </summary>
        public static short[,] CalculateAllCombinations(int[] numValues, bool firstVariesFastest)
        {
            int count = numValues.Aggregate(1, (product, n) => product * n);
            short[,] combinations = new short[count, numValues.Length];
            for (int i = 0; i < count; i++)
            {
                short[] combination = Combination(numValues, i, firstVariesFastest);
                for (int j = 0; j < numValues.Length; j++) combinations[i, j] = combination[j];
            }
            return combinations;
        }

        /// <summary>
        /// The index-th combination, counting like an odometer whose last (or first) wheel turns fastest.
        /// </summary>
        private static short[] Combination(int[] numValues, long index, bool firstVariesFastest)
        {
            short[] combination = new short[numValues.Length];
            for (int k = 0; k < numValues.Length; k++)
            {
                int j = firstVariesFastest ? k : numValues.Length - 1 - k;
                combination[j] = (short)(index % numValues[j]);
                index /= numValues[j];
            }
            return combination;
        }

        /// <summary>
        /// The reference point is selected and active; the user picks the points to compare from the cloud.
        /// </summary>
        public override void SelectDefaultIterPoints(IList<OutputPoint> outputPts)
        {
            OutputPoint.ClearActiveOutputPoint(outputPts);
            OutputPoint.ClearFirstAndSecondOutputPoints(outputPts);
            OutputPoint.ClearSelectedOutputPoints(outputPts);
            foreach (OutputPoint outputPt in outputPts.Where(p => p.IsRefBldg))
            {
                outputPt.IsSelected = true;
                outputPt.IsActive = true;
            }
        }
    }
}
