using System;
using System.Collections.Generic;
using System.Linq;
using NLog;
using System.IO;
using System.Diagnostics;
using System.Threading;

using MELTEBEX.BEopt.BEoptCommon;
using SimulationStatus = MELTEBEX.BEopt.BEoptCommon.CommonEnums.SimulationStatus;

namespace MELTEBEX.BEopt.SimMgrNS
{
    public class CSESim: Sim
    {
        #region Static
        private static Logger cseSimLogger = LogManager.GetCurrentClassLogger();

        private static object bldgFileNamesLock = new object();

        private static object procLock = new object();

        public static string RequiredVersion = string.Empty;

        #region Simulation related
        private static string ExeSubDir = "Executable";

        private static string DataSubDir = "Data";

        private static string ProjectsSubDir = "Projects";
        #endregion

        public static bool isValidVersion(string simDir)
        {
            try
            {
                #region File existence check.
                // The version is judged only by whether CBECC-Res13.exe is present in the
                // directory.
                if (File.Exists(simDir + "\\CBECC-Res13.exe"))
                    return true;
                #endregion

                return false;
            }
            catch (Exception ex)
            {
                cseSimLogger.ErrorException(ex.Message, ex);
                throw ex;
            }
        }

        #endregion

        private string _logmsg = string.Empty;

        private string CSEoutputDirName
        {
            // Folder the engine writes under Projects for each case: the abbreviated building name
            // followed by " - comp".
            get { return bldgdescName_abbrev + " - comp"; }
        }

        private string CSEoutputFilePrefix
        {
            get { return " - user"; }
        }

        public CSESim() : base()
        { 
        }

