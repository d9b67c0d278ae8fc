/*
 * Runs batches of building simulations for one or more cases from the UI thread. Each Start method
 * checks the weather directory and resets the shared static state in Initialize, picks a scratch
 * input folder in CleanDirs, then gives generated XML files to the single SimMgr instance. Three
 * run kinds share this state: case iterations, timeseries or input-file generation, and
 * reference-building post-processing. Each Start method makes the first pass. When SimMgr reports
 * FINISHED, ProcessIteration calls the same run method again, which either starts the next step or
 * finalizes. Init must run first, because it creates the caches that Initialize clears.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using NLog;

using MELTEBEX.BEopt.SimMgrNS;
using MELTEBEX.BEopt.BEoptCommon;
using RunMgrState = MELTEBEX.BEopt.BEoptCommon.CommonEnums.RunMgrState;
using SimulationStatus = MELTEBEX.BEopt.BEoptCommon.CommonEnums.SimulationStatus;

namespace MELTEBEX.BEopt.ObjLibCS
{
    public static partial class RunMgr
    {
        #region Events
        /// <summary>
        /// RunMgrCaseChanging, RunMgrCaseChanged and RunMgrStateChanged are raised without a null
        /// check. Each therefore needs a subscriber before any run starts; raising an event with no
        /// subscriber throws a NullReferenceException.
        /// </summary>
        public static event RunMgrCaseChangingDelegate RunMgrCaseChanging;
        public static event RunMgrCaseChangedDelegate RunMgrCaseChanged;
        public static event RunMgrStateChangedDelegate RunMgrStateChanged;
        /// <summary>
        /// Receives the XML file name and a message. The stdout and stderr handlers check it for
        /// null, but ProcessSimOutput and ProcessOutputPoints raise it directly.
        /// </summary>
        public static event UpdateErrorWindowDelegate UpdateErrorWindow;
        public static event SimStateChangedDelegate SimStateChanged;
        #endregion

        #region Events
        /// <summary>
        /// UpdateProgressBar takes a numerator and a denominator. Post-processing passes (-1, -1)
        /// when it finishes, and raises it and UpdateProgressLabelString without a null check.
        /// </summary>
        public static event UpdateProgressBarDelegate UpdateProgressBar;
        public static event UpdateProgressLabelDelegate UpdateProgressLabel;
        public static event UpdateProgressLabelStringDelegate UpdateProgressLabelString;
        #endregion

        #region Events
        /// <summary>
        /// Carries the case whose output points were just updated, so a subscriber can repopulate
        /// its grid.
        /// </summary>
        public static event OutputDataChangedEventHandler OutputDataChanged;
        #endregion

        #region Properties
        /// <summary>
        /// After DoCaseIterRuns advances past the last case, _caseListIndex equals the list count,
        /// and the getter then returns the last case. For example, with 2 cases and an index of 2
        /// it returns _caseList[1]. This lets progress and finalizing code still read a case.
        /// </summary>
        public static BEoptCase CurrentCase
        {
            get
            {
                if (_caseListIndex >= _caseList.Count)
                    return _caseList[_caseListIndex - 1];
                else
                    return _caseList[_caseListIndex];
            }
        }

        private static RunMgrState _state = RunMgrState.Done;
        /// <summary>
        /// Every assignment raises RunMgrStateChanged with the new state and the autosave flag,
        /// even when the value has not changed.
        /// </summary>
        public static RunMgrState State { get {return _state; } set
        {
            _state = value;
            RunMgrStateChanged(_state, _userWantsToAutosave);
        }
        }

        /// <summary>
        /// Holds the second item returned by BEoptXML.ConstructXmlFilesForSimulations; it is
        /// replaced on every case iteration and on every timeseries run.
        /// </summary>
        public static IDictionary<string, string> DViewCSVsMap { get { return _dviewOutputCSVsMap; } set { _dviewOutputCSVsMap = value; } }

        /// <summary>
        /// Reports false until a run has created the SimMgr instance.
        /// </summary>
        public static bool Paused { get { if (_mgr == null) return false; else return _mgr.Paused; } }
        #endregion

        #region Methods
        /// <summary>
        /// Must be called before any Start method, because Initialize calls ClearEconPropCaches,
        /// which calls Clear on these two dictionaries. The stored form is also used to marshal
        /// SimMgr callbacks onto its thread.
        /// </summary>
        public static void Init(Form beoptMainForm)
        {
            _beoptMainForm = beoptMainForm;

            caseCachedSelectedEconomicPropertiesForOptions = new Dictionary<Tuple<Guid, EconomicType?, int?, int?>, IList<EconomicProperty>>(); //This is cleared in ClearEconPropCaches()
            caseCachedSelectedEconomicPropertiesForMeasures = new Dictionary<Tuple<Guid, int?, int?>, IList<EconomicProperty>>(); //This is cleared in ClearEconPropCaches()
        }
        /// <summary>
        /// Returns the scratch input directory, or an empty string when initialization fails
        /// because of a bad weather directory or a folder that could not be emptied. Only the first
        /// iteration starts here; ProcessIteration drives the rest. The UserWantsToAutosize flag is
        /// stored as _userWantsToAutosave and passed to the state and case-changing events.
        /// </summary>
        public static string StartCaseRuns(IList<BEoptCase> caseList, IList<int> caseTabNums, bool UserWantsToAutosize)
        {
            //Initializing
            if (!Initialize(caseList, caseTabNums, false, false, false, UserWantsToAutosize)) return string.Empty;

            //Run Case Iterations
            DoCaseIterRuns();

            return _inputDirName;
        }
        public static string StartGenerateFileRuns(BEoptCase aCase, int analysisYear, int currentCaseTabNum, IList<OutputPoint> outputPtList, bool CreateInputFilesOnly)
        {
            // Wraps the single case and tab in one-item lists so it can use the shared Initialize
            // path and the CurrentCase indexing.
            IList<BEoptCase> caseList = new List<BEoptCase> { aCase };
            IList<int> caseTabNums = new List<int> { currentCaseTabNum };

            //Initializing
            bool initResult;
            // Exactly one generation flag is set: input files only, or full timeseries output.
            // Either mode makes DoUpdateProgressBar count successful simulations and makes result
            // parsing, optimal-point search and screen updates return early.
            if (CreateInputFilesOnly)
                initResult = Initialize(caseList, caseTabNums, false, false, true, false);
            else
                initResult = Initialize(caseList, caseTabNums, true, false, false, false);
            if (!initResult) return string.Empty;

            //==Run specific - instantiation
            DoTimeseriesRuns(outputPtList, aCase, currentCaseTabNum, analysisYear, CreateInputFilesOnly);

            return _inputDirName;
        }
        /// <summary>
        /// Recomputes the case's output points against its reference building. If new reference
        /// simulations are needed they run asynchronously, and ProcessIteration later calls
        /// DoPostProcessingReference again to finish.
        /// </summary>
        public static void StartPostProcessingReference(BEoptCase aCase, int currentCaseTabNum)
        {
            List<BEoptCase> caseList = new List<BEoptCase>(); caseList.Add(aCase);
            IList<int> caseTabNums = new List<int> { currentCaseTabNum };

            //Initializing
            if (!Initialize(caseList, caseTabNums, false, true, false, false)) return;

            DoPostProcessingReference(aCase, currentCaseTabNum);
        }
        /// <summary>
        /// Requires a previous Start call, because _mgr is only created in Initialize.
        /// </summary>
        public static void TogglePause()
        {
            _mgr.TogglePause();
        }
        public static void Stop(bool PurgeOutput = true)
        {
            // aborting is set before SimMgr is stopped, so every event handler returns early and
            // no late callback touches results. PurgeOutput chooses between the Aborting and
            // UserStopping states; the caches are cleared in both cases.
            aborting = true;
            _mgr.Stop();
            if (PurgeOutput)
                State = RunMgrState.Aborting;
            else
                State = RunMgrState.UserStopping;
            ClearEconPropCaches();
            GC.Collect();
        }

        public static string GetElapsedTime()
        {
            // startTime is set when a case or run begins. Example: 1 day, 2 h, 3 min and 4 s
            // elapsed gives 01:02:03:04; under one day the day field is dropped, giving 02:03:04.
            TimeSpan ts = DateTime.Now.Subtract(Convert.ToDateTime(startTime));
            if (ts.Days > 0) return ts.ToString("dd':'hh':'mm':'ss");
            else return ts.ToString("hh':'mm':'ss");
        }
        /// <summary>
        /// Shows a warning and returns false when the folder is missing or contains no *.epw file.
        /// isRunningSims only changes the wording of the second warning.
        /// </summary>
        public static bool PromptUserIfEPWdirIsntValid(string weatherDir, bool isRunningSims)
        {
            if (!Directory.Exists(weatherDir))
            {
                MessageBox.Show("The specified weather directory does not exist.", "EPW Directory", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            if ((Directory.GetFiles(weatherDir, "*.epw")).Any() == false)
            {
                var epwWarning = "No EPW files were found in the weather directory.";
                if (isRunningSims)
                    epwWarning = "No EPW weather file is specified. Please specify a valid weather directory.";
                MessageBox.Show(epwWarning, "EPW Directory", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            return true;
        }
        #endregion

        #region Private Fields
        /// <summary>
        /// Created once by Initialize and kept for the life of the process. Handlers are attached
        /// only when it is created, so repeated runs do not subscribe them twice.
        /// </summary>
        private static SimMgr _mgr = null;

        private static IList<BEoptCase> _caseList;
        private static IList<int> _caseTabNums;

        private static Form _beoptMainForm;
        private static bool _userWantsToAutosave;

        /// <summary>
        /// _caseListIndex selects the case in both _caseList and _caseTabNums, and _caseIterNum
        /// counts iterations within that case starting at 1. _caseFinishedIterating is set by
        /// CheckIfFinishedIterating and tells DoCaseIterRuns to move on to the next case.
        /// </summary>
        private static int _caseListIndex = 0;
        private static int _caseIterNum = 0;
        private static bool _caseFinishedIterating = false;
        #endregion

        #region Private Methods
        /// <summary>
        /// Returns false without changing state if the weather directory is invalid. It also
        /// returns false, after the reset, if the scratch folder cannot be prepared. Counters,
        /// per-iteration lists and caches are reset because all run state is static and carries
        /// over between runs.
        /// </summary>
        private static bool Initialize(IList<BEoptCase> caseList, IList<int> caseTabNums,
            bool GeneratingTimeseriesOutput, bool PostProcessing, bool GeneratingInputFiles, bool UserWantsToAutosize)
        {
            if (!PromptUserIfEPWdirIsntValid(BEoptCommon.Properties.Settings.Default.EPWdir, true))
                return false;

            //Setting up object properties
            _caseList = caseList;
            _caseTabNums = caseTabNums;
            isGeneratingTimeseriesOutput = GeneratingTimeseriesOutput;
            isGeneratingInputFiles = GeneratingInputFiles;
            isPostProcessing = PostProcessing;

            //Setting class properties
            _caseListIndex = 0;
            _caseIterNum = 0;
            _caseFinishedIterating = false;
            _newCaseIterOutputPoints = null;
            _newCaseIterSimulations = null;
            ClearEconPropCaches();
            aborting = false;

            //Get an instance of the simulation manager - Note: There's only one instance of SimMgr, so don't need Using statements around it
            if (_mgr == null)
            {
                _mgr = SimMgr.Instance(StdOutEvent, StdErrEvent, RunStateChange);
                _mgr.SimMgrStateChangeEvent += new simMgrEventHandler(SimMgrStateChangeEventHandler);
                _mgr.SimStateChangeEvent += new simEventHandler(SimStateChangeEventHandler);
                _mgr.SimOutputReadEvent += new simOutputEventHandler(SimOutputReadEventHandler);
            }

            if (!CleanDirs()) return false;

            _userWantsToAutosave = UserWantsToAutosize;
            return true;
        }

        /// <summary>
        /// On a later run in the same process, the previously chosen folder is deleted and
        /// recreated, and the run is refused only if deletion failed and files remain. On the first
        /// run, the folder name depends on how many copies of this executable are running.
        /// </summary>
        private static bool CleanDirs()
        {
            //Delete and then create a folder that we will save to for this run
            _topInputDirName = ApplicationInfo.GetTempInputDir("");
            if (!String.IsNullOrEmpty(_inputDirName))
            {
                if (!CommonMethods.DirDeleteIfExists(_inputDirName))
                    if (Directory.GetFiles(_inputDirName).Count() > 0)
                    {
                        MessageBox.Show("Unable to delete the directory " + _inputDirName + ". Perhaps a file is in use? Aborting...", "BEopt", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return false;
                    }
                CommonMethods.MkDirIfNotExists(_inputDirName);
            }
            else
            {
                // Counts running processes named after the entry assembly. A count of one means no
                // other instance uses the TEMP folders, so they are removed and TEMP1 is used.
                if (Process.GetProcessesByName(Path.GetFileNameWithoutExtension(Assembly.GetEntryAssembly().Location)).Count<Process>() <= 1)
                {
                    if (!DeleteSubDirs(_topInputDirName, "TEMP")) return false;
                    _inputDirName = Path.Combine(_topInputDirName, "TEMP" + (0 + 1).ToString()); //set inputDir as upTo + 1
                }
                else
                {
                    // Another instance may own the existing folders, so a number above the highest
                    // TEMP folder is used. Example: TEMP1 and TEMP3 exist, so upTo becomes 3 and
                    // TEMP4 is chosen. A suffix that does not parse leaves dirExtNum at 0 and is
                    // ignored.
                    int upTo = 0;
                    if (!Directory.Exists(_topInputDirName)) CommonMethods.MkDirIfNotExists(_topInputDirName);

                    foreach (string dir in Directory.GetDirectories(_topInputDirName))
                    {
                        // Folder names are made relative by removing the top directory plus a
                        // backslash, so the match relies on Windows path separators.
                        if (dir.Replace(_topInputDirName + @"\","").StartsWith("TEMP"))
                        {
                            string extension = dir.Replace(_topInputDirName + @"\", "").Replace("TEMP","");
                            int dirExtNum = -1;
                            Int32.TryParse(extension, out dirExtNum); 
                            if (dirExtNum > upTo)
                                upTo = int.Parse(dir.Replace(_topInputDirName + @"\", "").Replace("TEMP",""));

                        }
                    }
                    _inputDirName = Path.Combine(_topInputDirName, "TEMP" + (upTo + 1).ToString()); //set inputDir as upTo + 1
                }
            }

            return true;
        }

        /// <summary>
        /// Deletes projdir1, projdir2 and so on in order, stopping at the first missing number, so
        /// with TEMP1, TEMP2 and TEMP4 present, TEMP4 is left in place. It warns the user and
        /// returns false when a folder cannot be deleted.
        /// </summary>
        private static bool DeleteSubDirs(string dirname, string projdir) //Delete similar-named (consecutive naming convention) If we will save to a particular folder
        {
            if (Directory.Exists(dirname))
            {
                for (int i = 1; Directory.Exists(Path.Combine(dirname, projdir + i.ToString())); i++)
                {
                    string dircheck = Path.Combine(dirname, projdir + i.ToString());
                    if (!CommonMethods.DirDeleteIfExists(dircheck))
                    {
                        MessageBox.Show("Unable to delete the directory " + dircheck + ". Perhaps a file is in use? Aborting...", "BEopt", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Returns true only when simulations were handed to SimMgr for this iteration. It returns
        /// false when the last case has finished, a retrofit sizing run failed, the run was aborted
        /// or the iteration produced no simulations. ProcessIteration uses a false result, together
        /// with an unfinished case, to loop straight into the next iteration.
        /// </summary>
        private static bool DoCaseIterRuns()
        {
            if (_caseFinishedIterating) //Case is finished iterating; finalize it
            {
                //Finalize previous case
                ProcessFinalize();
                RunMgrCaseChanging(_userWantsToAutosave);
                // The runtime is stored before the index moves, so it is recorded on the case that
                // just finished. DoEvents lets a pending Stop click set aborting before more work
                // starts.
                _caseList[_caseListIndex].SimulationRuntime = GetElapsedTime();
                Application.DoEvents(); if (aborting) return false;

                //Cancel if past end of list
                _caseListIndex++;
                // Moving to a new case sets the iteration to 1 directly, because the increment
                // branch is skipped. With 3 cases, reaching index 3 ends the whole run as Done.
                _caseIterNum = 1;
                if (_caseListIndex > (_caseList.Count - 1))
                {
                    State = RunMgrState.Done;
                    return false;
                }
                _caseFinishedIterating = false;
            }
            else
            {
                _caseIterNum++;
                GC.Collect();
            }

            //Setting Current Case and View
            int tabNum = _caseTabNums[_caseListIndex];
            // The input folder is emptied for every iteration unless the setting asks to keep
            // simulation files.
            if (!BEoptCommon.Properties.Settings.Default.PreserveSimulationFiles) CommonMethods.DirDeleteIfExists(_inputDirName);
            CommonMethods.MkDirIfNotExists(_inputDirName);

            //Run Pre-Opt for Special Materials
            var preOptDict = new Dictionary<Category, IList<Option>>(); //This will contain the discrete sets of dependendent options for each pre-optimized category
            // First-iteration setup runs once per case. It sets Running only for the first case,
            // shows the case's tab, restarts the timer and computes the pre-optimized option sets.
            // Later iterations receive an empty dictionary.
            if (_caseIterNum == 1)
            {
                if (_caseListIndex == 0) State = RunMgrState.Running;

                CurrentCase.HasOutput = true;

                RunMgrCaseChanged(tabNum);
                startTime = DateTime.Now;
                CurrentCase.IsDirty = true;

                //Get HVAC sizes: Either for outputting existing results; or if HVAC sizing is set to "fixed size" in GUI
                if (CurrentCase.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit &&
                   !GetExistingBuildingHVACCapacities(CurrentCase, CurrentCase.GetDesign(BEoptDesign.DesignTypeEnum.Existing)))
                {
                    // A retrofit case whose existing-building sizing run returns no capacities
                    // ends the whole run, not just this case.
                    State = RunMgrState.Done;
                    return false;
                }

                //Get PreOptimized Options
                foreach (Category cat in BEoptProject.AllCategories)
                    if (cat.PreOptimizeDependents.Count > 0)
                        preOptDict.Add(cat, CurrentCase.AnalysisMode.DetermineBestOptionCombinationForPreOptimization(CurrentCase, cat, _inputDirName));
            }
            if (aborting) return false;

            //Get outputPts for this iteration
            _newCaseIterOutputPoints = CurrentCase.AnalysisMode.GetIterOutputPoints(_caseIterNum, CurrentCase.OutputPoints, CurrentCase, preOptDict, false);

            //For current iteration, make IList of simulations for each outputpoint; remove all but one Sim for each unique set of features - to avoid double running (for now)
            _newCaseIterSimulations = GetSimulationsFromOutputPoints(CurrentCase, _newCaseIterOutputPoints);

            //Run the simulations
            int fileNum = CurrentCase.AnalysisMode.GetCurrFileNum(_caseIterNum, CurrentCase); //file num depends on analysis mode
            // Timeseries output is requested either by the generation mode or by the case's own
            // flag.
            bool calcTimeseriesOutput = isGeneratingTimeseriesOutput || CurrentCase.runMgrTimeseriesOutput;

            // Builds the XML inputs for this iteration's simulations in the scratch folder,
            // reusing caseCachedRenderings; the returned map replaces _dviewOutputCSVsMap.
            Tuple<IList<string>, IDictionary<string, string>> xmlData = BEoptXML.ConstructXmlFilesForSimulations(_newCaseIterSimulations, CurrentCase, _inputDirName, calcTimeseriesOutput, caseCachedRenderings, fileNum);
            IList<string> xmlFiles = xmlData.Item1;
            _dviewOutputCSVsMap = xmlData.Item2;
            if (aborting) return false;
            // SimMgr runs the files asynchronously. Results come back through the handlers
            // attached in Initialize, and its FINISHED status triggers ProcessIteration.
            _mgr.Start(xmlFiles, BEoptCommon.Properties.Settings.Default.NumberProcessors, false, calcTimeseriesOutput);
            if (_newCaseIterSimulations.Count > 0) return true;

            return false;
        }
        
        /// <summary>
        /// Is called twice for each post-processing request. The first call, at iteration 1,
        /// reloads and recomputes the points and may start reference simulations. The second call
        /// comes from ProcessIteration with null arguments after SimMgr finishes; it only finalizes
        /// and sets Done, so its arguments are not used.
        /// </summary>
        private static void DoPostProcessingReference(BEoptCase aCase, int currentCaseTabNum)
        {
            //Hydrate things, show form
            _caseIterNum++;
            if (_caseIterNum > 1)
            {
                ProcessFinalize();
                State = RunMgrState.Done;
                return;
            }

            //Recalculate PPs based upon new values
            UpdateProgressBar(0, 1);
            UpdateProgressLabelString("Re-calculating...");
            foreach (OutputPoint outputPt in aCase.OutputPoints)
            {
                outputPt.Hydrate();
                foreach (OutputPeriod outputPer in outputPt.OutputPeriods) outputPer.Hydrate();
            }
            foreach (Simulation sim in aCase.Simulations)
            { sim.Hydrate(); }
            foreach (Simulation sim in aCase.Simulations) //put back on second loop b/c set ref bldg designed might want sims
            {
                sim.Status = SimulationStatus.Successful; //Set sims to successful so we don't re-run
            }
            aCase.DeleteCaseDBOutputData();

            //Remove reference building or not
            if (aCase.RefBldgIsNewOutputPoint)
                aCase.OutputPoints.Remove(aCase.RefOutputPoint);
            else
                aCase.RefOutputPoint.IsRefBldg = false;

            //Initializing
            _newCaseIterOutputPoints = new List<OutputPoint>();
            _newCaseIterSimulations = new List<Simulation>();
            // The scratch folder is rebuilt before the retrofit sizing step, because
            // GetBuildingSizingResults writes its HVAC.xml there.
            CommonMethods.DirDeleteIfExists(_inputDirName);
            CommonMethods.MkDirIfNotExists(_inputDirName);

            BEoptDesign existingBldgDes = aCase.GetDesign(BEoptDesign.DesignTypeEnum.Existing);
            if (aCase.ApplicationType == BEoptCase.ApplicationTypeEnum.retrofit &&
               !GetExistingBuildingHVACCapacities(aCase, existingBldgDes))
                return;

            //Add Ref Points, and if points added, convert them to sims
            bool pointsAdded = AnalysisMode.AddRefOutputPoint(aCase, aCase.OutputPoints.ToList<OutputPoint>(), _newCaseIterOutputPoints, false);
            // AddRefOutputPoint fills _newCaseIterOutputPoints, and only those new points are
            // turned into simulations.
            if (pointsAdded)
                _newCaseIterSimulations = GetSimulationsFromOutputPoints(aCase, _newCaseIterOutputPoints);

            // Set to not be new and dirty...
            foreach (OutputPoint op in aCase.OutputPoints)
            {
                op.FlagAsNew(0);
                op.CostEnergyValue.FlagAsNew(0);
                foreach (EndUseValue euv in op.AllEndUseValues)
                    euv.FlagAsNew(0);
                foreach (OutputPointOption old in op.OutputPointOptions)
                    old.FlagAsNew(0);
                foreach (OptionsValue ov in op.OptionsValues)
                    ov.FlagAsNew(0);
                foreach (OutputPeriod pr in op.OutputPeriods)
                    pr.FlagAsNew(0);
                foreach (NominalCashFlowValue ncfv in op.NominalCashFlows)
                    ncfv.FlagAsNew(0);
            }
            foreach (Simulation sim in aCase.Simulations)
            {
                sim.FlagAsNew(0);
                foreach (SimulationCostMultiplier scm in sim.CostMultipliers)
                    scm.FlagAsNew(0);
                foreach (SimulationEndUse seu in sim.EndUses)
                    seu.FlagAsNew(0);
                foreach (SimulationUtilityBill sub in sim.UtilityBills)
                    sub.FlagAsNew(0);
            }

            //Run newly added/unsimulated output points
            if (_newCaseIterSimulations.Count > 0)
            {
                //Create list for grid, but don't include any of _newCaseIterOutputPoints. Will repopulate those in "ProcessIterOutputPoints". I.E. Order of outputPoints must match order of _newCaseIterSimulations
                foreach (OutputPoint outputPt in aCase.OutputPoints)
                    _newCaseIterOutputPoints.Add(outputPt);

                //Start sims
                RunMgrCaseChanged(currentCaseTabNum);
                startTime = DateTime.Now;
                State = RunMgrState.Running;
                IList<string> xmlFiles;
                {
                    // Reference runs never request timeseries output and always pass file number
                    // 1.
                    Tuple<IList<string>, IDictionary<string, string>> xmlData = BEoptXML.ConstructXmlFilesForSimulations(_newCaseIterSimulations, aCase, _inputDirName, false, caseCachedRenderings, 1);
                    xmlFiles = xmlData.Item1;
                    _mgr.Start(xmlFiles, BEoptCommon.Properties.Settings.Default.NumberProcessors, false, false);
                }
            }
            else
            {
                // No simulation is needed here, because every simulation of an added reference
                // point already has data. Only the first added point is appended before all points
                // are processed with the reference first.
                if (pointsAdded)
                    aCase.OutputPoints.Add(_newCaseIterOutputPoints[0]);

                ProcessOutputPoints(aCase, aCase.OutputPoints, true, false); //true-postPro, post-opt
            }
        }

        /// <summary>
        /// Follows the same two-call pattern as DoPostProcessingReference. The first call starts
        /// the runs. The second call comes from ProcessIteration with null arguments; it finalizes,
        /// raises RunMgrCaseChanging and sets Done unless aborting.
        /// </summary>
        private static void DoTimeseriesRuns(IList<OutputPoint> outputPts, BEoptCase aCase, int currentCaseTabNum, int analysisYear, bool CreateInputFilesOnly)
        {
            _caseIterNum++;
            if (_caseIterNum > 1)
            {
                ProcessFinalize();
                RunMgrCaseChanging(_userWantsToAutosave);
                Application.DoEvents(); if (aborting) return;
                State = RunMgrState.Done;
                return;
            }

            //Setting Current Case and View
            RunMgrCaseChanged(currentCaseTabNum);
            startTime = DateTime.Now;
            State = RunMgrState.Running;
            CommonMethods.DirDeleteIfExists(_inputDirName);
            CommonMethods.MkDirIfNotExists(_inputDirName);

            //Get pts, sims for this
            _newCaseIterOutputPoints = outputPts;
            // Passing analysisYear takes one simulation per output point for that year, instead of
            // the per-period simulations that lack data.
            _newCaseIterSimulations = GetSimulationsFromOutputPoints(aCase, _newCaseIterOutputPoints, analysisYear);

            //Do the runs
            if (aborting) return;
            // When only input files are wanted, CreateInputFilesOnly is passed on to SimMgr.Start
            // and timeseries output is turned off.
            bool calcTimeseriesOutput = isGeneratingTimeseriesOutput && !CreateInputFilesOnly;
            Tuple<IList<string>, IDictionary<string, string>> xmlData = BEoptXML.ConstructXmlFilesForSimulations(_newCaseIterSimulations, aCase, _inputDirName, calcTimeseriesOutput, caseCachedRenderings, 1);
            IList<string> xmlFiles = xmlData.Item1;
            _dviewOutputCSVsMap = xmlData.Item2;
            _mgr.Start(xmlFiles, BEoptCommon.Properties.Settings.Default.NumberProcessors, CreateInputFilesOnly, calcTimeseriesOutput);
        }

        /// <summary>
        /// Releases the memory held by the finished case. It clears the economic caches and
        /// renderings, then clears and dehydrates the case's simulations and points. It relies on
        /// CurrentCase still pointing at that case, which is why DoCaseIterRuns calls it before
        /// advancing _caseListIndex.
        /// </summary>
        private static void ProcessFinalize()
        {
            ClearEconPropCaches();
            foreach(Simulation s in CurrentCase.Simulations)
            {
                s.ClearCache();
                s.Dehydrate();
            }
            foreach (OutputPoint p in CurrentCase.OutputPoints)
            {
                p.DehydrateForCase();
            }
            GC.Collect();
        }
        #endregion
    }
}
