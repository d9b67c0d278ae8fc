/*
 * Runs EnergyPlus simulations for a queue of building description files, with one worker per job
 * directory. RunSim first checks the engine folder's version against RequiredVersion and
 * RequiredBuild, then copies the engine into a per-job bin directory through CopySimFiles. It then
 * repeatedly takes the next name from the shared bldgdescFileNames list under a static lock. For
 * each name it calls Cleanup, builds an .idf through PreProcess, stages the weather file, runs the
 * engine through simRunner, post-processes the output, copies results out with PreserveFiles and
 * raises status events along the way. initSimEngine must run first because it sets the file
 * extensions that every path is built from, and Stop kills whichever runner still has a live
 * process.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;

using MELTEBEX.BEopt.BEoptCommon;

using System.Text.RegularExpressions;

using NLog;

namespace MELTEBEX.BEopt.SimMgrNS
{
    public class EPlusSim : Sim
    {
        /// <summary>
        /// Static, so every EPlusSim instance in the process locks on the same object when it
        /// removes a name from bldgdescFileNames; this is what keeps two workers from taking the
        /// same file.
        /// </summary>
        private static object bldgFileNamesLock = new object();
        private static object procLock = new object();

        /// <summary>
        /// The batch script becomes sim.ExeFile on Windows and the launcher name is used on Unix;
        /// CopySimFiles picks one based on CommonMethods.RunningOnUnix.
        /// </summary>
        private const string winexe = "epl-run.bat";
        private const string linuxexe = "runenergyplus";

        /// <summary>
        /// Target release checked by isValidVersion. Setting both RequiredVersion and RequiredBuild
        /// to null or empty turns the check off, and an empty RequiredBuild alone accepts any build
        /// of the matching version.
        /// </summary>
        public static string RequiredVersion = "8.1.0";
        public static string RequiredBuild = "009";

        private static Logger epSimLogger = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Holds the text of the latest log message in RunSim; it is overwritten before each log
        /// call that uses it.
        /// </summary>
        private string _logmsg = null;

        // returns as a key pair "Version","Build"
        public static Tuple<string, string> GetVersion(string simDir)
        {
            // Looks in simDir for a readme.html, comparing the name case-insensitively, and takes
            // the first line that contains "VERSION" in any case. It strips the bold and
            // line-break tags and splits the line on spaces. For example, "<b>Version 8.1.0 Build
            // 009<br>" gives the pieces "8.1.0", "Build" and "009", so the result is
            // ("8.1.0","009"). A line with two or fewer pieces keeps only the version and leaves
            // the build empty.
            Tuple<string, string> ver;
            try
            {
                string[] files = Directory.GetFiles(simDir);
                foreach (string item in files)
                {
                    string file = Path.GetFileName(item);
                    if (file.ToUpper() == ("readme.html").ToUpper())
                    {
                        string[] text = File.ReadAllLines(Path.Combine(simDir, file));
                        string intversion = String.Empty;
                        string intbuild = String.Empty;
                        foreach (string line in text)
                        {
                            if (line.ToUpper().Contains("VERSION"))
                            {
                                string version = line.Replace("<b>Version ", "").Replace("<br>", "");
                                string[] version_pieces = version.Split(new char[] { ' ' });
                                intversion = version_pieces[0];
                                if (version_pieces.Length <= 2) break;  // no build. likely local key version A.B.C
                                intbuild = version_pieces[2];
                                break;
                            }
                        }
                        // When no version line was found, break leaves the file loop, so the
                        // method falls through to the empty pair. That is the same result as a
                        // missing readme or a caught exception.
                        if (String.IsNullOrEmpty(intversion)) break;
                        ver = new Tuple<string, string>(intversion, intbuild);
                        return ver;
                    }
                }
                ver = new Tuple<string, string>(String.Empty, String.Empty);
                return ver;
            }
            catch (Exception ex)
            {
                epSimLogger.ErrorException(ex.Message, ex);
                ver = new Tuple<string, string>(String.Empty, String.Empty);
                return ver;
            }
        }

        /// <summary>
        /// Returns true when no requirement is set. Otherwise it returns true only when GetVersion
        /// finds a version that CommonMethods.CompareVersions rates equal to RequiredVersion, and
        /// the build either matches RequiredBuild exactly or RequiredBuild is empty. A missing
        /// readme gives an empty version and therefore false. An exception is logged and treated as
        /// valid, and RunSim only warns on false.
        /// </summary>
        public static bool isValidVersion(string simDir)
        {
            try
            {
                if (String.IsNullOrEmpty(RequiredVersion) && String.IsNullOrEmpty(RequiredBuild)) return true;
                Tuple<string, string> ver = GetVersion(simDir);
                string version = ver.Item1;
                string build = ver.Item2;
                if (!String.IsNullOrEmpty(version)
                    && CommonMethods.CompareVersions(RequiredVersion, version) == 0)
                {
                    if (RequiredBuild == build // build checking
                        || String.IsNullOrEmpty(RequiredBuild))
                    {
                        return true;
                    }
                }
                return false;
            }
            catch (Exception ex)
            {
                epSimLogger.ErrorException(ex.Message, ex);
                return true;
            }
        }

        #region ISim members
        /// <summary>
        /// Kills the process of each runner that reports running and whose process has not exited.
        /// Both runners are created at the start of RunSim, so before that point the null checks
        /// make Stop return true without doing anything. Errors are logged with the job directory
        /// and rethrown.
        /// </summary>
        public override bool Stop()
        {
            try
            {
                // preprocess or site run.
                if (sr != null && sr.IsRunning && !sr.TheProcessHasExited)
                {
                    killProcess(sr.TheProcessID);
                }

                // sim run.
                if (simRunner != null && simRunner.IsRunning && !simRunner.TheProcessHasExited)
                {
                    killProcess(simRunner.TheProcessID);
                }

                return true;
            }
            catch (Exception ex)
            {
                simLogger.ErrorException(this.simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// Builds the per-job engine copy in _binDir, which RunSim sets just before calling this
        /// method. It copies the engine folder plus its PostProcess and PreProcess subfolders and
        /// creates Inputs and Outputs folders. It then renames EnergyPlus.exe to
        /// simEngineExeProcName; for example, job directory "T3" gives "EnergyPlusT3.exe", so each
        /// job's engine runs under its own executable name. Finally it sets sim.ExeFile, which
        /// initSimEngine left empty.
        /// </summary>
        public override bool CopySimFiles()
        {
            try
            {
                CommonMethods.DirectoryCopy(this.sim.ExePath, _binDir, false, 5, 1000, epSimLogger);

                CommonMethods.MkDirIfNotExists(Path.Combine(_binDir, "Inputs"), 5, 1000, epSimLogger);
                CommonMethods.MkDirIfNotExists(Path.Combine(_binDir, "Outputs"), 5, 1000, epSimLogger);

                CommonMethods.DirectoryCopy(Path.Combine(this.sim.ExePath, "PostProcess"), Path.Combine(_binDir, "PostProcess"), false, 5, 1000, epSimLogger);
                CommonMethods.DirectoryCopy(Path.Combine(this.sim.ExePath, "PreProcess"), Path.Combine(_binDir, "PreProcess"), false, 5, 1000, epSimLogger);

                // move E+ executable. the 8.1 fix.
                CommonMethods.FileMove(Path.Combine(_binDir, "EnergyPlus.exe"), Path.Combine(_binDir, this.simEngineExeProcName));

                if (CommonMethods.RunningOnUnix)
                {
                    sim.ExeFile = linuxexe;
                }
                else
                {
                    sim.ExeFile = winexe;
                    // On Windows the batch file is rewritten in place. The call to
                    // HVAC-Diagram.exe is removed, and each "%program_path%EnergyPlus" reference
                    // is pointed at the renamed executable, so the batch launches this job's copy
                    // rather than a file that has been moved away.
                    if (File.Exists(Path.Combine(_binDir, this.sim.ExeFile)))  // hack for process names wonkiness. 8.1
                    {
                        // edit the epl-run.bat file to keep it from starting the extra c# process and point it to the correct E+ executable file.
                        StreamReader sr = new StreamReader(Path.Combine(_binDir, this.sim.ExeFile));
                        string epl_run_bat = sr.ReadToEnd();
                        sr.Close();
                        epl_run_bat = Regex.Replace(epl_run_bat, @"""%program_path%postprocess\\HVAC-Diagram.exe""", "");
                        epl_run_bat = Regex.Replace(epl_run_bat, @"%program_path%EnergyPlus", "%program_path%" + this.simEngineExeProcName);
                        StreamWriter sw = CommonMethods.NewStreamWriter(Path.Combine(_binDir, this.sim.ExeFile), false);
                        sw.Write(epl_run_bat);
                        sw.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                simLogger.ErrorException(this.simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
            return true;
        }

        /// <summary>
        /// Returns a single path, Outputs/&lt;abbrev&gt;.csv under _binDir, built from
        /// bldgdescName_abbrev, which RunSim sets for each file. For example, abbrev "run01" gives
        /// "&lt;bin&gt;/Outputs/run01.csv".
        /// </summary>
        public override IList<String> GetHourlyOutputFilenames()
        {
            try
            {
                IList<String> filename_list = new List<String>();
                filename_list.Add(Path.Combine(_binDir, "Outputs", bldgdescName_abbrev + sim.FileExts[(int)FileExt.FileExtHourly]));
                return filename_list;
            }
            catch (Exception ex)
            {
                simLogger.ErrorException(this.simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// Collects the first block of error messages from an EnergyPlus error file and returns
        /// them one per line, each prefixed "Error: ". A Severe or Fatal line starts collecting
        /// with its "IP: " prefix removed, "~~~" continuation lines are kept whole, and the first
        /// line of any other kind ends the block. For example, "** Severe  ** IP: Bad zone", then
        /// "**   ~~~   ** detail", then a blank line gives "Error: Bad zone" and "Error: **   ~~~
        /// ** detail" joined by a newline. A missing file gives an empty string.
        /// </summary>
        private string GetSimulationErrorMessages(string error_file)
        {
            try
            {
                if (!File.Exists(error_file))
                {
                    return String.Empty;
                }
                IList<string> errorMessages = new List<string>();
                string[] file = File.ReadAllLines(error_file);
                bool on = false;
                foreach (string line in file)
                {
                    string l = line.Trim();
                    if (l.StartsWith("** Severe  **"))
                    {
                        on = true;
                        l = l.Replace("** Severe  ** IP: ", "");
                        errorMessages.Add(l);
                    }
                    else if (l.StartsWith("**  Fatal  **"))
                    {
                        on = true;
                        l = l.Replace("**  Fatal  ** IP: ", "");
                        // A Fatal line that carries the termination notice ends the scan at once
                        // and returns what was collected before it, without the notice itself. The
                        // Substring drops the final newline.
                        if (l.Contains("Preceding condition(s) cause termination"))
                        {
                            // Don't add this (not very helpful) message;
                            string errors = "";
                            foreach (string error in errorMessages)
                            {
                                errors += "Error: " + error + Environment.NewLine;
                            }
                            return errors.Substring(0, errors.Length - Environment.NewLine.Length);
                        }
                        else
                        {
                            errorMessages.Add(l);
                        }
                    }
                    else if (on)
                    {
                        if (l.StartsWith("**   ~~~   **"))
                        {
                            errorMessages.Add(l);
                        }
                        else
                        {
                            // No more error messages
                            string errors = "";
                            foreach (string error in errorMessages)
                            {
                                errors += "Error: " + error + Environment.NewLine;
                            }
                            return errors.Substring(0, errors.Length - Environment.NewLine.Length);
                        }
                    }
                }
                return String.Empty;
            }
            catch (Exception ex)
            {
                simLogger.ErrorException(this.simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// Worker loop for one job directory. Setup problems, apart from the version warning, are
        /// wrapped in FatalBEoptException before any file is taken. Inside the loop each per-file
        /// failure logs and uses continue, which in this do-while jumps to the Count test, so the
        /// worker either moves to the next name or finishes.
        /// </summary>
        public override void RunSim()
        {
            sr = new ScriptRunner();
            simRunner = new ScriptRunner();

            SimStatusEventArgs ssea = null;
            string strCMD = String.Empty, strARG = String.Empty;

            string outputFilename;
            string weatherPathTarget;

            //validate version on the executable folder.
            try
            {
                // A failed version check only logs a warning; the run goes on with whatever engine
                // is in ExePath.
                if (!EPlusSim.isValidVersion(this.sim.ExePath))
                {
                    string vermsg = String.Empty;
                    string buildmsg = String.Empty;
                    if (!String.IsNullOrEmpty(RequiredBuild))
                    {
                        buildmsg = " build " + RequiredBuild;
                    }
                    if (!String.IsNullOrEmpty(RequiredVersion))
                    {
                        vermsg = "BEopt requires EnergyPlus version " + RequiredVersion + buildmsg + ". ";
                    }
                    vermsg += "The specified EnergyPlus directory does not appear to be valid and may result in errors.";
                    log("SimMgrLogger", NLog.LogLevel.Warn, vermsg);
                }

                // _binDir and simEngineExeProcName must be set before CopySimFiles, which copies
                // into the first and renames the engine to the second.
                _binDir = Path.Combine(simProjsDirectory, simJobDirectory);
                simEngineExeProcName = "EnergyPlus" + this.simJobDirectory + ".exe";

                // copy E+ files into this thread's dir
                CopySimFiles();
            }
            catch (Exception ex)
            {
                FatalBEoptException fbe = new FatalBEoptException("Fatal exception processing  Thread dir: " + this.simJobDirectory, ex);
                throw fbe;
            }

            do  // while()
            {
                try
                {
                    // Pause processing here if the pause button has been pressed
                    PauseAsNecessary();

                    // Checked right after the pause, so a stop requested while paused ends the
                    // worker before it takes another file.
                    if (dying) return;

                    // fetch a bldgdescName
                    bldgdescName = "";

                    // we get our bldgdesc file name within a critical section
                    lock (bldgFileNamesLock)
                    {
                        if (bldgdescFileNames.Count > 0)
                        {
                            bldgdescName = bldgdescFileNames[0];
                            bldgdescFileNames.RemoveAt(0);
                        }
                        else
                        {
                            // no more bldgdescFileNames
                            continue;
                        }
                    }

                    // Drops the last four characters, taking them to be a dot plus a three-letter
                    // extension: "run01.abc" becomes "run01". This value feeds
                    // GetHourlyOutputFilenames.
                    bldgdescName_abbrev = Path.GetFileName(bldgdescName).Remove(Path.GetFileName(bldgdescName).Length - 4);

                    ssea = new SimStatusEventArgs(Path.GetFileName(bldgdescName), CommonEnums.SimulationStatus.Waiting, simType.ToString(), this.simJobDirectory);
                    if (stateEventHandler != null) stateEventHandler.Invoke(this, ssea);

                    sr.ExitDelegate = new processExitDelegate(onProcessExit);

                    // cleanup files from last run (if this run had crashed)
                    if (!Cleanup())
                        throw new FatalBEoptException("Error in Cleanup(). Bailing from this thread.");

                    // generate an idf
                    simEngineInputFile = Path.GetFileName(bldgdescName);
                    // The input name swaps the last four characters for ".idf" and is placed in
                    // the job's Inputs folder, so "run01.abc" becomes "<bin>/Inputs/run01.idf".
                    // Cleanup has already run for this name, since it builds its paths from
                    // bldgdescName.
                    simEngineInputFile = simEngineInputFile.Remove(simEngineInputFile.Length - 4) + sim.FileExts[(int)FileExt.FileExtInput];
                    simEngineInputFile = Path.Combine(_binDir, "Inputs", simEngineInputFile);
                    // dying is tested both before PreProcess and in the branch, so a stop during
                    // preprocessing returns instead of being logged as a failure. A PreProcess
                    // that reports success but leaves no .idf also counts as a failure.
                    if (dying || !PreProcess(this.bldgdescName, simEngineInputFile) || !File.Exists(simEngineInputFile))
                    {
                        if (dying) return;
                        _logmsg = "Failure in preProcess(): " + this.bldgdescName;
                        log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                        // run the next file
                        continue;
                    }
                    // Unless summaryOutput is set, the generated .idf is copied to
                    // outputDataDirectory. With createInputFilesOnly set, each file stops here, so
                    // only inputs are produced.
                    if (!summaryOutput) CommonMethods.FileCopy(simEngineInputFile, Path.Combine(outputDataDirectory, Path.GetFileName(simEngineInputFile)));

                    if (createInputFilesOnly) continue;     // done for the createAnalysisInputsOnly case

                    weatherFileName = getWeatherFileName(this.bldgdescName);
                    if (weatherFileName.Length == 0)
                    {
                        _logmsg = "Didn't find weather file for input file: " + this.bldgdescName;
                        log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                        // run the next file
                        continue;
                    }
                    // A weather name without a directory is resolved against the folder of the
                    // building description file.
                    if (Path.GetDirectoryName(weatherFileName) == string.Empty)
                    {
                        weatherFileName = Path.Combine(Path.GetDirectoryName(this.bldgdescName), weatherFileName);
                    }
                    if (!File.Exists(weatherFileName))
                    {
                        _logmsg = "Weather file not found. " + weatherFileName;
                        log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                        continue;
                    }
                    // copy weather file into E+ dir
                    weatherPathTarget = Path.Combine(_binDir, "Inputs", Path.GetFileName(weatherFileName));
                    // The weather file is copied into Inputs only when it is missing there.
                    // weatherFileName is then pointed at that copy, which is what the command
                    // lines below use.
                    if (!File.Exists(weatherPathTarget))
                    {
                        CommonMethods.FileCopy(weatherFileName, weatherPathTarget);
                    }
                    weatherFileName = weatherPathTarget;

                    // Simulation time.
                    string idfName = Path.GetFileName(this.bldgdescName);
                    idfName = idfName.Remove(idfName.Length - 4);
                    string bldgAbbrev = idfName;

                    // simRunner is reused across files, so its handler lists are cleared before
                    // the error-output handler and exit delegate are attached again; otherwise
                    // handlers from earlier files would pile up and fire repeatedly.
                    simRunner.StdOutHandlers.Clear();
                    simRunner.ErrOutHandlers.Clear();
                    simRunner.ErrOutHandlers.Add(new DataReceivedEventHandler(multiErrOutEvent));
                    simRunner.ExitDelegate = new processExitDelegate(onSimProcessExit);

                    ssea = new SimStatusEventArgs(Path.GetFileName(this.bldgdescName), CommonEnums.SimulationStatus.RunningTranslation, simType.ToString(), this.simJobDirectory);
                    if (stateEventHandler != null) stateEventHandler.Invoke(this, ssea);

                    log("SimMgrLogger", NLog.LogLevel.Trace, "Start Simulation.");
                    Dictionary<string, string> outvars = new Dictionary<string, string>();

                    // On Unix the launcher runs with the input path relative to the bin directory
                    // and the weather file name, and its output is redirected into debug.log. The
                    // weather folder and the job folder go into the dictionary passed to
                    // RunMultiOutputScript under ENERGYPLUS_WEATHER and ENERGYPLUS_DIR.
                    if (CommonMethods.RunningOnUnix)
                    {
                        strCMD = Path.Combine(_binDir, sim.ExeFile);

                        strARG = Path.Combine("Inputs", idfName)
                            + " " + Path.GetFileName(weatherFileName)
                            +  " > debug.log";

                        outvars["ENERGYPLUS_WEATHER"] = Path.GetDirectoryName(weatherFileName);
                        outvars["ENERGYPLUS_DIR"] = Path.Combine(simProjsDirectory, simJobDirectory);
                    }
                    else
                    {
                        // On Windows the batch runs through cmd /C with these arguments: the
                        // quoted input path without extension, the quoted output prefix under
                        // Outputs, the idf type, the quoted weather path and fixed option flags.
                        // For example, projects "P", job "T3" and file "run01" give input
                        // "P\T3\Inputs\run01" and output "P\T3\Outputs\run01".
                        strCMD = "cmd";
                        strARG = "/C " + sim.ExeFile + " \"" + simProjsDirectory + Path.DirectorySeparatorChar
                            + simJobDirectory + Path.DirectorySeparatorChar + "Inputs" + Path.DirectorySeparatorChar + idfName + "\" \""
                            + simProjsDirectory + Path.DirectorySeparatorChar
                            + simJobDirectory + Path.DirectorySeparatorChar + "Outputs" + Path.DirectorySeparatorChar + bldgAbbrev + "\" "
                            + " idf \"" + weatherFileName + "\" EP N nolimit N N 1 N";
                    }

                    // A failed engine run is only logged and post-processing still runs. A missing
                    // output is then reported from the error file.
                    if (dying || !simRunner.RunMultiOutputScript(_binDir, strCMD, strARG, false, outvars))
                    {
                        if (dying) return;
                        _logmsg = "Failure running E+ simulation. " + this.simEngineInputFile;
                        log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                    }

                    log("SimMgrLogger", NLog.LogLevel.Trace, "End Simulation.");

                    // copy output files
                    if (CommonMethods.RunningOnUnix && Directory.Exists(Path.Combine(_binDir, "Inputs", "Output")))
                    {
                        foreach (string file in Directory.GetFiles(Path.Combine(_binDir, "Inputs","Output")))
                        {
                            CommonMethods.FileMove(file, Path.Combine(_binDir, "Outputs", Path.GetFileName(file)));
                        }
                    }

                    // where our output file should be
                    outputFilename = OutputFileName(this.bldgdescName, "Outputs", "");

                    // When PostProcess fails, the results are still copied out by PreserveFiles,
                    // and no Complete status is raised for this file.
                    if (dying || !PostProcess(outputFilename))
                    {
                        if (dying) return;
                        _logmsg = "Failure in postProcess(): " + this.simEngineInputFile;
                        log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                        PreserveFiles(this.bldgdescName);
                        // run the next file
                        continue;
                    }
                    else
                    {
                        // We think the run is successful. Check the error file for errors.
                        ssea = new SimStatusEventArgs(Path.GetFileName(this.bldgdescName), CommonEnums.SimulationStatus.Complete, simType.ToString(), this.simJobDirectory);

                        // Complete is reported even when the output file is missing; in that case
                        // any messages parsed from the matching .err file go to HandleError first.
                        if (!File.Exists(outputFilename))
                        {
                            string errs = GetSimulationErrorMessages(this.ErrorFileName(outputFilename));
                            if (!String.IsNullOrEmpty(errs))
                            {
                                HandleError(this, errs);
                            }
                        }
                    }

                    // move the FLR file when done
                    PreserveFiles(this.bldgdescName);

                    if (stateEventHandler != null) stateEventHandler.Invoke(this, ssea);

                }
                catch (MELTEBEX.BEopt.BEoptCommon.NonFatalBEoptException ebe)
                {
                    // catch and dismiss non-fatal exceptions for files
                    simLogger.ErrorException(this.simJobDirectory + " | " + ebe.StackTrace, ebe);
                    // A non-fatal error abandons only the current file, and the loop then
                    // continues. The engine process is killed so it cannot keep running into the
                    // next file; an InvalidOperationException from killProcess means no process
                    // was started and is ignored.
                    _logmsg = "Error processing " + this.bldgdescName;
                    log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);

                    // make sure this PB is dead
                    try
                    {
                        killProcess(simRunner.TheProcessID);
                    }
                    catch (InvalidOperationException) { }// if we don't have a process yet
                }
                catch (FatalBEoptException ebe)
                {
                    // catch fatal exceptions; bail the thread
                    simLogger.ErrorException(this.simJobDirectory + " | " + ebe.Message, (Exception)ebe);
                    // A fatal error breaks out of the loop, so runnerFinished below still runs.
                    // Any other exception is wrapped and thrown, which skips runnerFinished, and
                    // so do the returns taken when dying.
                    _logmsg = "Exception fatal to the run thread. Aborting the thread.";
                    log("SimMgrLogger", NLog.LogLevel.Fatal, _logmsg);
                    break;
                }
                catch (Exception ex)
                {
                    // catch all else
                    FatalBEoptException fbe = new FatalBEoptException("Fatal exception processing " + this.bldgdescName + " Thread dir: " + this.simJobDirectory, ex);
                    throw fbe;
                }
            } while (this.bldgdescFileNames.Count > 0);

            this.runnerFinished(this.simJobDirectory);

            return;
        }
        #endregion

        #region Utility
        /// <summary>
        /// Turns an output path into its error file path by cutting off the output suffix and
        /// adding the error extension. With the extensions from initSimEngine, "…/run01Table.csv"
        /// loses nine characters and becomes "…/run01.err". A name shorter than the suffix makes
        /// Remove throw, which is logged and rethrown.
        /// </summary>
        protected string ErrorFileName(string name)
        {
            try
            {
                string outp = name.Remove(name.Length - sim.FileExts[(int)FileExt.FileExtOutput].Length);
                outp = outp + sim.FileExts[(int)FileExt.FileExtError];
                return outp;
            }
            catch (Exception ex)
            {
                epSimLogger.Error(this.simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// Copies the table output, error file and hourly csv of one building from the job's
        /// Outputs folder into the matching folder under outputDataDirectory, skipping any file
        /// that does not exist. The destination replaces the inputDataDirectory part of the path
        /// with outputDataDirectory, so "In\sub\run01.abc" goes to "Out\sub". With summaryOutput
        /// set, nothing is copied.
        /// </summary>
        private void PreserveFiles(string bldgdescName)
        {
            try
            {
                // don't do this if we're going for speed
                if (summaryOutput) return;
                string outp;
                string move_dir = Path.GetDirectoryName(bldgdescName.Replace(inputDataDirectory, outputDataDirectory));
                string fileng;
                string filedest;

                fileng = Path.GetFileName(bldgdescName);
                fileng = fileng.Remove(fileng.Length - 4) + sim.FileExts[(int)FileExt.FileExtOutput];
                outp = Path.Combine(_binDir, "Outputs", fileng);
                filedest = Path.Combine(move_dir, fileng);
                if (File.Exists(outp))
                {
                    CommonMethods.FileCopy(outp, filedest, true);
                }

                fileng = Path.GetFileName(bldgdescName);
                fileng = fileng.Remove(fileng.Length - 4) + sim.FileExts[(int)FileExt.FileExtError];
                outp = Path.Combine(_binDir, "Outputs", fileng);
                filedest = Path.Combine(move_dir, fileng);
                if (File.Exists(outp))
                {
                    CommonMethods.FileCopy(outp, filedest, true);
                }

                fileng = Path.GetFileName(bldgdescName);
                fileng = fileng.Remove(fileng.Length - 4) + sim.FileExts[(int)FileExt.FileExtHourly];
                outp = Path.Combine(_binDir, "Outputs", fileng);
                filedest = Path.Combine(move_dir, fileng);
                if (File.Exists(outp))
                {
                    CommonMethods.FileCopy(outp, filedest, true);
                }
            }
            catch (Exception ex)
            {
                simLogger.ErrorException(this.simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// Cleanup some files from prior runs
        /// </summary>
        /// <returns></returns>
        public override bool Cleanup()
        {
            // Deletes the .idf, Table.csv and .err files for the current building from its
            // destination folder and returns false if any delete fails, which RunSim treats as
            // fatal. It then deletes and recreates the job's Outputs and Inputs folders, and a
            // failure to delete those throws FatalBEoptException. It needs bldgdescName to be set
            // to the file about to run.
            log("SimMgrLogger", NLog.LogLevel.Trace, "Start Cleanup()");
            try
            {
                // which files to clean up
                string[] rootCleanupFileExts = new string[] {
                    sim.FileExts[(int)FileExt.FileExtInput],
                    sim.FileExts[(int)FileExt.FileExtOutput],
                    sim.FileExts[(int)FileExt.FileExtError] };

                // build out the paths of the files we need to remove from our intended (possibly empty) destinations
                string rootFilename = Path.GetFileNameWithoutExtension(bldgdescName);
                // For example, "In\sub\run01.abc" gives the root "Out\sub\run01", so the files
                // deleted are "Out\sub\run01.idf", "Out\sub\run01Table.csv" and
                // "Out\sub\run01.err".
                rootFilename = Path.Combine(Path.GetDirectoryName(bldgdescName.Replace(inputDataDirectory, outputDataDirectory)), rootFilename);

                foreach (string cAPI in rootCleanupFileExts)
                {
                    if (!CommonMethods.FileDeleteIfExists(rootFilename + cAPI))
                        return false;
                }

                string[] localCleanupFileExts = new string[] { Path.Combine(_binDir, "Outputs"), Path.Combine(_binDir, "Inputs") };
                foreach (string dir in localCleanupFileExts)
                {
                    if (!DeleteLocalSimDir(dir))
                        throw new FatalBEoptException("Error in CleanLocalSimDir(). Bailing from this thread.");   // if we couldn't cleanup locally then bail this thread entirely

                    try
                    {
                        CommonMethods.MkDirIfNotExists(dir);
                    }
                    catch (Exception ex)
                    {
                        simLogger.ErrorException(this.simJobDirectory + " | " + ex.Message, ex);
                        throw ex;
                    }
                }
            }
            catch (Exception ex)
            {
                simLogger.ErrorException(this.simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
            return true;
        }
        #endregion

        /// <summary>
        /// Must run before the other members, because it sets the engine folder and the extensions
        /// that every path here is built from. Table output and hourly output both end in .csv but
        /// differ by the "Table" suffix, so "run01Table.csv" and "run01.csv" do not collide; the
        /// error and log extensions are the same.
        /// </summary>
        public override void initSimEngine(string simEngineDirectory)
        {
            sim = new SimEngine();
            sim.ExePath = simEngineDirectory;
            sim.ExeFile = "";       // this will change after CopySimFiles()
            sim.FileExts[(int)FileExt.FileExtInput] = ".idf";
            sim.FileExts[(int)FileExt.FileExtError] = ".err";
            sim.FileExts[(int)FileExt.FileExtOutput] = "Table.csv";
            sim.FileExts[(int)FileExt.FileExtHourly] = ".csv";
            sim.FileExts[(int)FileExt.FileExtStatus] = "Status.txt";
            sim.FileExts[(int)FileExt.FileExtLog] = ".err";
        }
    }
}