        /// <summary>
        /// Stops the running preprocessing and simulation processes, if any.
        /// </summary>
        public override bool Stop()
        {
            try
            {
                // Only a runner that has started and whose process has not yet exited is killed.
                // Both the preprocessing runner and the engine runner are checked.
                if (sr != null && sr.IsRunning && !sr.TheProcessHasExited)
                    Sim.killProcess(sr.TheProcessID);

                if (simRunner != null && simRunner.IsRunning && !simRunner.TheProcessHasExited)
                    Sim.killProcess(simRunner.TheProcessID);

                return true;
            }
            catch (Exception ex)
            {
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// Tedious method here to copy all the necessary CSE files to the
        /// simulation working directory.
        /// </summary>
        /// <returns></returns>
        public override bool CopySimFiles()
        {
            try
            {
                string thePath = Path.Combine(_binDir, ExeSubDir);

                CommonMethods.DirectoryCopy(sim.ExePath, thePath, true, 5, 1000, cseSimLogger);

                #region Weather file handling
                // The weather file is taken from the first remaining building description only;
                // with none left, no weather file is handled.
                string firstBldgdescName = null;
                lock (bldgFileNamesLock)
                {
                    if (bldgdescFileNames.Count > 0)
                        firstBldgdescName = bldgdescFileNames[0];
                }
                string weatherFileName = firstBldgdescName == null ? string.Empty : getWeatherFileName(firstBldgdescName);

                // For the artificial test weather, its CSW is copied over the engine's
                // CTZ01S13.CSW so that the engine reads it in place of that file.
                if (weatherFileName == "ArtificialWeatherTesting.epw")
                {
                    string from_path =
                        Path.Combine(ApplicationInfo.StartupPath,
                        BEoptCommon.Properties.Settings.Default.WeatherDirectory,
                        "ArtificialWeatherTesting.csw");

                    string to_path = Path.Combine(thePath, "CSE", "CTZ01S13.CSW");

                    CommonMethods.FileDeleteIfExists(to_path, null, 5, 1000, cseSimLogger);

                    CommonMethods.FileCopy(from_path, to_path, false, null, 5, 1000, cseSimLogger);
                }
 
                #endregion

                string[] iniTxt = File.ReadAllLines(Path.Combine(thePath, "CBECC-Res13.ini"));
                string knDta = string.Empty;

                //### Find the "K number" from the ini file
                foreach (string s in iniTxt)
                {
                    // The first DataPath= entry in the ini names the data directory copied into
                    // the working directory. Without it the run cannot go on.
                    if (s.StartsWith("DataPath="))
                    {
                        knDta = s.Replace("DataPath=", "");
                        break;
                    }
                }

                if (string.IsNullOrEmpty(knDta))
                    throw new Exception("Cannot find CBECC DataPath.");


                string knDataDir = Path.Combine(_binDir, DataSubDir);

                CommonMethods.DirectoryCopy(knDta, knDataDir, true, 5, 1000, cseSimLogger);
                
                string prDir = Path.Combine(_binDir, ProjectsSubDir);
                CommonMethods.MkDirIfNotExists(prDir, 5, 1000, cseSimLogger);

                return true;
            }
            catch (Exception ex)
            {
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
        }

        public override IList<string> GetHourlyOutputFilenames()
        {
            try
            {
                IList<string> theList = new List<string>();
                theList.Add(
                    Path.Combine(_binDir, ProjectsSubDir,
                    CSEoutputDirName,
                    bldgdescName_abbrev + CSEoutputFilePrefix + sim.FileExts[(int)FileExt.FileExtOutput]));

                return theList;
            }
            catch (Exception ex)
            {
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// The intent of this routine is to return error messages
        /// produced by CSE during a simulation. This is currently
        /// done by searching for the string 'Error' in one of the
        /// CSE output files. The message is the remainder of the
        /// current line beginning at the instance of the 'Error'
        /// string. Other errors are possibly covered by other 
        /// conditions in the Sim class and ScriptRunner class.
        /// </summary>
        /// <returns>Error messages as string.</returns>
        private string GetSimulationErrorMessages(string error_file)
        {
            try
            {
                if (!File.Exists(error_file))
                    return string.Empty;

                string[] fileContents = File.ReadAllLines(error_file);

                foreach (string s in fileContents)
                {
                    if (s.ToLower().Contains("error"))
                    {
                        // When " - " is absent, IndexOf returns -1 and the substring starts at
                        // index 2. Only the first matching line is returned.
                        return s.Substring(s.IndexOf(" - ") + " - ".Length).Trim();
                    }
                }

                return string.Empty;
            }
            catch (Exception ex)
            {
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// The method responsible for running CSE simulations. Methods from parent
        /// classes are called as needed for preprcessing, postprocessing, preservation
        /// of files, and cleanup.
        /// </summary>
        public override void RunSim()
        {
            sr = new ScriptRunner();

            // A second runner that does the actual CSE simulation.
            simRunner = new ScriptRunner();

            #region Copied Sim Dir Setup
            try
            {
                #region Check CSE version
                /// Additional validation of simDir configuration
                if (!isValidVersion(sim.ExePath))
                {
                    string notice = string.Empty;

                    if(!string.IsNullOrEmpty(RequiredVersion))
                        notice = "BEopt requires CSE version " + RequiredVersion + ". ";

                    notice += "The specified CSE directory does not appear to be valid and may result in errors.";

                    log("SimMgrLogger", LogLevel.Warn, notice);
                }
                #endregion

                // Each thread works in its own job directory under the projects directory, so
                // parallel runs do not share files.
                _binDir = simProjsDirectory + "\\" + simJobDirectory + "\\";

                // The engine copy is named after the job directory, making every thread's process
                // distinct, for example cbecc3.exe.
                simEngineExeProcName = "cbecc" + simJobDirectory + ".exe";
                CopySimFiles();
            }
            catch (Exception e)
            {
                FatalBEoptException bee2 = new FatalBEoptException("Fatal exception processing  Thread dir: " + simJobDirectory, e);
                throw bee2;
            }
            #endregion

            // 2. iterate over list of bldgdesc files
            // Two seperate runners for the various phases of the simulation
            // Processing
            do
            {
                try
                {
                    #region CSE Simulation...

                    // Any dying cleanup necessary in this loop - closing streams, etc, should be
                    // implemented with exception handling and not here.

                    // Check for the need to pause. 
                    PauseAsNecessary();

                    // Check for termination request.
                    if (Sim.dying)
                        return;

                    // check the number of files remaining - will break loop if none left
                    // This is the ONLY place bldgdescFileNames is updated!

                    // Instantiation sets case name to ""
                    bldgdescName = "";
                    // status is initialized when bldgdescName is created and 
                    // reset when the job is complete.
                    bool lockTaken = false;
                    try
                    {
                        // note that this works together with the thread_fix method. More thva one thread
                        // seems to be able to kill a process and the wrong thread would
                        // abort the method below after the lock. This step ensures that
                        // the sequence is respected and that the original thread is
                        // attached to the remove building file step.
                        Monitor.Enter(bldgFileNamesLock, ref lockTaken);
                        // Taking a name and removing it inside one lock keeps two threads from
                        // ever claiming the same file.
                        if (bldgdescFileNames.Count > 0)
                        {
                            bldgdescName = bldgdescFileNames[0];

                            bldgdescFileNames.RemoveAt(0);
                        }
                        else { continue; }
                    }
                    finally
                    {
                        // Ensure that the lock is released.
                        if (lockTaken) Monitor.Exit(bldgFileNamesLock);
                    }

                    // The last four characters are dropped as the extension, so a name shorter
                    // than four characters throws here.
                    bldgdescName_abbrev = Path.GetFileName(bldgdescName)
                        .Remove(Path.GetFileName(bldgdescName).Length - 4);

                    SimStatusEventArgs ssea;

                    #region Send out the simulation and building file name...
                    ssea = new SimStatusEventArgs(Path.GetFileName(bldgdescName), SimulationStatus.INIT,
                        simType.ToString(),
                        simJobDirectory, null);

                    if (stateEventHandler != null)
                        stateEventHandler(this, ssea);
                    #endregion

                    // Set the delegate sim error handler
                    sr.ExitDelegate = onProcessExit;

                    #region Clean up
                    if (!Cleanup())
                        throw new FatalBEoptException("Error in Cleanup(). Bailing from this thread.");
                    #endregion

                    #region Preprocess to produce IN file
                    simEngineInputFile = Path.GetFileName(bldgdescName);

                    // so that name changes for each sim.
                    simEngineInputFile = simEngineInputFile.Remove(simEngineInputFile.Length - 4) + sim.FileExts[(int)FileExt.FileExtInput];
                    simEngineInputFile = Path.Combine(_binDir, ProjectsSubDir, simEngineInputFile);

                    if (Sim.dying || !PreProcess(bldgdescName, simEngineInputFile) || !File.Exists(simEngineInputFile))
                    {
                        if (Sim.dying)
                            return;

                        _logmsg = "Failure in preProcess(): " + bldgdescName;
                        log("SimMgrLogger", LogLevel.Error, _logmsg);
                        continue;
                    }
                    #endregion

                    // Set up command to run sim
                    string simEngineProcPath = Path.Combine(_binDir, ProjectsSubDir, simEngineExeProcName);
                    string thisExeDir = Path.GetDirectoryName(Process.GetCurrentProcess().MainModule.FileName); //this should be bin\Debug or bin\Release
                    string simEngineProcSrcPath = Path.Combine(thisExeDir, sim.ExeFile);
                    // The engine is copied only when it is missing, so it is not overwritten while
                    // an earlier run may still hold it.
                    if (!File.Exists(simEngineProcPath))
                    {
                        // (re) Copy the exe for each iteration to get around the file copy access issue
                        CommonMethods.FileCopy(simEngineProcSrcPath, simEngineProcPath, false, null, 5, 1000, cseSimLogger);
                    }

                    #region 8.30.2013 - Saving simulation information.
                    // Without summary output, the input file and the LCD-extension file beside it
                    // are kept in the output data directory.
                    if (!summaryOutput)
                    {
                        CommonMethods.FileCopy(simEngineInputFile,
                            outputDataDirectory + "\\" + Path.GetFileName(simEngineInputFile),
                            false, null, 5, 1000, cseSimLogger);

                        string ex_in_idf = simEngineInputFile.Replace(
                            sim.FileExts[(int)FileExt.FileExtInput],
                            sim.FileExts[(int)FileExt.FileExtInput2]);

                        CommonMethods.FileCopy(ex_in_idf,
                            outputDataDirectory + "\\" + Path.GetFileName(ex_in_idf),
                            false, null, 5, 1000, cseSimLogger);
                    }
                    #endregion

                    // In input-only mode the engine is never run and no results are processed.
                    if (createInputFilesOnly)
                        continue;

                    #region Alter the engine runner for the compute nodes...
                    simRunner.StdOutHandlers.Clear();

                    simRunner.ErrOutHandlers.Clear();
                    simRunner.ErrOutHandlers.Add(multiErrOutEvent);

                    simRunner.ExitDelegate = onSimProcessExit;
                    #endregion

                    // The run goes through cmd /C from the Projects directory, passing the
                    // abbreviated case name that was used to build the input file name.
                    string args =
                        "/C " + simEngineExeProcName
                        + " \"" + bldgdescName_abbrev + "\" /P /N";

                    #region Send out the simulation and building file name...
                    ssea = new SimStatusEventArgs(Path.GetFileName(bldgdescName), SimulationStatus.SIMULATING,
                        simType.ToString(),
                        simJobDirectory, null);

                    if (stateEventHandler != null)
                        stateEventHandler(this, ssea);
                    #endregion

                    log("SimMgrLogger", LogLevel.Trace, "Start Simulation.");

                    #region Make sure that the simulation executes fine.
                    // An engine failure is logged but not skipped. Post-processing still runs, and
                    // the missing output file then leads to the error-file check below.
                    if (Sim.dying || !simRunner.RunMultiOutputScript(
                        Path.Combine(_binDir, ProjectsSubDir), @"cmd", args, false))
                    {
                        if (Sim.dying)
                            return;

                        _logmsg = "Failure running CSE simulation. " + simEngineInputFile;

                        log("SimMgrLogger", LogLevel.Error, _logmsg);
                    }
                    #endregion

                    log("SimMgrLogger", LogLevel.Trace, "End Simulation.");


                    string constructedOutputFile = OutputFileName(bldgdescName,
                        ProjectsSubDir + "\\" + CSEoutputDirName,
                        CSEoutputFilePrefix);

                    // On failure the case's files are still preserved so they can be inspected,
                    // and the loop moves on to the next building.
                    if (Sim.dying || !PostProcess(constructedOutputFile))
                    {
                        if (Sim.dying)
                            return;

                        _logmsg = "Failure in postProcess(): " + simEngineInputFile;

                        log("SimMgrLogger", LogLevel.Error, _logmsg);

                        #region 8.30.2013 - Saving simulation information.
                        PreserveFiles(bldgdescName);
                        #endregion

                        continue;
                    }

                    #region Check for results file
                    ssea = new SimStatusEventArgs(Path.GetFileName(bldgdescName), SimulationStatus.POST_PROCESSED,
                        simType.ToString(),
                        simJobDirectory, null);

                    // A missing output file means the engine did not finish the case, so the first
                    // error line in its error file is reported.
                    if (!File.Exists(constructedOutputFile))
                    {
                        string error_msg = GetSimulationErrorMessages(ErrorFileName(simEngineInputFile));

                        if (!string.IsNullOrEmpty(error_msg))
                            HandleError(this, error_msg);
                    }
                    #endregion

                    #region 8.30.2013 - Saving simulation information.
                    PreserveFiles(bldgdescName);
                    #endregion

                    // POST_PROCESSED is raised only after the files are preserved, and is skipped
                    // for cases that failed post-processing.
                    if (stateEventHandler != null)
                        stateEventHandler(this, ssea);
                    #endregion
                }
                catch (NonFatalBEoptException nfee)
                {
                    // catching NonFatalBEoptException to log so code maintainers should have what
                    // we can provide to perfectly locate the source of the problem with minimal fuss

                    simLogger.ErrorException(simJobDirectory + " | " + nfee.StackTrace, nfee);

                    _logmsg = "Error processing " + bldgdescName;

                    log("SimMgrLogger", LogLevel.Error, _logmsg);

                    // This is probably no longer necessary
                    // Kill any active runs
                    try
                    {
                        // Hack to allow all processing to be consistent
                        Sim.killProcess(simRunner.TheProcessID);
                    }
                    catch (InvalidOperationException) { /* do nothing */ }

                }
                catch (FatalBEoptException febe)
                {
                    // catching FatalBEoptException to put message in log on its way to termination
                    // Dying thread here - must raise issue with caller?  This is where schized simulations could be stopped.
                    simLogger.ErrorException(simJobDirectory + " | " + febe.Message, febe);

                    _logmsg = "Exception fatal to the run thread. Aborting the thread.";

                    log("SimMgrLogger", LogLevel.Fatal, _logmsg);

                    // A fatal error ends this thread's loop but still reaches runnerFinished
                    // below.
                    break;
                }
                catch (Exception e)
                {
                    // catching FatalBEoptException (already done) for possible rethrow 
                    FatalBEoptException bee = new FatalBEoptException("Fatal exception processing " + bldgdescName + " Thread dir: " + simJobDirectory, e);
                    throw bee;
                }
                // This hinges on the FIFO bldgdescFileList;

            } while (bldgdescFileNames.Count > 0); // loop while there are still files in bldgdescFileList

            // Notify ModelManager when done.
            runnerFinished(simJobDirectory);

        }

        protected string ErrorFileName(string name)
        {
            try
            {
                // Keeps the directory and replaces the extension with the engine's error
                // extension, for example Projects\house1.ribd becomes Projects\house1.log.
                string savedError = Path.Combine(Path.GetDirectoryName(name), Path.GetFileNameWithoutExtension(name));
                savedError += sim.FileExts[(int)FileExt.FileExtError];
                return savedError;
            }
            catch(Exception ex)
            {
                cseSimLogger.Error(simJobDirectory + " | "+ ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// Copies the engine's " - user" CSV and error files back beside the matching output path,
        /// overwriting earlier copies. Nothing is copied when summary output is on.
        /// </summary>
        private void PreserveFiles(string bldgdescName)
        {
            try
            {
                #region Do not save these files...
                if (summaryOutput) return;
                #endregion

                string curFile, curLoc;
                string savedLocation = Path.Combine(_binDir, ProjectsSubDir, CSEoutputDirName);
                // The output location mirrors the input tree, found by substituting
                // outputDataDirectory for inputDataDirectory in the building path.
                string newLocation = Path.GetDirectoryName(bldgdescName.Replace(inputDataDirectory, outputDataDirectory));

                #region IN file...
                string bldgINFileName = Path.GetFileName(bldgdescName);

                //### Maybe this should be done with another sim.FileExts[] value
                // by currently this substring is dependednt upon the formatting of CSV files
                bldgINFileName = bldgINFileName.Remove(bldgINFileName.Length - 4) + sim.FileExts[(int)FileExt.FileExtHourly];
                curFile = Path.Combine(savedLocation, Path.GetFileNameWithoutExtension(bldgdescName) + CSEoutputFilePrefix + ".csv");
                curLoc = Path.Combine(newLocation, bldgINFileName);
                if (File.Exists(curFile))
                {
                    CommonMethods.FileCopy(curFile, curLoc, true, null, 5, 1000, cseSimLogger);
                }
                #endregion

                //### The existence of .err files should be indicative of a crashed simulation
                // I think this can be a non-fatal. If it is seem that files for a case are
                // getting overwritten this could very easily be the cause.
                // current directory = Projects (\ seems to work better that / - no clue why??)
                string bldgERRFileName = Path.GetFileName(bldgdescName);
                bldgERRFileName = bldgERRFileName.Remove(bldgERRFileName.Length - 4) + sim.FileExts[(int)FileExt.FileExtError];
                curFile = Path.Combine(savedLocation, Path.GetFileNameWithoutExtension(bldgdescName) + CSEoutputFilePrefix + ".err");
                curLoc = Path.Combine(newLocation, bldgERRFileName);
                if (File.Exists(curFile))
                {
                    CommonMethods.FileCopy(curFile, curLoc, true, null, 5, 1000, cseSimLogger);
                }
            }
            catch (Exception ex)
            {
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
        }

        public override bool Cleanup()
        {
            log("SimMgrLogger", LogLevel.Trace, "Start Cleanup()");
            try
            {
                string[] exts = new string[] 
                { 
                    sim.FileExts[(int)FileExt.FileExtInput]
                    , sim.FileExts[(int)FileExt.FileExtHourly]
                    , sim.FileExts[(int)FileExt.FileExtError]
                    , sim.FileExts[(int)FileExt.FileExtInput2]
                };

                // Earlier output of this case is deleted from the output tree for every extension
                // that will be written, so stale files cannot be mistaken for new results.
                string caseName = Path.GetFileNameWithoutExtension(bldgdescName);

                caseName = Path.GetDirectoryName(bldgdescName.Replace(inputDataDirectory, outputDataDirectory))
                    + "\\"
                    + caseName;

                foreach (string ext in exts)
                {
                    // One failed delete stops the cleanup and returns false, which RunSim treats
                    // as fatal for the thread.
                    if (!CommonMethods.FileDeleteIfExists(caseName + ext, null, 5, 1000, cseSimLogger))
                        return false;
                }

                // Maybe one day we'll incorporate multiple simulation engines for concurrent simulations..?
                string[] theDirs = new string[]             { 
                    _binDir + ProjectsSubDir };

                // Projects is deleted and recreated empty each time, so no engine output from the
                // previous case survives.
                foreach (string s in theDirs)
                {
                    // For only one sim running, could do completely different cleanup here (e.g. nuke them all either way).
                    if (!DeleteLocalSimDir(s))
                        throw new FatalBEoptException("Error in CleanLocalSimDir(). Bailing from this thread.");

                    try
                    {
                        CommonMethods.MkDirIfNotExists(s, 5, 1000, cseSimLogger);
                    }
                    catch (Exception ex)
                    {
                        simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
                        throw ex;
                    }
                }
            }
            catch(Exception ex)
            {
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
            return true;
        }

        public override void initSimEngine (string simEngineDirectory)
        {
            // First step to making this multi-engine is here.
            sim = new SimEngine();

            // to be set accordingly.
            sim.ExePath = simEngineDirectory;

            // CSE
            sim.ExeFile = "cbecc.exe";

            //### This may seem pointless, but if settings are implemented for customizing
            // the fileext it may be useful.
            sim.FileExts[(int)FileExt.FileExtInput] = ".ribd";

            sim.FileExts[(int)FileExt.FileExtLog] = ".log";

            // Save and Output share .csv, and Log and Error share .log. Replacing or deleting by
            // one of these extensions also affects files of the other kind.
            sim.FileExts[(int)FileExt.FileExtHourly] = ".csv";

            sim.FileExts[(int)FileExt.FileExtOutput] = ".csv";

            sim.FileExts[(int)FileExt.FileExtError] = ".log";

            sim.FileExts[(int)FileExt.FileExtInput2] = ".txt";
        }
    }
}
