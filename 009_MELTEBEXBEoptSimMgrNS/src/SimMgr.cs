/*
 * Runs a batch of building-description xml files on worker threads behind a single shared manager.
 * Instance creates the manager once and keeps the client's output and state handlers. Start raises
 * STARTED, copies the file list, and picks a thread count: the smallest of the file count, the
 * machine's processor count and the requested count. For each thread it gets a runner from
 * SimFactory, gives it the shared list and handlers, and starts it; a monitor thread then joins
 * them all and reports FINISHED. Pause and stop work through static flags on Sim that every runner
 * shares.
 */
using System;
using System.Collections.Generic;
using System.IO;
using NLog;
using NLog.Targets;
using System.Threading;
using MELTEBEX.BEopt.BEoptCommon;

namespace MELTEBEX.BEopt.SimMgrNS
{
    #region delegates and Event Args
    
    /// <summary>
    /// Client handlers for a child process's standard output and error; Instance stores them and
    /// ConfigRunner copies them onto each runner.
    /// </summary>
    public delegate void stdOutEventHandler(string data, SimStatusEventArgs e);
    public delegate void stdErrEventHandler(string data, SimStatusEventArgs e);
    public delegate void runnerFinished();
    public delegate void simEventHandler(object sender, SimStatusEventArgs e);
    /// <summary>
    /// The monitor thread calls this type of handler, given to Instance, with FINISHED once every
    /// runner thread has ended.
    /// </summary>
    public delegate void stateChangeEventHandler(RunState state);
    public delegate void simMgrEventHandler(object sender, SimMgrStatusEventArgs e);
    public delegate void simOutputEventHandler(string data, string outputFileName, string xmlFileName);

    public enum RunState
    { 
        RUNNING,
        FINISHED
    }

    public class SimStatusEventArgs : EventArgs
    {
        public CommonEnums.SimulationStatus SimStatus { get; set; }

        public string Processor { get; set; }

        public string FileName { get; set; }

        public string Message { get; set; }

        /// <summary>
        /// Processor defaults to "main" and Message to null when the caller leaves them out.
        /// </summary>
        public SimStatusEventArgs(string name, CommonEnums.SimulationStatus state, string engine, string proc_name = "main", string msg = null)
        {
            this.FileName = name;
            this.SimStatus = state;
            this.Processor = proc_name;
            this.Message = msg;
        }
    }

    public class SimMgrStatusEventArgs : EventArgs
    {
        /// <summary>
        /// Start raises STARTED before it scans the inputs, and WatchThreads raises FINISHED after
        /// joining all runners.
        /// </summary>
        public enum Status
        {
            STARTED,
            FINISHED
        }

        public Status SimStatus { get; set; }

        public SimMgrStatusEventArgs(Status state)
        {
            this.SimStatus = state;
        }
    }
#endregion

    public class SimMgr
    {
        private static readonly Logger simMgrLogger = LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Guards the null check and creation in Instance, so two threads that call it at once
        /// still share one manager.
        /// </summary>
        private static readonly object padlock = new object();

        private readonly SimFactory aRunFactory;
        /// <summary>
        /// Stays null until the first Start; TogglePause and Stop check for null before using it.
        /// </summary>
        private Sim[] runners;
        public event simEventHandler SimStateChangeEvent;
        /// <summary>
        /// Built once in the constructor; each Start wraps it in a new monitor Thread, because a
        /// Thread object can't be started twice.
        /// </summary>
        private readonly ThreadStart tStart;
        private Thread monitorThread;

        public IList<string> XmlFileNames { get; set; }

        public event simMgrEventHandler SimMgrStateChangeEvent;
        public event simOutputEventHandler SimOutputReadEvent;
        /// <summary>
        /// Each scan replaces this with a new list, so runners from an earlier batch keep the list
        /// they were given.
        /// </summary>
        private List<string> _inputJobFileNames;
        //delegate to handle StdOut and StdErr messages from child process
        private stdOutEventHandler _clientStdOutHandler;
        private stdErrEventHandler _clientStdErrHandler;
        private stateChangeEventHandler _runStateChangeEvent;

        private static SimMgr _instance; // singleton


        /// <summary>
        /// Private, so the only way to get a manager is through Instance.
        /// </summary>
        private SimMgr() 
        {
            try
            {
                aRunFactory = new SimFactory();

                tStart = new ThreadStart(WatchThreads);
                _inputJobFileNames = new List<string>();
            }
            catch (Exception ex)
            {
                // Log exception. Then rethrow to calling program.
                simMgrLogger.ErrorException(ex.Message, ex);
                throw;
            }
        }

