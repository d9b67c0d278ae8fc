/*
 * Runs SEEM building simulations for a shared queue of building-description files, one file per
 * loop pass, inside this runner's own job folder. RunSim checks the SEEM install, builds the job
 * folder and copies the engine executable into it, then for each queued file empties the folder,
 * preprocesses the inputs, converts the weather file, launches SEEM through cmd, postprocesses the
 * outputs and copies results back. Status events report the Starting, Running and Success stages
 * of each file. initSimEngine must run first because every path and extension below is read from
 * the SimEngine it creates.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;
using System.IO;
using MELTEBEX.BEopt.BEoptCommon;
using NLog;
using System.Management;
using System.Collections;

namespace MELTEBEX.BEopt.SimMgrNS
{
    public class SEEMSim : Sim
    {
        /// <summary>
        /// Static, so one lock is shared by every SEEMSim instance; it guards taking names off
        /// bldgdescFileNames so two runners never dequeue the same file.
        /// </summary>
        private static object bldgFileNamesLock = new object();
        private static object procLock = new object();
        /// <summary>
        /// Built into both the expected executable name and the per-job copy, so "95" yields
        /// SEEM95.exe.
        /// </summary>
        public static string RequiredVersion = "95";
        private static Logger seemSimLogger = LogManager.GetCurrentClassLogger();
        private string _logmsg;

        /// <summary>
        /// Checks only that the executable file exists, e.g. simDir "C:\SEEM" gives
        /// "C:\SEEM\app\SEEM95.exe"; simDir is expected without a trailing backslash.
        /// </summary>
        public static bool isValidVersion(string simDir)
        {
            try
            {
                if (File.Exists(simDir + "\\app\\SEEM" + RequiredVersion + ".exe"))
                    return true;
                return false;
            }
            catch (Exception e)
            {
                seemSimLogger.ErrorException(e.Message, e);
                throw e;
            }
        }

        /// <summary>
        /// Kills whichever of the two ScriptRunner processes is still running; returns true whether
        /// or not anything was killed.
        /// </summary>
        public override bool Stop()
        {
            try
            {
                if (sr != null && sr.IsRunning && !sr.TheProcessHasExited)
                {
                    killProcess(sr.TheProcessID);
                }
                if (simRunner != null && simRunner.IsRunning && !simRunner.TheProcessHasExited)
                {
                    killProcess(simRunner.TheProcessID);
                }
                return true;
            }
            catch (Exception e)
            {
                simLogger.ErrorException(simJobDirectory + " | " + e.Message, e);
                throw e;
            }
        }

        public override bool CopySimFiles()
        {
            try
            {
                // _binDir ends with a backslash (set in RunSim), which is why the subfolder names
                // are appended without a separator.
                CommonMethods.MkDirIfNotExists(_binDir, 5, 1000, seemSimLogger);
                CommonMethods.MkDirIfNotExists(_binDir + "app", 5, 1000, seemSimLogger);
                CommonMethods.MkDirIfNotExists(_binDir + "weather", 5, 1000, seemSimLogger);

                char[] charsToTrim1 = { '\\' };
                // Trailing backslashes are trimmed so the join below never produces a doubled
                // separator.
                string fs = sim.ExePath.TrimEnd(charsToTrim1);
                // If the source executable is missing, nothing is copied and the method still
                // returns true.
                if (File.Exists((fs + '\\' + sim.ExeFile)))
                    CommonMethods.FileCopy((fs + '\\' + sim.ExeFile), _binDir + simEngineExeProcName, false, null, 5, 1000, null, false);

                return true;
            }
            catch (Exception e)
            {
                simLogger.ErrorException(simJobDirectory + " | " + e.Message, e);
                throw e;
            }
        }

        /// <summary>
        /// Lists only top-level files in _binDir whose names end in "_all.csv"; the result is empty
        /// when SEEM wrote none.
        /// </summary>
        public override IList<string> GetHourlyOutputFilenames()
        {
            try
            {
                IList<string> fileNames = new List<String>();
                foreach (string file in Directory.GetFiles(_binDir, "*_all.csv"))
                {
                    fileNames.Add(file);
                }
                return fileNames;
            }
            catch (Exception e)
            {
                simLogger.ErrorException(simJobDirectory + " | " + e.Message, e);
                throw e;
            }
        }

        public override void RunSim()
        {
            sr = new ScriptRunner();
            simRunner = new ScriptRunner();

            string cmdLineArgsToBatFile, outputFile;

            try
            {
                if (isValidVersion(sim.ExePath) == false)
                {
                    string errString = string.Empty;
                    if (!string.IsNullOrEmpty(RequiredVersion))
                        errString = "BEopt requires SEEM version " + RequiredVersion + ". ";
                    errString += "The specified SEEM directory does not appear to be valid and may result in errors.";
                    log("SimMgrLogger", LogLevel.Warn, errString);
                }

                // _binDir and simEngineExeProcName must be set before CopySimFiles, which reads
                // both.
                _binDir = simProjsDirectory + "\\" + simJobDirectory + "\\";
                simEngineExeProcName = "app\\SEEM" + RequiredVersion + simJobDirectory + ".exe";
                CopySimFiles();                   
            }
            catch (Exception e)
            {
                FatalBEoptException ex = new FatalBEoptException("Fatal exception processing  Thread dir: " + simJobDirectory, e);
                throw ex;
            }
            do
            {
                try
                {
                    // Returning early while dying skips runnerFinished.
                    PauseAsNecessary();
                    if (dying == true) return;
                    bldgdescName = "";
                    lock (bldgFileNamesLock)
                    {
                        if (bldgdescFileNames.Count > 0)
                        {
                            bldgdescName = bldgdescFileNames[0];
                            bldgdescFileNames.RemoveAt(0);
                        }
                        else
                        {
                            // In a do-while, continue jumps to the Count check, so an empty queue
                            // ends the loop here.
                            continue;
                        }
                    }

                    // Drops the last four characters, which removes a dot and three-letter
                    // extension: "house1.xml" becomes "house1"; names shorter than four characters
                    // throw.
                    bldgdescName_abbrev = System.IO.Path.GetFileName(bldgdescName).Remove(System.IO.Path.GetFileName(bldgdescName).Length - 4);

                    SimStatusEventArgs e = new SimStatusEventArgs(Path.GetFileName(bldgdescName), CommonEnums.SimulationStatus.Starting, simType.ToString(), simJobDirectory);
                    if (stateEventHandler != null)
                        stateEventHandler(this, e);

                    sr.ExitDelegate = new processExitDelegate(onProcessExit);
                    // Cleanup deletes every top-level file in _binDir, so the csv scan below sees
                    // only files written by PreProcess for this building.
                    if (Cleanup() == false)
                    {
                        throw new MELTEBEX.BEopt.BEoptCommon.FatalBEoptException("Error in Cleanup(). Bailing from this thread.");
                    }

                    simEngineInputFile = System.IO.Path.GetFileName(bldgdescName);
                    // With "house1.xml" and the ".csv" input extension this gives
                    // "house1seem_inputs.csv", placed in _binDir on the next line.
                    simEngineInputFile = simEngineInputFile.Remove(simEngineInputFile.Length - 4) + "seem_inputs" + sim.FileExts[(int)FileExt.FileExtInput];
                    simEngineInputFile = (_binDir + simEngineInputFile);
                    if (dying || PreProcess(bldgdescName, simEngineInputFile) == false || File.Exists(simEngineInputFile) == false)
                    {
                        if (dying == true) return;
                        _logmsg = "Failure in preProcess(): " + bldgdescName;
                        log("SimMgrLogger", LogLevel.Error, _logmsg);
                        continue;
                    }
                    // Length of the building prefix, e.g. 6 for "house1", used to strip that
                    // prefix from the staged files.
                    int NbLetters = Path.GetFileNameWithoutExtension(bldgdescName).Length;
                    if (!summaryOutput)
                    {
                        // Each input csv is first copied out with its full name, then renamed in
                        // place without the prefix, so "house1seem_inputs.csv" becomes
                        // "seem_inputs.csv".
                        foreach (String SimInputFile in Directory.GetFiles(_binDir, "*" + sim.FileExts[0]))
                        {
                            CommonMethods.FileCopy(SimInputFile, outputDataDirectory + "\\" + Path.GetFileName(SimInputFile), false, null, 5, 1000, null, false);
                            CommonMethods.FileMove(SimInputFile, Path.Combine(Path.GetDirectoryName(SimInputFile), Path.GetFileName(SimInputFile).Substring(NbLetters)), null, 5, 1000, seemSimLogger);
                        }
                    }
                    if (!summaryOutput)
                        simEngineInputFile = Path.Combine(Path.GetDirectoryName(simEngineInputFile), Path.GetFileName(simEngineInputFile).Substring(NbLetters));
                    if (createInputFilesOnly == true)
                        continue;

                    weatherFileName = getWeatherFileName(bldgdescName);

                    if (weatherFileName.Length == 0)
                    {
                        _logmsg = "Didn't find weather file for input file: " + bldgdescName;
                        log("SimMgrLogger", LogLevel.Error, _logmsg);
                        continue;
                    }
                    // A bare weather file name is resolved against the folder of the
                    // building-description file.
                    if (Path.GetDirectoryName(weatherFileName) == String.Empty)
                    {
                        weatherFileName = Path.GetDirectoryName(bldgdescName) + "\\" + weatherFileName;
                    }

                    if (!File.Exists(weatherFileName))
                    {
                        _logmsg = "Weather file not found. " + weatherFileName;
                        log("SimMgrLogger", LogLevel.Error, _logmsg);
                        continue;
                    }

                    // The converted file goes to the job's weather subfolder, e.g. "Denver.epw"
                    // becomes "<binDir>\weather\Denver.tm2".
                    bool convSuccess = ConvertEPWtoTMY2(weatherFileName, Path.Combine(_binDir, "weather", Path.GetFileNameWithoutExtension(weatherFileName) + ".tm2"));
                    if (!convSuccess)
                    {
                        _logmsg = "Error converting EPW to TMY2.";
                        log("SimMgrLogger", LogLevel.Error, _logmsg);
                        continue;
                    }

                    // Handlers are cleared each pass because simRunner is reused for every file;
                    // otherwise they would pile up.
                    simRunner.StdOutHandlers.Clear();
                    simRunner.ErrOutHandlers.Clear();
                    simRunner.ErrOutHandlers.Add(new DataReceivedEventHandler(multiErrOutEvent));
                    simRunner.ExitDelegate = new processExitDelegate(onSimProcessExit);

                    // Replaces every "inputs" in the full path, e.g. "...\seem_inputs.csv" becomes
                    // "...\seem_outputs.csv".
                    outputFile = simEngineInputFile.Replace("inputs", "outputs");
                    // Runs SEEM through cmd /C with the engine copy, bare input and output names,
                    // the quoted job folder and "nopause".
                    cmdLineArgsToBatFile = "/C " + simEngineExeProcName + " " + Path.GetFileName(simEngineInputFile) + " " + Path.GetFileName(outputFile) + " \"" + _binDir + "\\\" nopause";
                    e = new SimStatusEventArgs(Path.GetFileName(bldgdescName), CommonEnums.SimulationStatus.Running, simType.ToString(), simJobDirectory);
                    if (stateEventHandler != null)
                        stateEventHandler(this, e);

                    log("SimMgrLogger", LogLevel.Trace, "Start Simulation.");
                    // A failed run is only logged; control still falls through to PostProcess,
                    // which then decides whether the file counts as failed.
                    if (dying || !(simRunner.RunMultiOutputScript(_binDir, "cmd", cmdLineArgsToBatFile, false)))
                    {
                        if (dying == true) return;
                        _logmsg = "Failure running SEEM simulation. " + simEngineInputFile;
                        log("SimMgrLogger", LogLevel.Error, _logmsg);
                    }
                    log("SimMgrLogger", LogLevel.Trace, "End Simulation.");

                    // On failure the files are still preserved, so the raw output is kept, but no
                    // Success event is raised.
                    if (dying || !PostProcess(outputFile))
                    {
                        if (dying == true) return;
                        _logmsg = "Failure in postProcess(): " + simEngineInputFile;
                        log("SimMgrLogger", LogLevel.Error, _logmsg);
                        PreserveFiles(bldgdescName_abbrev, outputFile);
                        continue;
                    }

                    e = new SimStatusEventArgs(Path.GetFileName(bldgdescName), CommonEnums.SimulationStatus.Success, simType.ToString(), simJobDirectory);
                    // Files are copied back before the Success event is raised.
                    PreserveFiles(bldgdescName_abbrev, outputFile);
                    if (stateEventHandler != null)
                        stateEventHandler(this, e);


                }
                catch (NonFatalBEoptException e)
                {
                    simLogger.ErrorException(simJobDirectory + " | " + e.StackTrace, e);
                    _logmsg = "Error processing " + bldgdescName;
                    log("SimMgrLogger", LogLevel.Error, _logmsg);
                    try
                    {
                        Sim.killProcess(simRunner.TheProcessID);
                    }
                    catch (InvalidOperationException)
                    {
                        //this exception is no process is running - do nothing
                    }

                }
                catch (FatalBEoptException e)
                {
                    simLogger.ErrorException(simJobDirectory + " | " + e.Message, e);
                    _logmsg = "Exception fatal to the run thread. Aborting the thread.";
                    log("SimMgrLogger", LogLevel.Fatal, _logmsg);
                    break;
                }
                catch (Exception e)
                {
                    string msg = "Fatal exception processing " + bldgdescName + " Thread dir: " + simJobDirectory;
                    FatalBEoptException ex = new FatalBEoptException(msg, e);
                    throw ex;
                }

            } while (bldgdescFileNames.Count > 0);

            this.runnerFinished(simJobDirectory);
        }

        /// <summary>
        /// Swaps the extension for the error extension, e.g. "C:\a\b.csv" becomes "C:\a\b" plus
        /// FileExts[FileExtError]; when that slot is null, as initSimEngine leaves it,
        /// concatenation adds nothing and the result is "C:\a\b".
        /// </summary>
        protected string ErrorFileName(string name)
        {
            try
            {
                string outputErrorFile = Path.Combine(Path.GetDirectoryName(name), Path.GetFileNameWithoutExtension(name));
                outputErrorFile = outputErrorFile + sim.FileExts[(int)FileExt.FileExtError];
                return outputErrorFile;
            }
            catch (Exception e)
            {
                seemSimLogger.Error(simJobDirectory + " | " + e.Message, e);
                throw e;
            }
        }

        /// <summary>
        /// Copies results into inputDataDirectory under the building prefix, e.g. "house1" with
        /// "seem_outputs.csv" gives "house1seem_outputs.csv"; it does nothing when summaryOutput is
        /// set.
        /// </summary>
        private void PreserveFiles(string bldgdescName_abbrev, string outputFile)
        {
            try
            {
                if (summaryOutput)
                    return;
                if (File.Exists(outputFile))
                    CommonMethods.FileCopy(outputFile, Path.Combine(inputDataDirectory, bldgdescName_abbrev + System.IO.Path.GetFileName(outputFile)), true, null, 5, 1000, null, false);

                // Every hourly file is copied to the same "<prefix>_all.csv" target with overwrite
                // on, so if several match, the last one copied remains.
                foreach (string file in GetHourlyOutputFilenames())
                {
                    if (File.Exists(file))
                        CommonMethods.FileCopy(file, Path.Combine(inputDataDirectory, bldgdescName_abbrev + "_all.csv"), true, null, 5, 1000, null, false);
                }
            }
            catch (Exception e)
            {
                simLogger.ErrorException(simJobDirectory + " | " + e.Message, e);
                throw e;
            }
        }

        /// <summary>
        /// Runs once per building before preprocessing, and depends on bldgdescName and _binDir
        /// already being set.
        /// </summary>
        public override bool Cleanup()
        {
            log("SimMgrLogger", LogLevel.Trace, "Start Cleanup()");
            try
            {
                // Indices come from the FileExt enum; slots that initSimEngine does not fill are
                // null, so their entries yield the bare base name.
                string[] outputFiles = { sim.FileExts[(int)FileExt.FileExtInput], sim.FileExts[(int)FileExt.FileExtOutput], sim.FileExts[(int)FileExt.FileExtError], sim.FileExts[(int)FileExt.FileExtInput2] };
                string outputFile = Path.GetFileNameWithoutExtension(bldgdescName);
                // Maps the building file into the output tree, e.g. "D:\in\sub\house1.xml" with
                // input "D:\in" and output "D:\out" gives "D:\out\sub\house1".
                outputFile = Path.GetDirectoryName(bldgdescName.Replace(inputDataDirectory, outputDataDirectory)) + "\\" + outputFile;
                foreach (string ext in outputFiles)
                    if (CommonMethods.FileDeleteIfExists(outputFile + ext, null, 5, 1000, seemSimLogger) == false)
                        return false;
                // Directory.GetFiles is not recursive, so the app and weather subfolders and the
                // engine copy inside app survive.
                foreach (string f in (Directory.GetFiles(_binDir)))
                    if (CommonMethods.FileDeleteIfExists(f, null, 5, 1000, seemSimLogger) == false)
                        throw new MELTEBEX.BEopt.BEoptCommon.FatalBEoptException("Error in CleanLocalSimDir(). Bailing from this thread.");

            }
            catch (Exception e)
            {
                simLogger.ErrorException(simJobDirectory + " | " + e.Message, e);
                throw e;
            }

            return true;
        }

        /// <summary>
        /// Only the input, output and hourly slots (indices 0, 3 and 4) get ".csv"; every other
        /// FileExts slot stays null.
        /// </summary>
        public override void initSimEngine(string simEngineDirectory)
        {
            sim = new SimEngine();
            sim.ExePath = simEngineDirectory;
            sim.ExeFile = "app\\SEEM" + RequiredVersion + ".exe";
            sim.FileExts[(int)FileExt.FileExtInput] = ".csv";
            sim.FileExts[(int)FileExt.FileExtOutput] = ".csv";
            sim.FileExts[(int)FileExt.FileExtHourly] = ".csv";
        }
    }

    public class SimEngine
    {
        public enum SimEngineType { DOE2, EnergyPlus, CSE, SEEM };
        public string ExePath { get; set; }
        public string ExeFile { get; set; }
        public string[] FileExts { get; set; }
        public string hourlyOutputName1 { get; set; }
        public string hourlyOutputName2 { get; set; }
        public string hourlyOutputName3 { get; set; }
        public SimEngine()
        {
            // The array has 19 slots while FileExt defines 10 values, so every enum index fits.
            FileExts = new string[19];
        }

    }

    /// <summary>
    /// The order of these members fixes the FileExts index used for each kind of file, e.g.
    /// FileExtInput is 0 and FileExtError is 7.
    /// </summary>
    enum FileExt { FileExtInput, FileExtLog, FileExtIntermediate, FileExtOutput, FileExtHourly, FileExtHourly2, FileExtStatus, FileExtError, FileExtInput2, FileExtHourly3 };


}
