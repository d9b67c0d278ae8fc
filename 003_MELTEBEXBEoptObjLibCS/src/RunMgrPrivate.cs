/*
 * Holds the shared static state of a run and the SimMgr callbacks that update it. Each handler
 * returns at once while aborting is set. Otherwise it uses Invoke to move its work onto the main
 * form's thread when called from another thread, or runs it directly. A simulation's status change
 * updates that simulation, processes its output points and refreshes the progress bar. The
 * manager's FINISHED status starts ProcessIteration for the next step.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using NLog;

using MELTEBEX.BEopt.SimMgrNS;
using MELTEBEX.BEopt.BEoptCommon;
using SimulationStatus = MELTEBEX.BEopt.BEoptCommon.CommonEnums.SimulationStatus;

namespace MELTEBEX.BEopt.ObjLibCS
{
    /// <summary>
    /// Static Class that manages running of simulations.
    /// </summary>
    public static partial class RunMgr
    {
        /// <summary>
        /// Rendering cache used when building XML. ClearEconPropCaches resets it to null, and
        /// BEoptXML.CreateXMLFromSimulation receives it by ref, so that call can replace it.
        /// </summary>
        private static IDictionary<string, ObjLibVB.bldgdesc> caseCachedRenderings;

        //Private members for internal use
        private static string _topInputDirName, _inputDirName;
        private static IDictionary<string, string> _dviewOutputCSVsMap;
        /// <summary>
        /// Mode flags set by Initialize. The timeseries and input-file modes skip result parsing,
        /// optimal-point search and screen updates.
        /// </summary>
        public static bool isGeneratingTimeseriesOutput = false;
        public static bool isPostProcessing = false;
        public static bool isGeneratingInputFiles = false;
        /// <summary>
        /// Set by Stop and cleared by Initialize; every SimMgr handler checks it first.
        /// </summary>
        public static bool aborting = false;
        public static DateTime startTime;

        private static IList<OutputPoint> _newCaseIterOutputPoints; //Made this private static rather than local to a "procRes" method
        private static IList<Simulation> _newCaseIterSimulations; //Hold the simulations for the current iteration simulations
        /// <summary>
        /// Both caches are created in Init and emptied whenever a run starts, a run is stopped or a
        /// case is finalized.
        /// </summary>
        public static IDictionary<Tuple<Guid, EconomicType?, int?, int?>, IList<EconomicProperty>> caseCachedSelectedEconomicPropertiesForOptions; //OptionId, EconType, LEDMultiplier, RegionId
        public static IDictionary<Tuple<Guid, int?, int?>, IList<EconomicProperty>> caseCachedSelectedEconomicPropertiesForMeasures; //MeasureId, ExtendedMeasureId, RegionId

        /// <summary>
        /// Sets the rendering cache to null but only empties the two dictionaries, so Init must
        /// have created them.
        /// </summary>
        private static void ClearEconPropCaches()
        {
            caseCachedRenderings = null;
            caseCachedSelectedEconomicPropertiesForOptions.Clear();
            caseCachedSelectedEconomicPropertiesForMeasures.Clear();
        }

        #region Event Delegates
        private delegate void SimOutputFileReadDelegate(string data, string outputFileName, string xmlFileName);
        private delegate void UpdateProgressDelegate();

        private delegate void processIterationDelegate();
        private delegate void processOutputPointsDelegate(string xmlFileName);
        private delegate void setSimStateDelegate(string xmlFileName, SimulationStatus status);
        #endregion

        #region Event Handler Methods
        /// <summary>
        /// Acts only on FINISHED. Control.Invoke blocks the SimMgr thread until ProcessIteration,
        /// which may start the next batch, has returned on the UI thread.
        /// </summary>
        static void SimMgrStateChangeEventHandler(object sender, MELTEBEX.BEopt.SimMgrNS.SimMgrStatusEventArgs e)
        {
            if (aborting) return;
            if (e.SimStatus == SimMgrStatusEventArgs.Status.FINISHED)
            {
                if (_beoptMainForm.InvokeRequired)
                    _beoptMainForm.Invoke((processIterationDelegate)ProcessIteration);
                else
                    ProcessIteration();
            }
        }
        /// <summary>
        /// Passed to SimMgr.Instance as the run-state callback; it does nothing.
        /// </summary>
        static void RunStateChange(MELTEBEX.BEopt.SimMgrNS.RunState state)
        {

        }
        static void SimStateChangeEventHandler(object sender, MELTEBEX.BEopt.SimMgrNS.SimStatusEventArgs e)
        {
            if (aborting) return;
            // SetSimState must run before DoUpdateProgressBar, because in timeseries and
            // input-file modes the bar counts simulations whose status is Successful. Output
            // points are processed only for successful simulations.
            bool bypassGUIUpdates = _beoptMainForm.InvokeRequired;
            if (bypassGUIUpdates)
            {
                if (SimStateChanged != null)
                    _beoptMainForm.Invoke(new SimStateChangedDelegate(SimStateChanged), e.FileName, e.SimStatus);
                _beoptMainForm.Invoke(new setSimStateDelegate(SetSimState), e.FileName, e.SimStatus);
                if (e.SimStatus == SimulationStatus.Successful)
                {
                    _beoptMainForm.Invoke(new processOutputPointsDelegate(ProcessIterOutputPoints), e.FileName);
                    _beoptMainForm.Invoke((UpdateProgressDelegate)DoUpdateProgressBar);
                }
            }
            else
            {
                if (SimStateChanged != null)
                    SimStateChanged(e.FileName, e.SimStatus);
                SetSimState(e.FileName, e.SimStatus);
                if (e.SimStatus == SimulationStatus.Successful)
                {
                    ProcessIterOutputPoints(e.FileName);
                    DoUpdateProgressBar();
                }
            }
        }
        static void SimOutputReadEventHandler(string data, string outputFileName, string xmlFileName)
        {
            if (aborting) return;
            if (_beoptMainForm.InvokeRequired)
                _beoptMainForm.Invoke(new SimOutputFileReadDelegate(ProcessSimOutput), data, outputFileName, xmlFileName);
            else
                ProcessSimOutput(data, outputFileName, xmlFileName);
        }
        /// <summary>
        /// Forwards only lines that begin with WARNING: or ERROR:. The text is compared in upper
        /// case, so Warning: also matches.
        /// </summary>
        static void StdOutEvent(string data, SimStatusEventArgs e)
        {
            if (aborting) return;
            if (data.ToUpper().StartsWith("WARNING:") || data.ToUpper().StartsWith("ERROR:"))
            {
                bool bypassGUIUpdates = _beoptMainForm.InvokeRequired;
                if (bypassGUIUpdates)
                {
                    if (UpdateErrorWindow != null)
                        _beoptMainForm.Invoke(new UpdateErrorWindowDelegate(UpdateErrorWindow), e.FileName, data);
                }
                else
                {
                    if (UpdateErrorWindow != null)
                        UpdateErrorWindow(e.FileName, data);
                }
            }
        }
        /// <summary>
        /// Unlike stdout, every non-empty stderr line is sent to the error window.
        /// </summary>
        static void StdErrEvent(string data, SimStatusEventArgs e)
        {
            if (aborting) return;
            if (!string.IsNullOrEmpty(data))
            {
                bool bypassGUIUpdates = _beoptMainForm.InvokeRequired;
                if (bypassGUIUpdates)
                {
                    if (UpdateErrorWindow != null)
                        _beoptMainForm.Invoke(new UpdateErrorWindowDelegate(UpdateErrorWindow), e.FileName, data);
                }
                else
                {
                    if (UpdateErrorWindow != null)
                        UpdateErrorWindow(e.FileName, data);
                }
            }
        }
        /// <summary>
        /// Normal runs take both numbers from the analysis mode. Timeseries and input-file runs
        /// report successful simulations over all simulations, so 3 of 8 done gives (3, 8). The
        /// iteration label is updated only for optimization runs outside post-processing.
        /// </summary>
        private static void DoUpdateProgressBar()
        {
            //Updating progress bar
            float numerator, denominator;
            if (!isGeneratingTimeseriesOutput && !isGeneratingInputFiles)
            {
                denominator = CurrentCase.AnalysisMode.GetProgressBarTotal();
                numerator = CurrentCase.AnalysisMode.GetProgressBarCurrent(_newCaseIterSimulations, CurrentCase.OutputPoints);

            }
            else //time series output
            {
                denominator = _newCaseIterSimulations.Count;
                numerator = 0f;
                foreach (Simulation sim in _newCaseIterSimulations)
                    if (sim.Status == SimulationStatus.Successful) numerator++;
            }
            if (UpdateProgressBar != null) UpdateProgressBar(numerator, denominator);

            //Update Progress Label
            if (!isPostProcessing)
            {
                if (CurrentCase.AnalysisMode.Index == AnalysisModeEnum.optimization && UpdateProgressLabel != null)
                    UpdateProgressLabel(_caseIterNum);
            }
        }
        #endregion
    }
}
