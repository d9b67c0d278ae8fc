/*
 * Runs DOE-2.2 building simulations for one worker. It first builds a private copy of the engine
 * under the job folder, then loops: take the next building description from the list, build
 * DOEINPUT.inp, convert the building's weather file to the engine's binary format, run the DOE22
 * batch file, and copy the renamed outputs into the output tree. initSimEngine must run first,
 * because it fills sim with the batch name, file extensions and hourly output names that the other
 * methods read. RunSim sets _binDir and the unique DOEBDL/DOESIM names before CopySimFiles, which
 * renames the executables and rewrites the batch file to call them. Two static locks coordinate
 * instances: one guards taking names from the building list, the other serialises weather
 * conversion.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using System.Threading;
using System.Linq;
using System.Diagnostics;
using System.Data.SQLite;

using MELTEBEX.BEopt.BEoptCommon;

using NLog;

namespace MELTEBEX.BEopt.SimMgrNS
{	
	/// <summary>
	/// This class defines the Doe2Sim class
	/// </summary>
    public class Doe2Sim : Sim
    {
        /// <summary>
        /// Static, so every Doe2Sim instance in the process serialises on it while RunSim checks
        /// and removes the first entry of bldgdescFileNames.
        /// </summary>
        static object bldgFileNamesLock = new Object();
        /// <summary>
        /// Static lock held by createBinFromEPW for the whole EPW-to-BIN conversion, so only one
        /// instance in the process runs that sequence at a time.
        /// </summary>
        static object procLock = new Object();
        /// <summary>
        /// isValidVersion compares this against the BUGFIXES-*.PDF name in the engine's docs
        /// folder, and RunSim quotes it in its version warning.
        /// </summary>
        public static string RequiredVersion = "48n";
        static Logger doeSimLogger = LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Name of the engine's executable subfolder, relative both to sim.ExePath and to _binDir.
        /// CopySimFiles may replace it, and later the engine command line and the weather
        /// conversion use the replaced value.
        /// </summary>
        string exent_dir = "exent";
		
		public Doe2Sim() : base() {
		}

        private string _logmsg;
        /// <summary>
        /// _DOEBDL and _DOESIM hold DOEBDL/DOESIM plus simJobDirectory. RunSim sets them before
        /// CopySimFiles, which renames the copied executables to these names and rewrites the batch
        /// file to call them.
        /// </summary>
        private string _DOEBDL;
        private string _DOESIM;
        /// <summary>
        /// Source weather path that the cached DOEWTHR.bin was built from; it is set only after the
        /// new BIN file has been moved into place.
        /// </summary>
        private string _binSourceWeather;
        /// <summary>
        /// Static and shared by all instances; UpdateEnvVars fills it once, and it is passed as the
        /// environment to every script run.
        /// </summary>
        static System.Collections.Generic.IDictionary<string, string> envvars = new System.Collections.Generic.Dictionary<string, string>();

        /// <summary>
        /// Returns true when a DOC* subfolder of simDir holds a BUGFIXES-&lt;version&gt;.PDF whose
        /// converted version compares equal to RequiredVersion. Both strings convert the same way:
        /// the first letter from A to Z (checked in alphabet order) found in the string becomes a
        /// period plus its ASCII code, and the rest is cut off. For 48n: uppercase 48N, N has code
        /// 78 at index 2, so the result is 48.78, cut to length 2+2+1 = 5. Errors are logged and
        /// rethrown.
        /// </summary>
        public static bool isValidVersion(string simDir)
        {
            try
            {
                // Listing of valid bugfixes notes to check for
                string[] bugfixes = new string[] { "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M",
                                              "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z" };

                // Loop over all directories in the simulation engine
                foreach (string dir in System.IO.Directory.GetDirectories(simDir))
                {
                    // Check for the docs directory
                    if (System.IO.Path.GetFileName(dir).ToUpper().StartsWith("DOC"))
                    {
                        // Loop over all files in the docs directory
                        foreach (string file in System.IO.Directory.GetFiles(dir))
                        {
                            // Store just the file name in uppercase
                            string filename = System.IO.Path.GetFileName(file).ToUpper();

                            // Check whether this is a BUGFIXES .pdf file
                            if (filename.StartsWith("BUGFIXES-") && filename.EndsWith(".PDF"))
                            {
                                // Remove the beginning of the filename
                                filename = filename.Replace("BUGFIXES-", "");

                                // Remove the .pdf extension
                                filename = filename.Replace(".PDF", "");

                                // Loop over all valid bugfixes
                                foreach (string bugfix in bugfixes)
                                {
                                    // If the bugfix is part of the filename
                                    if (filename.Contains(bugfix))
                                    {
                                        // i marks where the letter sits. The cut below keeps the i
                                        // characters before it, the period and the code's digits,
                                        // so anything after the letter is dropped.
                                        int i = filename.IndexOf(bugfix);

                                        // Replace the bugfix with a period and its corresponding ASCII character value and cut off the remainder of the string
                                        filename = filename.Replace(bugfix, "." + (int)System.Convert.ToChar(bugfix)).Substring(0, i + ((int)System.Convert.ToChar(bugfix)).ToString().Length + 1);

                                        // Only one letter is converted per string; a version with
                                        // no letter is compared as it stands.
                                        break;
                                    }
                                }

                                // Store the required sim version in uppercase
                                string userver = RequiredVersion.ToUpper();

                                // Loop over all valid bugfixes
                                foreach (string bugfix in bugfixes)
                                {
                                    // If the bugfix is part of the filename
                                    if (userver.Contains(bugfix))
                                    {
                                        // Same conversion applied to RequiredVersion, so both
                                        // sides are in the same numeric form before comparison.
                                        int i = userver.IndexOf(bugfix);

                                        // Replace the bugfix with a period and its corresponding ASCII character value and cut off the remainder of the string
                                        userver = userver.Replace(bugfix, "." + (int)System.Convert.ToChar(bugfix)).Substring(0, i + ((int)System.Convert.ToChar(bugfix)).ToString().Length + 1);

                                        break;
                                    }
                                }

                                // A result of 0 from CommonMethods.CompareVersions counts as a
                                // match, and the first matching file ends the search.
                                if (CommonMethods.CompareVersions(userver, filename) == 0)
                                {

                                    return true;
                                }
                            }
                        }
                    }
                }

                // Reached when simDir has no DOC* folder, or when none of its BUGFIXES PDFs
                // matches.
                return false;
            }
            catch (Exception ex)
            {
                doeSimLogger.ErrorException(ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
		/// This function terminates any running processes.
		/// </summary>
		/// <returns>bool</returns>		
		public override bool Stop()
		{
			// Each runner is killed only while it reports running and its process has not exited.
			// sr runs the weather conversion and simRunner runs the DOE22 batch file; RunSim
			// creates both, and the null checks cover a call before that.
			try {
                if (sr != null && sr.IsRunning && !sr.TheProcessHasExited) {
					Sim.killProcess(sr.TheProcessID);
					
				}
                if (simRunner != null && simRunner.IsRunning && !simRunner.TheProcessHasExited)
                {
					Sim.killProcess(simRunner.TheProcessID);
				}
				// Returns true whether or not a process was killed; a failure in killProcess is
				// logged and rethrown.
				return true;
			} catch(System.Exception ex) {
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
				throw ex;
			}
		}
		
		/// <summary>
		/// Returns the three hourly file paths in the job's bin folder, using the names set in
		/// initSimEngine; the paths depend on _binDir, which RunSim sets.
		/// </summary>
		public override System.Collections.Generic.IList<string> GetHourlyOutputFilenames()
		{
			try {
				System.Collections.Generic.IList<string> sublist1 = new System.Collections.Generic.List<string>();
				sublist1.Add(System.IO.Path.Combine(this._binDir, sim.hourlyOutputName1));
				sublist1.Add(System.IO.Path.Combine(this._binDir, sim.hourlyOutputName2));
                sublist1.Add(System.IO.Path.Combine(this._binDir, sim.hourlyOutputName3));
				return sublist1;
			} catch(System.Exception ex) {
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
				throw ex;
			}
		}
		
		private string GetSimulationErrorMessages(string error_file)
		{
			try
			{
				if(!System.IO.File.Exists(error_file))
					return string.Empty;
				string[] lines = System.IO.File.ReadAllLines(error_file);
				int line_no = 0;
				foreach(string line in lines)
				{
					line_no++;
					if(line.StartsWith("*ERROR*****"))
					{
						string error = line.Replace("*ERROR*****", "");
						error = error.Replace("=", "");
						error = error.Replace("*", "");
						error = error.Trim();
						// A marker line with nothing else on it is skipped, so the search goes on
						// to the next error line.
						if(error.Length > 0) {
							return "Error: Line " + line_no.ToString() + ": " + error;
						}
					}
				}
				return String.Empty;
			}
			catch(System.Exception ex)
			{
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
				throw ex;
			}
		}

        /// <summary>
        /// Setup, then one building per loop pass until the building list is empty. Each pass
        /// cleans old outputs, builds the input, resolves and converts weather, runs the engine,
        /// then renames, post-processes and copies the outputs. Most step failures log and move on
        /// to the next building. A NonFatalBEoptException kills the engine and cleans up; a
        /// FatalBEoptException ends the loop; any other exception is wrapped as fatal and thrown.
        /// runnerFinished runs after a normal or broken loop, but not on a dying return or an
        /// escaping exception.
        /// </summary>
        public override void RunSim()
        {
            // Fresh runners on each call: sr handles the weather conversion and simRunner the
            // engine, and Stop kills whichever of the two is running.
            sr = new ScriptRunner();
            simRunner = new ScriptRunner();

            try
            {          
                // Check if the required version of DOE-2 is being used
                if (!Doe2Sim.isValidVersion(sim.ExePath))
                {
                    // The version check only warns; the run goes on with the directory given.
                    string warning = string.Empty;

                    // Check if a required version was specified
                    if (!String.IsNullOrEmpty(Doe2Sim.RequiredVersion))
                    {
                        warning = "BEopt requires DOE-2.2 version " + Doe2Sim.RequiredVersion + ". ";
                    }

                    warning += "The specified DOE-2.2 directory does not appear to be valid and may result in errors.";

                    log("SimMgrLogger", NLog.LogLevel.Warn, warning);
                }

                // Per-job working folder. The DOEBDL/DOESIM names must be set before CopySimFiles
                // uses them; for simJobDirectory 3 they are DOEBDL3 and DOESIM3.
                _binDir = Path.Combine(simProjsDirectory, simJobDirectory);
                _DOEBDL = "DOEBDL" + simJobDirectory;
                _DOESIM = "DOESIM" + simJobDirectory;

                //copy simulation engine binaries
                CopySimFiles();
            }
            catch (System.Exception e)
            {
                // Setup failures are outside the loop's catch blocks, so they leave RunSim as
                // fatal without calling runnerFinished.
                FatalBEoptException fex = new FatalBEoptException("Fatal exception processing  Thread dir: " + simJobDirectory, e);
                throw fex;
            }

            SimStatusEventArgs failedargs;
            do
            {
                try
                {
                    // Checked at the top of each pass: PauseAsNecessary may hold the thread, and a
                    // dying worker returns at once without calling runnerFinished.
                    base.PauseAsNecessary();

                    if (dying) return;

                    // The next name is taken from the front of bldgdescFileNames. Holding the
                    // static lock makes the count check and the removal one step across Doe2Sim
                    // instances.
                    bldgdescName = "";
                    //get the next input file from the list
                    bool lockTaken = false;
                    try
                    {
                        System.Threading.Monitor.Enter(bldgFileNamesLock, ref lockTaken);
                        if (bldgdescFileNames.Count > 0)
                        {
                            bldgdescName = bldgdescFileNames[0];
                            bldgdescFileNames.RemoveAt(0);
                        }
                        else
                        {
                            // Inside a do-while, continue jumps to the Count test, which is now
                            // false, so the loop ends; the finally block still releases the lock.
                            continue;
                        }
                    }
                    finally
                    {
                        if (lockTaken) System.Threading.Monitor.Exit(bldgFileNamesLock);
                    }
                    // Drops the last four characters of the file name, so a name like case1.xml
                    // gives case1.
                    this.bldgdescName_abbrev = Path.GetFileName(bldgdescName).Remove(Path.GetFileName(bldgdescName).Length - 4);
                    //raise an event
                    SimStatusEventArgs args = new SimStatusEventArgs(Path.GetFileName(bldgdescName), CommonEnums.SimulationStatus.idle, simType.ToString(), simJobDirectory, null);

                    if (stateEventHandler != null)
                    {
                        stateEventHandler(this, args);
                    }
                    // Exit handler for the weather-conversion runner, set again on each pass.
                    sr.ExitDelegate = new processExitDelegate(onProcessExit);

                    // Deletes this building's earlier outputs from the output tree and empties
                    // bin\Outputs before anything new is written there. A false result ends the
                    // worker through the fatal catch.
                    if (!Cleanup())
                    {
                        throw new FatalBEoptException("Error in Cleanup(). Bailing from this thread.");
                    }

                    //set the input file as the simulation INPUT file ("doeinput" + pathextensions)
                    this.simEngineInputFile = "DOEINPUT" + this.sim.FileExts[0];

                    // Every building's input goes to the same path, bin\Outputs\DOEINPUT.inp;
                    // renameDOEOutputFiles later gives the outputs the building's name.
                    simEngineInputFile = Path.Combine(this._binDir, "Outputs", simEngineInputFile);

                    //PreProcess (build each INPUT)
                    if (dying || !PreProcess(bldgdescName, this.simEngineInputFile))
                    {                        
                        // dying is checked before and after PreProcess, so a stop request either
                        // skips the work or returns without logging a failure.
                        if (dying) return;

                        _logmsg = "Failure in preProcess(): " + bldgdescName;
			            log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                        continue;
                    }
					
					// Copy the input file to the outputs
					if(!summaryOutput) {
						// Copies the built input into outputDataDirectory under the building's
						// name with the .inp extension; skipped for summary output.
						CommonMethods.FileCopy(this.simEngineInputFile, Path.Combine(outputDataDirectory, Path.GetFileNameWithoutExtension(bldgdescName) + this.sim.FileExts[0]), true, (SQLiteConnection)null, 5, 1000, doeSimLogger, false);
					}
					
					// If creating input files only, continue loop
                    if (createInputFilesOnly) continue;

                    // An empty weather name, a missing file or a failed conversion (which logs
                    // inside createBinFromEPW) each skip to the next building.
                    weatherFileName = getWeatherFileName(bldgdescName);

                    if (weatherFileName.Length == 0 ) {
                        _logmsg = "Didn't find weather file for input file: " + bldgdescName;
			            log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                        continue;
                    }

                    // A bare file name is taken relative to the building file's folder:
                    // weather.epw with C:\in\case1.xml becomes C:\in\weather.epw.
                    if (Path.GetDirectoryName(weatherFileName) == String.Empty) {
                        weatherFileName = Path.Combine(Path.GetDirectoryName(bldgdescName), weatherFileName);
                    }
                    
                    if (!File.Exists(weatherFileName))
                    {
                        _logmsg = "Weather file not found. " + weatherFileName;
			            log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                        continue;
                    }

                    // Replaces the source path with the converted bin\weather\DOEWTHR.bin, or with
                    // an empty string on failure.
                    weatherFileName = createBinFromEPW(weatherFileName);

                    if ( string.IsNullOrEmpty( weatherFileName ) )
                    {
                        continue;
                    }
					
                    // inp and wthr are the extensionless names DOEINPUT and DOEWTHR, in the form
                    // the batch file is given them.
                    string inp = Path.GetFileNameWithoutExtension(simEngineInputFile);
					
					string wthr = Path.GetFileNameWithoutExtension(weatherFileName);


                    // Handlers are reset each pass, so repeated runs do not stack stderr handlers.
                    simRunner.StdOutHandlers.Clear();
                    simRunner.ErrOutHandlers.Clear();
                    simRunner.ErrOutHandlers.Add(new DataReceivedEventHandler(this.multiErrOutEvent));
                    simRunner.ExitDelegate = new processExitDelegate(onSimProcessExit);

                    args = new SimStatusEventArgs(Path.GetFileName(bldgdescName), CommonEnums.SimulationStatus.Running, simType.ToString(), simJobDirectory, null);
                    if (stateEventHandler != null)
                    {
                        stateEventHandler(this, args);
                    }

                    string cmd = "cmd";
                    // Runs the batch file through cmd /C with the exe folder, the input path
                    // relative to _binDir and the weather name, for example /C "DOE22.BAT" exent
                    // Outputs\DOEINPUT DOEWTHR.
                    string args_run = "/C \"" + this.sim.ExeFile + "\" " + exent_dir + " " + Path.Combine("Outputs", inp) + " " + wthr;
                    if (CommonMethods.RunningOnUnix)
                    {
                        args_run = cmd + " " + args_run;
                        cmd = winePath;
                        UpdateEnvVars();
                    }
                    log("SimMgrLogger", NLog.LogLevel.Trace, "Start Simulation.");
                    
                    // A failed engine run is only logged. The pass still renames and
                    // post-processes, and a missing output file is detected afterwards.
                    if (dying || !simRunner.RunMultiOutputScript(_binDir, cmd, args_run, false, envvars))
                    {
                        if (dying) return;

                        _logmsg = "Error running {0}." + this.sim.ExeFile;
						log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                    }
                    log("SimMgrLogger", NLog.LogLevel.Trace, "End Simulation.");
                    
                    // Renames DOEINPUT.* in bin\Outputs to the building's base name, so this
                    // building's outputs carry its name.
                    renameDOEOutputFiles(this.simEngineInputFile, bldgdescName);
					string simOutputFile = OutputFileName(bldgdescName, "Outputs", "");

                    //PostProcess
                    if (dying || !PostProcess(simOutputFile))
                    {
                        // After a PostProcess failure, whatever outputs exist are still preserved,
                        // and the loop moves on without raising a status event.
                        if (dying) return;

                        _logmsg = "Failure in postProcess(): " + simEngineInputFile;
			            log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);

						this.PreserveFiles(bldgdescName);
						
                        continue;
                    }

                    // failedargs is used only when the output file is absent and the error file
                    // holds an error line.
                    failedargs = new SimStatusEventArgs(Path.GetFileName(bldgdescName), CommonEnums.SimulationStatus.failed, simType.ToString(), simJobDirectory, null);
				
                    // When the output file is absent, the first error line from the file named by
                    // ErrorFileName (the .bdl listing) is passed to HandleError.
                    if (!File.Exists(simOutputFile))
                    {
                        string errmsg = GetSimulationErrorMessages(this.ErrorFileName(simOutputFile));
						
                        if (!string.IsNullOrEmpty(errmsg))
                        {
                            this.HandleError(failedargs, errmsg);
                        }
                    }

                    // Outputs are copied to the output tree whether or not an error was reported.
                    this.PreserveFiles(bldgdescName);

                    // Raise Event that we are done with this simulation
                    if (stateEventHandler != null) {
                        stateEventHandler(this, new SimStatusEventArgs(Path.GetFileName(bldgdescName), CommonEnums.SimulationStatus.Successful, simType.ToString(), simJobDirectory, null));
                    }

                    
                }
                catch (NonFatalBEoptException e)
                {
                    doeSimLogger.ErrorException(simJobDirectory + " | " + e.StackTrace, e);

                    _logmsg = "Error processing " + bldgdescName;

			        log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);

                    // Make sure the simulation engine has been terminated
                    try
                    {
                        // Kills the engine in case it is still running; the
                        // InvalidOperationException thrown for an already-exited process is
                        // ignored.
                        Sim.killProcess(this.simRunner.TheProcessID);
                    }
                    catch (System.InvalidOperationException) { /* Process already exited */ }

                    // If this Cleanup also returns false, the worker stops; otherwise the loop
                    // goes on to the next building.
                    if (!Cleanup())
                    {
                        log("SimMgrLogger", NLog.LogLevel.Error, "Unrecoverable Cleanup() error. Terminating this thread.");

                        break;
                    }
                }
                catch (FatalBEoptException e) 
                {
                    doeSimLogger.ErrorException(simJobDirectory + " | " + e.Message, e);

                    _logmsg = "Exception fatal to the run thread. Aborting the thread.";

			        log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);

                    // Fatal errors end the loop but still reach runnerFinished below.
                    break;
                }
                catch (System.Exception ex)
                {
                    FatalBEoptException fex = new FatalBEoptException("Fatal exception processing " + bldgdescName + " Thread dir: " + simJobDirectory, ex);
                    throw fex;
                }
            } while (bldgdescFileNames.Count > 0);

            // Reached when the list is empty or the loop broke out.
            runnerFinished(simJobDirectory);

            return;
        }

        #region "Helper Functions"
        /// <summary>
        /// Swaps the .sim extension for the error-file one (.bdl here): C:\bin\3\Outputs\case1.sim
        /// becomes C:\bin\3\Outputs\case1.bdl. It removes as many characters as FileExts[3] has, so
        /// the name must end with an extension of that length.
        /// </summary>
        protected string ErrorFileName(string name)
		{
			try {
				string theName = name.Remove(name.Length - this.sim.FileExts[3].Length);
				theName += this.sim.FileExts[7];
				return theName;
			} catch(System.Exception ex) {
                doeSimLogger.Error(simJobDirectory + " | " + ex.Message, ex);
				throw ex;
			}
		}
		
		/// <summary>
		/// Builds the worker's private engine copy in _binDir: the Inputs, Outputs, Inputs\weather
		/// and weather folders, the top-level files of the engine folder and of its CommandLine
		/// folder, and the executable folder. Returns true or throws; a missing engine folder is
		/// fatal.
		/// </summary>
		public override bool CopySimFiles()
		{
			try {
				log("SimMgrLogger", NLog.LogLevel.Trace, "Start CopySimFiles.");

                //create bin dir
                CommonMethods.MkDirIfNotExists(this._binDir, 5, 1000, doeSimLogger);

                //create input and output dir
                CommonMethods.MkDirIfNotExists(Path.Combine(this._binDir, "Inputs"), 5, 1000, doeSimLogger);
                CommonMethods.MkDirIfNotExists(Path.Combine(this._binDir, "Outputs"), 5, 1000, doeSimLogger);
                CommonMethods.MkDirIfNotExists(Path.Combine(this._binDir, "Inputs", "weather"), 5, 1000, doeSimLogger);
                CommonMethods.MkDirIfNotExists(Path.Combine(this._binDir, "weather"), 5, 1000, doeSimLogger);

				//copy files from sim engine to the bin dir
                if (System.IO.Directory.Exists(this.sim.ExePath))
                {
                    foreach (System.String s in System.IO.Directory.GetFiles(this.sim.ExePath))
                    {
                        // Files from both folders go flat into _binDir, so a CommandLine file with
                        // the same name as a top-level file goes to the same destination.
                        CommonMethods.FileCopy(s, Path.Combine(this._binDir, Path.GetFileName(s)), true, (SQLiteConnection)null, 5, 1000, doeSimLogger, false);
                    }
                    //copy the CommandLine dir as well, if present
                    if (System.IO.Directory.Exists(Path.Combine(this.sim.ExePath, "CommandLine")))
                    {
                        foreach (System.String s in System.IO.Directory.GetFiles(Path.Combine(this.sim.ExePath, "CommandLine")))
                        {
                            CommonMethods.FileCopy(s, Path.Combine(this._binDir, Path.GetFileName(s)), true, (SQLiteConnection)null, 5, 1000, doeSimLogger, false);
                        }
                    }
                    //don't need the old hourly outputs
                    CommonMethods.FileDeleteIfExists(Path.Combine(this._binDir, this.sim.hourlyOutputName1), (SQLiteConnection)null, 5, 1000, doeSimLogger);
                    CommonMethods.FileDeleteIfExists(Path.Combine(this._binDir, this.sim.hourlyOutputName2), (SQLiteConnection)null, 5, 1000, doeSimLogger);
                    CommonMethods.FileDeleteIfExists(Path.Combine(this._binDir, this.sim.hourlyOutputName3), (SQLiteConnection)null, 5, 1000, doeSimLogger);

                    //get the location of the exe files in the sim engine
					if( !System.IO.Directory.Exists(Path.Combine( this.sim.ExePath, exent_dir )) )
					{
                    	// When ExePath has no folder named by exent_dir, the last folder that
                    	// starts with EXE and does not end with .REF, in enumeration order, is
                    	// used. The choice stays in the instance field for RunSim and the weather
                    	// conversion. If none exists, exent_dir keeps its value, and the GetFiles
                    	// below throws.
                    	foreach (string d in System.IO.Directory.GetDirectories(this.sim.ExePath))
                    	{
                            string dirName = Path.GetFileName(d);
							if (dirName.ToUpper().StartsWith("EXE") && !dirName.ToUpper().EndsWith(".REF"))
	                        {
								this.exent_dir = dirName;
							}
						}
					}

                    CommonMethods.MkDirIfNotExists(Path.Combine(this._binDir, exent_dir), 5, 1000, doeSimLogger);

                    foreach (System.String s in System.IO.Directory.GetFiles(Path.Combine(this.sim.ExePath, exent_dir)))
                    {
                        string fName = Path.GetFileName(s);
                        string s1 = Path.Combine(this._binDir, exent_dir, fName);
 
                        //Regular copy
                        CommonMethods.FileCopy(s, s1, true, (SQLiteConnection)null, 5, 1000, doeSimLogger, false);

                    }
                    //rename doebdl.exe and doesim.exe to something unique, so we don't step on already running sim processes
                    CommonMethods.FileMove(Path.Combine(this._binDir, exent_dir, "DOEBDL.EXE"), Path.Combine(this._binDir, exent_dir, "DOEBDL" + this.simJobDirectory + ".EXE"), (SQLiteConnection)null, 5, 1000, doeSimLogger);
                    CommonMethods.FileMove(Path.Combine(this._binDir, exent_dir, "DOESIM.EXE"), Path.Combine(this._binDir, exent_dir, "DOESIM" + this.simJobDirectory + ".EXE"), (SQLiteConnection)null, 5, 1000, doeSimLogger);

                    // Adjust the DOE22.BAT file to use the new executables
                    StreamReader sr = new StreamReader(Path.Combine(this._binDir, this.sim.ExeFile));
                    // Here sr is a local StreamReader that hides the ScriptRunner field for the
                    // rest of this block.
                    string contents = sr.ReadToEnd();
                    sr.Close();
                    // Removes the fixed c:\doe22\ doedir setting and every %doedir% use, then
                    // points doebdl and doesim references, with or without %doever%, at the
                    // renamed executables. With job folder 3, %doever%doesim becomes
                    // %doever%DOESIM3 and doebdl.exe becomes DOEBDL3.exe.
                    contents = Regex.Replace(contents, "set doedir=c:\\\\doe22\\\\", "");
                    contents = Regex.Replace(contents, "%doedir%", "");
                    contents = Regex.Replace(contents, "%doever%doebdl", "%doever%" + _DOEBDL, RegexOptions.IgnoreCase);
                    contents = Regex.Replace(contents, "%doever%doesim", "%doever%" + _DOESIM, RegexOptions.IgnoreCase);
                    contents = Regex.Replace(contents, "doebdl.exe", _DOEBDL + ".exe", RegexOptions.IgnoreCase);
                    contents = Regex.Replace(contents, "doesim.exe", _DOESIM + ".exe", RegexOptions.IgnoreCase);
                    // The batch file in _binDir is rewritten with the edited contents.
                    StreamWriter sw = CommonMethods.NewStreamWriter(Path.Combine(this._binDir, this.sim.ExeFile), false, 5, 1000, doeSimLogger);
                    sw.Write(contents);
                    sw.Close();
                }
                else
                {
                    FatalBEoptException breakEx = new FatalBEoptException("Unable to create DOE2 sim environment.");
                    throw breakEx;
                }
			} catch(System.Exception ex) {
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
				throw ex;
			}
			return true;
		}
		
		/// <summary>
		/// Moves each DOEINPUT output in bin\Outputs to the building's base name, for the .inp,
		/// .bdl, .sim, .log, _1.dat and _2.dat extensions; absent files are skipped. Both names
		/// lose their last four characters before the extension is added, so with C:\in\case1.xml,
		/// Outputs\DOEINPUT.sim becomes Outputs\case1.sim.
		/// </summary>
		private void renameDOEOutputFiles(string currentName, string newName)
		{
			try {
				string theName;
				string newfile;
				string[] exts = new string[] {this.sim.FileExts[0], this.sim.FileExts[2], this.sim.FileExts[3], this.sim.FileExts[1], this.sim.FileExts[4], this.sim.FileExts[5]};
				foreach(string e in exts)
				{
					theName = Path.GetFileName(currentName);
					theName = theName.Remove(theName.Length - 4) + e;
					theName = Path.Combine(this._binDir, "Outputs", theName);
					
					newfile = Path.GetFileName(newName);
					newfile = newfile.Remove(newfile.Length - 4) + e;
					newfile = Path.Combine(this._binDir, "Outputs", newfile);
					if( File.Exists(theName) ) CommonMethods.FileMove(theName, newfile, (SQLiteConnection)null, 5, 1000, doeSimLogger);
				}
			} catch(System.Exception ex) {
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
				throw ex;
			}
		}

		/// <summary>
		/// Copies this building's outputs to the folder that mirrors the building file's folder
		/// under outputDataDirectory. The folder comes from the bldgdescName field and the file
		/// names come from name. Skipped for summary output.
		/// </summary>
		private void PreserveFiles(string name)
		{
			try {
				if(summaryOutput) return;
				
				string theName;
				string destName;
				string dir = Path.GetDirectoryName(bldgdescName.Replace(inputDataDirectory, outputDataDirectory));
				
				string[] exts = new string[] {this.sim.FileExts[2], this.sim.FileExts[3], this.sim.FileExts[1], this.sim.FileExts[4], this.sim.FileExts[5]};
				
				// The .bdl, .sim, .log, _1.dat and _2.dat files named after the building in
				// bin\Outputs are copied when present.
				foreach( string e in exts ) {
					destName = Path.GetFileNameWithoutExtension(name) + e;
					theName = Path.Combine(this._binDir, "Outputs", destName);
					destName = Path.Combine(dir, destName);
					if( File.Exists(theName) ) {
						CommonMethods.FileCopy(theName, destName, true, (SQLiteConnection)null, 5, 1000, doeSimLogger, false);
					}
				}
					
				// The engine's hourly files in the bin root are then copied as _1.dat, _2.dat and
				// _3.dat. The first two go to the same destination names as the _1.dat and _2.dat
				// copies above.
				destName = Path.GetFileNameWithoutExtension(name) + this.sim.FileExts[4];
				theName = Path.Combine(this._binDir, this.sim.hourlyOutputName1);
				destName = Path.Combine(dir, destName);
				if( File.Exists(theName) ) {
					CommonMethods.FileCopy(theName, destName, true, (SQLiteConnection)null, 5, 1000, doeSimLogger, false);
				}

				destName = Path.GetFileNameWithoutExtension(name) + this.sim.FileExts[5];				
				theName = Path.Combine(this._binDir, this.sim.hourlyOutputName2);
				destName = Path.Combine(dir, destName);
				if( File.Exists(theName) ) {
					CommonMethods.FileCopy(theName, destName, true, (SQLiteConnection)null, 5, 1000, doeSimLogger, false);
				}

				destName = Path.GetFileNameWithoutExtension(name) + this.sim.FileExts[9];				
				theName = Path.Combine(this._binDir, this.sim.hourlyOutputName3);
				destName = Path.Combine(dir, destName);
				if( File.Exists(theName) ) {
					CommonMethods.FileCopy(theName, destName, true, (SQLiteConnection)null, 5, 1000, doeSimLogger, false);
				}
			} catch(System.Exception ex) {
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
				throw ex;
			}
		}

        /// <summary>
        /// Prepares for a building: deletes its .bdl, .sim, .log, _1.dat and _2.dat from its
        /// mirrored output folder, then deletes and recreates bin\Outputs. Returns false if any
        /// file deletion fails and throws FatalBEoptException if Outputs cannot be deleted. It
        /// relies on bldgdescName already being set.
        /// </summary>
        public override bool Cleanup()
        {
			log("SimMgrLogger", NLog.LogLevel.Trace, "Start Cleanup()");
			
			try {
				string[] exts = new string[] {this.sim.FileExts[2], this.sim.FileExts[3], this.sim.FileExts[1], this.sim.FileExts[4], this.sim.FileExts[5]};
				string name = Path.GetFileNameWithoutExtension(bldgdescName);
				// Maps the building file into the output tree by replacing inputDataDirectory with
				// outputDataDirectory in its path: C:\in\a\case1.xml with input C:\in and output
				// C:\out gives C:\out\a\case1.
				name = Path.Combine( Path.GetDirectoryName(bldgdescName.Replace(inputDataDirectory, outputDataDirectory)), name );
				
				foreach( string ext in exts ) {
					if( !CommonMethods.FileDeleteIfExists(name + ext, (SQLiteConnection)null, 5, 1000, doeSimLogger) )
						return false;
				}
				
				string outdir = Path.Combine(this._binDir, "Outputs");
				if(!this.DeleteLocalSimDir(outdir))
				{
					throw new FatalBEoptException("Error in CleanLocalSimDir(). Bailing from this thread.");
				}
				// Outputs is recreated at once, because RunSim next places DOEINPUT.inp there.
				try {
					CommonMethods.MkDirIfNotExists(outdir, 5, 1000, doeSimLogger);
				} catch(System.Exception ex) {
                    simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
					throw ex;
				}
			} catch(System.Exception ex) {
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
				throw ex;
			}
			
			return true;
        }

        /// <summary>
        /// Must run before the other methods: it fills sim with the engine folder, the DOE22.BAT
        /// batch name, the extension slots read by the output and cleanup methods, and the three
        /// hourly file names. Slots 6 and 8 are not set here.
        /// </summary>
        public override void initSimEngine(string simEngineDirectory)
        {
            this.sim = new SimEngine();
            this.sim.ExePath = simEngineDirectory;
            this.sim.ExeFile = "DOE22.BAT";
            this.sim.FileExts[0] = ".inp"; /* input */
            this.sim.FileExts[1] = ".log"; /* output log of general processes */
            this.sim.FileExts[2] = ".bdl"; /* input echo and listing of descriptions */
            this.sim.FileExts[3] = ".sim"; /* simulation results (loads and weather unit only) */
            this.sim.FileExts[4] = "_1.dat"; /* HBSS hourly loads and weather */
            this.sim.FileExts[5] = "_2.dat"; /* CEC/DOE hourly results */
            this.sim.FileExts[9] = "_3.dat"; /* CEC/DOE hourly results 2 */
            this.sim.FileExts[7] = ".bdl"; /* For this sim, the error library file is the same as the bdl file */
            this.sim.hourlyOutputName1 = "CEC1_01.DAT";
            this.sim.hourlyOutputName2 = "CEC2_02.DAT";
            this.sim.hourlyOutputName3 = "CEC2_01.DAT";
        }

        /// <summary>
        /// The converted weather file is cached per worker as weather\DOEWTHR.bin. Later buildings
        /// on this worker reuse it only while name is the same source file it was made from.
        /// </summary>
        private string createBinFromEPW(string name)
        {
            try
            {
                log("SimMgrLogger", NLog.LogLevel.Trace, "Start createBinFromEPW().");

                string binPath = Path.Combine(_binDir, "weather", "DOEWTHR.bin");

                // The cache check runs before procLock is taken: an existing BIN file made from
                // the same source returns at once with no conversion.
                if (File.Exists(binPath) && name == _binSourceWeather)
                {
                    log("SimMgrLogger", NLog.LogLevel.Trace, "End createBinFromEPW().");
                    return binPath;
                }
				
                bool lockTaken = false;
                try
                {
                    // Everything from the TMY2 conversion to moving the BIN file runs under the
                    // static procLock.
                    System.Threading.Monitor.Enter(procLock, ref lockTaken);
                    bool ret = ConvertEPWtoTMY2(name, Path.Combine(_binDir, "Inputs", "weather", "trnsys.tm2"));
                    if (!ret)
                    {
                        _logmsg = "Error converting EPW to TMY2.";
						log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                        return string.Empty;
                    }

                    // WEATHR.TMP and INPUT.TMP are prepared in the exe folder before DOEWTH runs
                    // there, and NEWTH.TMP is the file taken as its result.
                    string file1 = Path.Combine(_binDir, exent_dir, "WEATHR.TMP");
                    string file2 = Path.Combine(_binDir, exent_dir, "INPUT.TMP");
                    
                    CommonMethods.FileDeleteIfExists(file1, (SQLiteConnection)null, 5, 1000, doeSimLogger);
                    CommonMethods.FileCopy(Path.Combine(_binDir, "Inputs", "weather", "trnsys.tm2"), file1, false, (SQLiteConnection)null, 5, 1000, doeSimLogger, false);

                    string line;
                    string city, state, lat;

                    try
                    {
                        StreamReader sr = new StreamReader(file1);

                        line = sr.ReadLine();

                        // Fixed columns of the first TMY2 line: characters 0-6, trimmed and cut to
                        // five, for latitude; 7-29 for city; 30-32 for state. A line shorter than
                        // 33 characters, or a first field under five characters after trimming,
                        // throws ArgumentOutOfRangeException, which the outer catch logs and
                        // rethrows.
                        lat = line.Substring(0, 7).Trim().Substring(0, 5);
                        city = line.Substring(7, 23).Trim();
                        state = line.Substring(30, 3).Trim();
                        sr.Close();
                    }
                    catch (IOException e)
                    {
                        _logmsg = "Error reading file: " + file1;
                        doeSimLogger.ErrorException(simJobDirectory + " | " + _logmsg, e);

                        throw e;
                    }
                    try
                    {
                        StreamWriter sw = CommonMethods.NewStreamWriter(file2, false, 5, 1000, doeSimLogger);

                        // Five-line control file for DOEWTH built from the header fields; city X
                        // and state Y give the second line X Y TMY2.
                        sw.WriteLine("PACK");
                        sw.WriteLine("{0} {1} TMY2", city, state);
                        sw.WriteLine("TMY2  {0}", lat);
                        sw.WriteLine("STAT");
                        sw.WriteLine("END");
                        sw.Close();
                    }
                    catch (IOException e)
                    {
                        _logmsg = "Error writing file: " + file2;
                        doeSimLogger.ErrorException(simJobDirectory + " | " + _logmsg, e);

                        throw e;
                    }

                    // An old NEWTH.TMP is deleted first, so the existence and non-empty checks
                    // below see only output from this DOEWTH run.
                    CommonMethods.FileDeleteIfExists(Path.Combine(_binDir, exent_dir, "NEWTH.TMP"), (SQLiteConnection)null, 5, 1000, doeSimLogger);
                    if (!File.Exists(file1) && !File.Exists(file2))
                    {
                        _logmsg = "Error creating DOE2 BIN weather file.";
						log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                        return string.Empty;
                    }

                    string cmd = "cmd";
                    string args = "/C DOEWTH";
                    if (CommonMethods.RunningOnUnix)
                    {
                        args = cmd + " " + args;
                        cmd = winePath;
                        UpdateEnvVars();
                    }

                    // sr here is the ScriptRunner field, because the StreamReader sr above is
                    // scoped to its try block. The run happens in the exe folder, with the same
                    // cmd/wine handling as the engine run.
                    ret = sr.RunMultiOutputScript(Path.Combine(_binDir, exent_dir), cmd, args, false, envvars);
                    if (!ret)
                    {
                        _logmsg = "Error creating NEWTH.TMP file.";
						log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                        return string.Empty;
                    }
					
					if(!File.Exists(Path.Combine(_binDir, exent_dir, "NEWTH.TMP")))
					{
                        _logmsg = "Failure creating DOE2 BIN file from " + name;
						log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                        return string.Empty;
					}
					
					// A NEWTH.TMP with no lines counts as a failed conversion.
					if(System.IO.File.ReadAllLines( Path.Combine(_binDir, exent_dir, "NEWTH.TMP") ).Length == 0 )
					{
                        _logmsg = "Failure creating DOE2 BIN file from " + name;
						log("SimMgrLogger", NLog.LogLevel.Error, _logmsg);
                        return string.Empty;
					}

                    // The old BIN file is deleted before the move, and _binSourceWeather is
                    // updated only once the move succeeds, so after a failed move the cache check
                    // does not match.
                    CommonMethods.FileDeleteIfExists(binPath, (SQLiteConnection)null, 5, 1000, doeSimLogger);

                    try
                    {
                        CommonMethods.FileMove(Path.Combine(_binDir, exent_dir, "NEWTH.TMP"), binPath, (SQLiteConnection)null, 5, 1000, doeSimLogger);
                        _binSourceWeather = name;
                    }
                    catch (IOException e)
                    {
                        _logmsg = "Error moving bin file " + Path.Combine(_binDir, exent_dir, "NEWTH.TMP") + " to: " + binPath;
                        doeSimLogger.ErrorException(simJobDirectory + " | " + _logmsg, e);

                        throw e;
                    }
                }
                finally {
                    if (lockTaken) System.Threading.Monitor.Exit(procLock);
                }

                log("SimMgrLogger", NLog.LogLevel.Trace, "End createBinFromEPW().");
                return binPath;
            }
            catch (System.Exception ex)
            {
                simLogger.ErrorException(simJobDirectory + " | " + ex.Message, ex);
                throw ex;
            }
        }
        private static void UpdateEnvVars()
        {
            if (envvars.Keys.Count == 0)
            {
                envvars["WINEDEBUG"] = "fixme-all";
            }
        }

        #endregion
    }
}
