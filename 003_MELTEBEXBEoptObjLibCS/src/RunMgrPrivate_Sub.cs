/*
 * Handles results once SimMgr reports a batch finished, and pushes them to the output screen.
 * ProcessIteration runs on the UI thread and lets the analysis mode choose this iteration's
 * optimal points and decide whether the case is done. It then saves those points, refreshes the
 * screen and calls the matching run method for the next step. Results for each simulation arrive
 * earlier through ProcessIterOutputPoints, which passes the pending points to ProcessOutputPoints.
 * That method processes the reference building before the other points.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using NLog;

using MELTEBEX.BEopt.SimMgrNS;
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// Static Class that manages running of simulations.
    /// </summary>
    public static partial class RunMgr
    {
        //Private methods - Process results
        private static void ProcessIteration()
        {
            // In post-processing, FINISHED means the reference simulations are done, and the
            // second call to DoPostProcessingReference only finalizes.
            if (isPostProcessing)
            {
                DoPostProcessingReference(null, 0);
                return;
            }

            // Points still pending never received full results, and they are dropped before the
            // optimal points are chosen.
            FlushIncompleteOutputPoints();

            IList<OutputPoint> iterOptimalList = DetermineIterOptimalPoint();
            // Must run before DoCaseIterRuns, which reads _caseFinishedIterating to choose between
            // another iteration and the next case. When DoCaseIterRuns starts nothing and the case
            // is unfinished, ProcessIteration calls itself for the next iteration straight away.
            CheckIfFinishedIterating(iterOptimalList);

            if (iterOptimalList != null)
                foreach (OutputPoint op in iterOptimalList)
                    op.Save();

            if (CurrentCase.OptimalPoints != null)
                foreach (OutputPoint op in CurrentCase.OptimalPoints)
                    op.Save();

            //Update output screen with data
            UpdateOutputScreen(CurrentCase);

            //Do next iteration
            if (isGeneratingTimeseriesOutput || isGeneratingInputFiles)
                DoTimeseriesRuns(null, null, 0, 0, isGeneratingInputFiles);
            else
                if (!DoCaseIterRuns() && !_caseFinishedIterating) ProcessIteration(); //If continue w/out doing run, go to next run. Needed for Existing-design creation

            //End of procIter
        }
        private static void ProcessIterOutputPoints(string xmlFileName)
        {
            if (isGeneratingTimeseriesOutput || isGeneratingInputFiles) return;
            // Works on a copy because ProcessOutputPoint removes points from
            // _newCaseIterOutputPoints, and removing from a list while enumerating it would throw.
            List<OutputPoint> outputPointsSnapshot = _newCaseIterOutputPoints.ToList();
            ProcessOutputPoints(CurrentCase, outputPointsSnapshot, false, isPostProcessing, xmlFileName);
        }
        /// <summary>
        /// A point is processed only when HasFullSimResults is true, so calling this after each
        /// simulation picks up each point once all its simulations are done. Exceptions reach the
        /// error window only when an XML file name is given; otherwise they are dropped and the
        /// point is still saved.
        /// </summary>
        public static void ProcessOutputPoints(BEoptCase aCase, IList<OutputPoint> outputPts, bool forceProcessRefFirst = false, bool RefBldgChanged = false, string xmlFileName = "")
        {
            bool needUpdate = false;
            BEoptDesign existingBldgDes = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Existing);

            // Only the first reference point with full results is processed, and only when the
            // case has no reference point yet or the caller forces it.
            if (aCase.RefOutputPoint == null || forceProcessRefFirst)
                foreach (OutputPoint outputPt in outputPts)
                    if (outputPt.IsRefBldg && outputPt.HasFullSimResults())
                    {
                        needUpdate = true;
                        try
                        {
                            ProcessOutputPoint(aCase, outputPt, existingBldgDes, RefBldgChanged);
                        }
                        catch (Exception e)
                        {
                            if (xmlFileName != "")
                                UpdateErrorWindow(xmlFileName, e.Message);
                        }

                        if (outputPt.CaseID != aCase.ID) outputPt.Case = aCase;
                        outputPt.Save();

                        break;
                    }

            int count = 0;
            foreach (OutputPoint outputPt in outputPts)
            {
                count++;
                if (outputPt.HasFullSimResults() && aCase.RefOutputPoint != null && !outputPt.IsRefBldg) //because need ref bldg to be processed first
                {
                    needUpdate = true;
                    try
                    {
                        ProcessOutputPoint(aCase, outputPt, existingBldgDes, RefBldgChanged);
                    }
                    catch (Exception e)
                    {
                        if (xmlFileName != "")
                            UpdateErrorWindow(xmlFileName, e.Message);
                    }

                    if (outputPt.CaseID != aCase.ID) outputPt.Case = aCase;
                    outputPt.Save();

                    // count includes skipped points, so the bar moves by list position: the 3rd of
                    // 10 points gives (3, 10).
                    if (isPostProcessing)
                        UpdateProgressBar(count, outputPts.Count);
                    else
                        _beoptMainForm.Refresh();
                }
            }

            if (needUpdate)
            {
                aCase.OutputPoints = aCase.OutputPoints.OrderBy(op => op.IterationNumber).ThenBy(op => op.PointNumber).ToList<OutputPoint>();
                UpdateOutputScreen(aCase);
            }

            if (isPostProcessing)
            {
                // Passing (-1, -1) and an empty label ends the post-processing progress display.
                UpdateProgressBar(-1, -1);
                UpdateProgressLabelString("");
            }

            //End of outputPt processing
        }
        /// <summary>
        /// Computes the point's metrics, moves it from the pending list into the case, orders its
        /// end-use values by output order, and lowers each simulation's pending-reference count
        /// without going below zero.
        /// </summary>
        private static void ProcessOutputPoint(BEoptCase aCase, OutputPoint outputPt, BEoptDesign existingDesign, bool RefBldgChanged = false)
        {
            outputPt.SkipLoadingFromDB = true;
            outputPt.ProcessAllMetrics(aCase, BEoptProject.EndUses, existingDesign, RefBldgChanged);

            //Add Outpt to Case's list, and remove from _newCaseIterOutputPoints
            if ((!aCase.OutputPoints.Contains(outputPt)))
                aCase.OutputPoints.Add(outputPt);

            if (_newCaseIterOutputPoints != null)
                if (_newCaseIterOutputPoints.Contains(outputPt))
                    _newCaseIterOutputPoints.Remove(outputPt);

            outputPt.AllEndUseValues = outputPt.AllEndUseValues.OrderBy(euv => euv.EndUse.OutputOrderNum).ToList();

            // Update failed simulations referenced by this outputPt
            foreach (Simulation sim in outputPt.Simulations)
                if (sim.NumOutputPointRefsPending > 0)
                    sim.NumOutputPointRefsPending -= 1;

            outputPt.SkipLoadingFromDB = false;
        }

        private static void FlushIncompleteOutputPoints()
        {
            _newCaseIterOutputPoints.Clear();
        }

        /// <summary>
        /// Returns null in timeseries and input-file modes; CheckIfFinishedIterating and
        /// ProcessIteration both handle that.
        /// </summary>
        private static IList<OutputPoint> DetermineIterOptimalPoint()
        {
            if (isGeneratingTimeseriesOutput || isGeneratingInputFiles) return null;

            //Add to _allIterationDesigns, Find Min in it, and set flags
            return CurrentCase.AnalysisMode.DetermineIterOptimalPoints(CurrentCase, _caseIterNum, CurrentCase.OutputPoints, CurrentCase.OptimizationYmetric, CurrentCase.OptimizationXmetric);
        }

        private static void CheckIfFinishedIterating(IList<OutputPoint> prevOptimalList)
        {
            if (isGeneratingTimeseriesOutput || isGeneratingInputFiles) return;

            _caseFinishedIterating = CurrentCase.AnalysisMode.CheckIfFinishedIterating(prevOptimalList, CurrentCase);
        }

        //Private methods - results updating
        private static void UpdateOutputScreen(BEoptCase aCase)
        {
            if (isGeneratingTimeseriesOutput || isGeneratingInputFiles) return;

            //Select initial set of outputs if exists; if not, use results of latest run
            aCase.AnalysisMode.SelectDefaultIterPoints(aCase.OutputPoints);

            // Points that are not selected, auto-selected, first or second release their selection
            // data, and every point then gets DehydratePermanently.
            foreach (OutputPoint outputPt in aCase.OutputPoints)
            {
                if (!outputPt.IsSelected && !outputPt.IsAutoSelected && !outputPt.IsSecondPoint && !outputPt.IsFirstPoint) //don't deload base-retrofit pts (the pts selected by default to be shown) since they're highlighted in grid
                    outputPt.DehydrateForSelection();

                outputPt.DehydratePermanently();
            }
            
            // Event to populate data grid with this new data
            if(OutputDataChanged != null)
                OutputDataChanged(aCase);
        }
    }
}