        /// <summary>
        /// Only the first call's handlers are kept: a later call with other handlers gets the
        /// existing manager, and its arguments are ignored.
        /// </summary>
        public static SimMgr Instance(stdOutEventHandler clientStdOutHandler, stdErrEventHandler clientStdErrHandler, stateChangeEventHandler runStateChange)
        {
            try
            {
                lock (padlock)
                {
                    if (_instance == null)
                    {
                        // The object initializer can set the private handler fields because it
                        // runs inside the class.
                        _instance = new SimMgr()
                        {
                            _clientStdOutHandler = clientStdOutHandler,
                            _clientStdErrHandler = clientStdErrHandler,
                            _runStateChangeEvent = runStateChange
                        };
                    }
                    return _instance;
                }
            }
            catch (Exception ex)
            {
                // Log exception. Then rethrow to calling program.
                simMgrLogger.ErrorException(ex.Message, ex);
                throw;
            }
        }
        /// <summary>
        /// Sets property XmlFileNames, and calls ScanForRunInputs to fill _inputJobFileNames,
        /// then starts the simulation threads and the monitor thread.
        /// </summary>
        /// <param name="xmlFileNames">The names of the xml files to simulate.</param>
        /// <param name="numProcessors">Number of processors to use; zero or less uses all available.</param>
        /// <param name="CreateInputFilesOnly">Only create the input files.</param>
        /// <param name="GenerateTimeseriesOutput">Generate timeseries output.</param>
        /// <returns></returns>
        public bool Start(IList<string> xmlFileNames, int numProcessors, bool CreateInputFilesOnly, bool GenerateTimeseriesOutput)
        {
            try

            {                
                string tmpdir = Directory.GetCurrentDirectory();
                // Any relative path that a runner resolves later is resolved against the startup
                // folder; the console overload makes its paths full for this reason.
                Directory.SetCurrentDirectory(ApplicationInfo.StartupPath);

                this.XmlFileNames = xmlFileNames;
                // Paused and dying are static on Sim, so they are reset here before any runner
                // starts; a previous Stop would otherwise end the new batch at once.
                Sim.dying = false;
                Sim.Paused = false;

                SimMgrStatusEventArgs e = new SimMgrStatusEventArgs(SimMgrStatusEventArgs.Status.STARTED);
                // Raised on the caller's thread; it fires even when the scan below finds nothing
                // and Start returns false.
                if (this.SimMgrStateChangeEvent != null) { this.SimMgrStateChangeEvent(this, e); };

                // With an empty list no runner or monitor thread starts, so no FINISHED event
                // follows the STARTED one.
                if (!ScanForRunInputs()) { return false; }

                // Allocate.
                if (numProcessors > Environment.ProcessorCount)
                {
                    simMgrLogger.Info("Number of processors specified exceeds number available on this machine." + 
                            "The total number available on the machine will be used.");
                }
                // Example with 8 processors: 3 files and numProcessors 0 give 3 threads; 20 files
                // and numProcessors 4 give 4; 20 files and numProcessors 12 are capped at 8, after
                // the log line above.
                int desiredThreads = (_inputJobFileNames.Count > Environment.ProcessorCount) ? Environment.ProcessorCount : _inputJobFileNames.Count;
                
                if (numProcessors > 0)
                {
                    numProcessors = (numProcessors > Environment.ProcessorCount) ? Environment.ProcessorCount : numProcessors;
                }
                else
                {
                    numProcessors = Environment.ProcessorCount;
                }

                desiredThreads = (desiredThreads > numProcessors) ? numProcessors : desiredThreads;

                // The previous batch's array is replaced, so Stop and TogglePause act only on the
                // newest runners.
                runners = new Sim[desiredThreads];
                for (int j = 0; j < desiredThreads; j++)
                {
                    runners[j] = aRunFactory.GetSim();
                    ConfigRunner(runners[j], CreateInputFilesOnly, GenerateTimeseriesOutput);
                    // Each thread starts only after ConfigRunner, so RunSim already sees the
                    // handlers and flags when it begins.
                    runners[j].SimThread.Start();
                }

                monitorThread = new Thread(tStart);
                monitorThread.Start();

                
                return true;
            }
            catch (Exception ex)
            {
                // Log exception. Then rethrow to calling program.
                simMgrLogger.ErrorException(ex.Message, ex);
                throw;
            }
        }

        /// <summary>
        /// The console's run: every xml file of inputData (a file, or a folder and its sub-folders)
        /// on the engine found in simEngineDirectory. Outputs default to the input folder, the
        /// engine's working copies to GetDefaultBaseDirectory(); paths are made full here because
        /// Start moves to the startup folder.
        /// </summary>
        public bool Start(string inputData, string simEngineDirectory, string simProjsDirectory, string outputDataDirectory, string preProcessScript, string postProcessScript, int numProcessors, string pythonPath, string winePath, bool summaryOutput)
        {
            // Null and empty paths pass through unchanged. A null argument then falls back through
            // ?? below, but an empty string is not null and stays empty.
            Func<string, string> full = p => String.IsNullOrEmpty(p) ? p : Path.GetFullPath(p);
            inputData = full(inputData);
            // A folder yields every xml file in it and in its sub-folders. Any other path is taken
            // as one file, without checking that it exists.
            IList<string> files = Directory.Exists(inputData) ? Directory.GetFiles(inputData, "*.xml", SearchOption.AllDirectories) : new[] { inputData };
            Sim.inputDataDirectory = Directory.Exists(inputData) ? inputData : Path.GetDirectoryName(inputData);
            Sim.outputDataDirectory = full(outputDataDirectory) ?? Sim.inputDataDirectory;
            // Mirrors the input tree under the output folder. Example: input /data, file
            // /data/a/b.xml, output /out creates /out/a.
            foreach (string f in files) CommonMethods.MkDirIfNotExists(Path.GetDirectoryName(f.Replace(Sim.inputDataDirectory, Sim.outputDataDirectory)));
            Sim.simProjsDirectory = full(simProjsDirectory) ?? GetDefaultBaseDirectory();
            // Casting the nullable result throws InvalidOperationException when the folder is
            // missing or no engine accepts it, so nothing has started yet when that happens.
            Sim.simType = (SimEngine.SimEngineType)simEngineDirectoryToType(simEngineDirectory);
            // A non-empty engine folder makes SimFactory.GetSim build the engine-specific runner
            // instead of the base Sim.
            Sim.simEngineDirectory = full(simEngineDirectory);
            Sim.preProcessScript = full(preProcessScript);
            Sim.postProcessScript = full(postProcessScript);
            Sim.pythonPath = pythonPath;
            Sim.winePath = winePath;
            Sim.summaryOutput = summaryOutput;
            // The console run always makes full runs with no timeseries output.
            return Start(files, numProcessors, false, false);
        }

        /// <summary>
        /// The engine whose own check accepts the folder, or null.
        /// </summary>
        public static SimEngine.SimEngineType? simEngineDirectoryToType(string simEngineDirectory)
        {
            // The checks run in a fixed order and the first engine that accepts the folder wins,
            // so a folder that passes several checks maps to the earliest one.
            if (!Directory.Exists(simEngineDirectory)) return null;
            // EnergyPlus is recognised by a non-empty first item in the version pair read from the
            // folder.
            if (!String.IsNullOrEmpty(EPlusSim.GetVersion(simEngineDirectory).Item1)) return SimEngine.SimEngineType.EnergyPlus;
            if (Doe2Sim.isValidVersion(simEngineDirectory)) return SimEngine.SimEngineType.DOE2;
            if (CSESim.isValidVersion(simEngineDirectory)) return SimEngine.SimEngineType.CSE;
            if (SEEMSim.isValidVersion(simEngineDirectory)) return SimEngine.SimEngineType.SEEM;
            return null;
        }

        private void ConfigRunner(Sim runner, bool CreateInputFilesOnly, bool GenerateTimeseriesOutput)
        {
            try
            {
                // Every runner gets the same list instance, not its own copy.
                runner.bldgdescFileNames = _inputJobFileNames;
                runner.ClientStdOutHandler = _clientStdOutHandler;
                runner.ClientStdErrHandler = _clientStdErrHandler;
                // The delegate is called from the runner's side, so RunnerFinished runs on that
                // runner's thread.
                runner.RunnerFinished = new runnerFinished(RunnerFinished);
                // Assigning an event's delegate copies its current handlers, so handlers
                // subscribed after Start don't reach runners already configured.
                runner.stateEventHandler = this.SimStateChangeEvent;
                runner.SimOutputReadEvent = this.SimOutputReadEvent;
                runner.createInputFilesOnly = CreateInputFilesOnly;
                runner.GenerateTimeseriesOutput = GenerateTimeseriesOutput;
            }
            catch (Exception ex)
            {
                // Log exception. Then rethrow to calling program.
                simMgrLogger.ErrorException(ex.Message, ex);
                throw;
            }

        }

        private bool ScanForRunInputs()
        {
            // Becomes true only when XmlFileNames holds at least one name.
            bool fileScanResult;
            try
            {
                fileScanResult = false;
                _inputJobFileNames = new List<string>();

                // Look for available xml files to run 
                foreach (string aXmlFileName in this.XmlFileNames)
                {
                    _inputJobFileNames.Add(aXmlFileName);
                    fileScanResult = true;
                }
                
                // Log input job file names
                string cComma = "Building Description Files:\r\n" + string.Join("\r\n", _inputJobFileNames);
                // The ProcName property tags the entry so log layouts can show which part of the
                // program wrote it.
                NLog.LogEventInfo info = new NLog.LogEventInfo(NLog.LogLevel.Debug, "", cComma);
                info.Properties.Add("ProcName", "SimMgr");
                simMgrLogger.Log(info);
            }
            catch (DirectoryNotFoundException dirEx)
            {
                // Can't find dir to watch. User message.
                simMgrLogger.InfoException(dirEx.Message, dirEx);
                throw new NonFatalBEoptException(dirEx.Message, dirEx);
            }
            catch (Exception ex)
            {
                // Log exception. Then rethrow to calling program.
                simMgrLogger.FatalException(ex.Message, ex);
                throw;
            }

            return fileScanResult;

        }

        /// <summary>
        /// Paused is static on Sim, so one flip pauses or resumes all runners at once; with no
        /// runners the flag is left as it is.
        /// </summary>
        public void TogglePause()
        {
            try
            {
                bool unpause = false;
                if (runners != null && runners.Length > 0)
                {
                    if (Sim.Paused) { unpause = true; }
                    Sim.Paused = !Sim.Paused;
                    
                }

                if (unpause)
                {
                    Console.WriteLine("All threads unpaused");
                }
                else
                {
                    Console.WriteLine("All threads paused");
                }
            }
            catch (Exception ex)
            {
                simMgrLogger.InfoException(ex.Message, ex);
                throw new NonFatalBEoptException(ex.Message, ex);
            }
        }

        /// <summary>
        /// Reads the same static flag that TogglePause flips.
        /// </summary>
        public bool Paused 
        {
            get { return Sim.Paused; }
        }

        public void Stop()
        {
            try
            {
                if (runners != null)
                {
                    // The static dying flag is set before each runner's Stop is called, so every
                    // runner can see it.
                    if (runners.Length > 0) { Sim.dying = true; }
                    for (int j=0; j<runners.Length; j++)
                    {
                        Console.WriteLine("stopping {0}", j);
                        runners[j].Stop();
                    }
                }
                Console.WriteLine("All threads stopped");
            }
            catch (Exception ex)
            {
                // Log exception. Then rethrow to calling program.
                simMgrLogger.InfoException(ex.Message, ex);
                throw new NonFatalBEoptException(ex.Message, ex);
            }
        }

        public static string GetDefaultBaseDirectory()
        {
            try
            {
                // Default directory is user appdata directory with .exe name removed (the
                // program's own name: under Mono the process's main module is the runtime)
                string defaultBaseDir = Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                    AppDomain.CurrentDomain.FriendlyName);

                // remove .exe
                defaultBaseDir = defaultBaseDir.Remove(defaultBaseDir.Length - 4);

                return defaultBaseDir;
            }
            catch (Exception ex)
            {
                // Log exception. Then rethrow to calling program.
                simMgrLogger.ErrorException(ex.Message, ex);
                throw;
            }
        }


        /// <summary>
        /// Does nothing but write an Info log entry tagged with ProcName.
        /// </summary>
        public void RunnerFinished()
        {
            try
            {
                NLog.LogEventInfo info = new NLog.LogEventInfo(NLog.LogLevel.Info, "", "runner finished");
                info.Properties.Add("ProcName", "SimMgr");
                simMgrLogger.Log(info);
            }
            catch (Exception ex)
            {
                // Log exception. Then rethrow to calling program.
                simMgrLogger.ErrorException(ex.Message, ex);
                throw;
            }
        }

        /// <summary>
        /// Runs on the monitor thread, so the FINISHED callbacks below fire there rather than on
        /// the thread that called Start.
        /// </summary>
        private void WatchThreads()
        {
            try
            {
                // The joins run in array order, so this loop ends only after the slowest runner
                // has finished.
                for (int j = 0; j < runners.Length; j++)
                {
                    runners[j].SimThread.Join();
                }
                this._runStateChangeEvent(RunState.FINISHED);
                SimMgrStatusEventArgs e = new SimMgrStatusEventArgs(SimMgrStatusEventArgs.Status.FINISHED);
                if (this.SimMgrStateChangeEvent != null) { this.SimMgrStateChangeEvent(this, e); };
            }
            catch (Exception ex)
            {
                // Log exception. Then rethrow to calling program.
                simMgrLogger.ErrorException(ex.Message, ex);
                throw;
            }
        }

    }
}
