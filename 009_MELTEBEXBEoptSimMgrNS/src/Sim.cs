using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;
using NLog;

using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.BEoptCommon.Properties;
using SimulationStatus = MELTEBEX.BEopt.BEoptCommon.CommonEnums.SimulationStatus;

namespace MELTEBEX.BEopt.SimMgrNS
{
    /// <summary>
    /// One worker of a run: it takes building descriptions from the list shared by all runners and
    /// simulates them one by one, reporting each state through stateEventHandler and each result
    /// file through SimOutputReadEvent. The engine classes override the steps; this base runner
    /// runs the program's own workflow (Settings OpenStudioExe with RunSimulationRb -x file.xml),
    /// which leaves its results in file/run/results_annual.csv.
    /// </summary>
    public class Sim
    {
        // The run's configuration, shared by all runners; SimMgr sets it for a console run.
        public static string simEngineDirectory, simProjsDirectory, inputDataDirectory, outputDataDirectory,
            preProcessScript, postProcessScript, pythonPath, winePath;
        public static bool summaryOutput;
        public static SimEngine.SimEngineType simType = SimEngine.SimEngineType.EnergyPlus;
        public static bool Paused, dying;

        protected static Logger simLogger = LogManager.GetCurrentClassLogger();
        private static readonly object bldgFileNamesLock = new object();
        private static int jobCount;

        public IList<string> bldgdescFileNames;
        public stdOutEventHandler ClientStdOutHandler;
        public stdErrEventHandler ClientStdErrHandler;
        public runnerFinished RunnerFinished;
        public simEventHandler stateEventHandler;
        public simOutputEventHandler SimOutputReadEvent;
        public bool createInputFilesOnly, GenerateTimeseriesOutput;
        public Thread SimThread;
        public string bldgdescName;

        protected SimEngine sim;
        protected ScriptRunner sr, simRunner;
        protected string _binDir, bldgdescName_abbrev, simJobDirectory, simEngineInputFile, simEngineExeProcName, weatherFileName;

        public Sim()
        {
            // Runners made one after another get folders T1, T2, ...; SimMgr never runs more than
            // ProcessorCount at once, so the numbers wrap there and the folders are reused.
            simJobDirectory = "T" + ((Interlocked.Increment(ref jobCount) - 1) % Environment.ProcessorCount + 1);
            initSimEngine(simEngineDirectory);
        }

        #region Steps the engines override
        public virtual void initSimEngine(string simEngineDirectory)
        {
            // The workflow runs from the startup folder, which the settings' relative paths name.
            sim = new SimEngine { ExePath = ApplicationInfo.StartupPath, ExeFile = Settings.Default.OpenStudioExe };
        }

        public virtual bool CopySimFiles()
        {
            return true;    // the workflow runs in place
        }

        public virtual bool Cleanup()
        {
            // Drops the previous run's folder so that old results are never read back.
            return DeleteLocalSimDir(Path.ChangeExtension(bldgdescName, null));
        }

        public virtual IList<string> GetHourlyOutputFilenames()
        {
            return new List<string> { Path.Combine(Path.ChangeExtension(bldgdescName, null), "run", "results_timeseries.csv") };
        }

        public virtual bool Stop()
        {
            if (simRunner != null && simRunner.IsRunning && !simRunner.TheProcessHasExited)
                killProcess(simRunner.TheProcessID);
            return true;
        }

        /// <summary>
        /// Each description is reported Running, then Successful once its results were read back, or
        /// failed.
        /// </summary>
        public virtual void RunSim()
        {
            simRunner = new ScriptRunner();
            simRunner.StdOutHandlers.Add(multiStdOutEvent);
            simRunner.ErrOutHandlers.Add(multiErrOutEvent);
            while (true)
            {
                PauseAsNecessary();
                if (dying) return;
                lock (bldgFileNamesLock)
                {
                    if (bldgdescFileNames.Count == 0) break;
                    bldgdescName = bldgdescFileNames[0];
                    bldgdescFileNames.RemoveAt(0);
                }
                RaiseState(SimulationStatus.Running);
                if (createInputFilesOnly) continue;     // the description is the workflow's input file: nothing is simulated
                bool ok = Cleanup();
                try
                {
                    ok = ok && simRunner.RunMultiOutputScript(sim.ExePath, sim.ExeFile, Settings.Default.RunSimulationRb + " -x \"" + bldgdescName + "\"");
                }
                catch (Exception ex)
                {
                    HandleError(this, ex.Message);   // e.g. the workflow program is missing
                    ok = false;
                }
                if (dying) return;
                string results = Path.Combine(Path.ChangeExtension(bldgdescName, null), "run", "results_annual.csv");
                ok = ok && File.Exists(results);
                if (ok) ProcessPostProcessOutputFiles(results);
                RaiseState(ok ? SimulationStatus.Successful : SimulationStatus.failed);
            }
            runnerFinished(simJobDirectory);
        }
        #endregion

        #region Helpers for the engines
        private void RaiseState(SimulationStatus status)
        {
            if (stateEventHandler != null)
                stateEventHandler(this, new SimStatusEventArgs(Path.GetFileName(bldgdescName), status, simType.ToString(), simJobDirectory));
        }

        protected void log(string loggerName, LogLevel level, string message)
        {
            LogEventInfo info = new LogEventInfo(level, loggerName, bldgdescName + " | " + message);
            info.Properties["ProcName"] = simJobDirectory;
            LogManager.GetLogger(loggerName).Log(info);
        }

        protected void PauseAsNecessary()
        {
            while (Paused && !dying) Thread.Sleep(250);
        }

        protected void runnerFinished(string jobDirectory)
        {
            log("SimMgrLogger", LogLevel.Info, "Runner " + jobDirectory + " finished.");
            if (RunnerFinished != null) RunnerFinished();
        }

        protected static void killProcess(int processId)
        {
            Process.GetProcessById(processId).Kill();
        }

        protected void onProcessExit()
        {
            log("SimMgrLogger", LogLevel.Trace, "Script process exited.");
        }

        protected void onSimProcessExit()
        {
            log("SimMgrLogger", LogLevel.Trace, "Simulation process exited.");
        }

        public void multiStdOutEvent(object sendingProcess, DataReceivedEventArgs outLine)
        {
            if (outLine.Data != null && ClientStdOutHandler != null)
                ClientStdOutHandler(outLine.Data, new SimStatusEventArgs(Path.GetFileName(bldgdescName), SimulationStatus.Running, simType.ToString(), simJobDirectory));
        }

        public void multiErrOutEvent(object sendingProcess, DataReceivedEventArgs outLine)
        {
            if (String.IsNullOrEmpty(outLine.Data)) return;
            log("SimMgrLogger", LogLevel.Error, outLine.Data);
            if (ClientStdErrHandler != null)
                ClientStdErrHandler(outLine.Data, new SimStatusEventArgs(Path.GetFileName(bldgdescName), SimulationStatus.Running, simType.ToString(), simJobDirectory));
        }

        /// <summary>
        /// Logs the message and hands it to the client's error handler, with the sender's event
        /// arguments when it passes some.
        /// </summary>
        public void HandleError(object sender, string message)
        {
            log("SimMgrLogger", LogLevel.Error, message);
            if (ClientStdErrHandler != null)
                ClientStdErrHandler(message, sender as SimStatusEventArgs ?? new SimStatusEventArgs(Path.GetFileName(bldgdescName), SimulationStatus.failed, simType.ToString(), simJobDirectory, message));
        }

        protected bool DeleteLocalSimDir(string dir)
        {
            return CommonMethods.DirDeleteIfExists(dir, true, 5, 1000, simLogger);
        }

        /// <summary>
        /// The engine's main output for a description: folder (under the working folder), name,
        /// suffix and the engine's output extension.
        /// </summary>
        protected string OutputFileName(string bldgdesc, string folder, string suffix)
        {
            return Path.Combine(_binDir, folder, Path.GetFileNameWithoutExtension(bldgdesc) + suffix + sim.FileExts[(int)FileExt.FileExtOutput]);
        }

        /// <summary>
        /// The site's EPWfilename in the description, or empty.
        /// </summary>
        protected string getWeatherFileName(string bldgdesc)
        {
            XElement epw = XDocument.Load(bldgdesc).Descendants("EPWfilename").FirstOrDefault();
            return epw == null ? String.Empty : epw.Value.Trim();
        }

        // The summary files of a description, beside its other outputs.
        public string GetCostsFile { get { return SummaryFile(".Costs.out"); } }
        public string GetSimOutFile { get { return SummaryFile(".Sim.out"); } }

        private string SummaryFile(string extension)
        {
            return Path.Combine(Path.GetDirectoryName(bldgdescName.Replace(inputDataDirectory, outputDataDirectory)), Path.GetFileNameWithoutExtension(bldgdescName) + extension);
        }

        /// <summary>
        /// Runs the pre-process script on the description: it writes the engine input and the
        /// costs file, whose text is then handed on through SimOutputReadEvent.
        /// </summary>
        protected bool PreProcess(string bldgdesc, string engineInputFile)
        {
            CommonMethods.FileDeleteIfExists(GetCostsFile);
            bool ok = RunScript(preProcessScript, "PreProcess", "\"" + bldgdesc + "\" \"" + engineInputFile + "\" \"" + GetCostsFile + "\"");
            if (ok) ProcessPreProcessOutputFiles(GetCostsFile);
            return ok;
        }

        /// <summary>
        /// Runs the post-process script on the engine's output: it writes the simulation summary,
        /// whose text is then handed on through SimOutputReadEvent.
        /// </summary>
        protected bool PostProcess(string engineOutputFile)
        {
            CommonMethods.FileDeleteIfExists(GetSimOutFile);
            bool ok = RunScript(postProcessScript, "PostProcess", "\"" + engineOutputFile + "\" \"" + GetSimOutFile + "\"");
            if (ok) ProcessPostProcessOutputFiles(GetSimOutFile);
            return ok;
        }

        private bool RunScript(string script, string folder, string args)
        {
            // Without a script named for the run, the engine folder's own one is used, e.g.
            // PreProcess/preprocess.py.
            if (String.IsNullOrEmpty(script)) script = Path.Combine(sim.ExePath, folder, folder.ToLower() + ".py");
            sr.StdOutHandlers.Clear();
            sr.StdOutHandlers.Add(multiStdOutEvent);
            sr.ErrOutHandlers.Clear();
            sr.ErrOutHandlers.Add(multiErrOutEvent);
            return sr.RunMultiOutputScript(_binDir, String.IsNullOrEmpty(pythonPath) ? Settings.Default.PythonFile : pythonPath, "\"" + script + "\" " + args);
        }

        public void ProcessPreProcessOutputFiles(string costsFile)
        {
            ReadOutputFile(costsFile);
        }

        public void ProcessPostProcessOutputFiles(string simOutFile)
        {
            ReadOutputFile(simOutFile);
        }

        private void ReadOutputFile(string file)
        {
            if (File.Exists(file) && SimOutputReadEvent != null)
                SimOutputReadEvent(File.ReadAllText(file), file, Path.GetFileName(bldgdescName));
        }

        /// <summary>
        /// Writes the weather file in TMY2 form: the header from the EPW LOCATION line, then one
        /// fixed-column record per hour (radiation, sky cover, temperatures, humidity, pressure,
        /// wind, visibility, ceiling, weather, water, aerosol, snow).
        /// </summary>
        protected bool ConvertEPWtoTMY2(string epwFile, string tmy2File)
        {
            string[] lines = File.ReadAllLines(epwFile);
            string[] loc = lines[0].Split(',');     // LOCATION,city,state,country,source,WMO,lat,lon,tz,elev
            Func<int, double> num = i => double.Parse(loc[i], CultureInfo.InvariantCulture);
            Func<double, string> dm = v => String.Format("{0,2} {1,2}", (int)Math.Abs(v), (int)Math.Round(Math.Abs(v) % 1 * 60));
            CommonMethods.MkDirIfNotExists(Path.GetDirectoryName(tmy2File));
            using (StreamWriter sw = CommonMethods.NewStreamWriter(tmy2File, false))
            {
                string wban = loc[5].Length > 5 ? loc[5].Substring(loc[5].Length - 5) : loc[5];
                string city = loc[1].Length > 22 ? loc[1].Substring(0, 22) : loc[1];
                sw.WriteLine(String.Format(" {0,5} {1,-22} {2,-2} {3,3} {4} {5} {6} {7}  {8,4}", wban, city, loc[2], (int)num(8),
                    num(6) < 0 ? "S" : "N", dm(num(6)), num(7) < 0 ? "W" : "E", dm(num(7)).PadLeft(6), (int)num(9)));
                foreach (string line in lines.Skip(8))
                {
                    string[] f = line.Split(',');
                    Func<int, double> v = i => double.Parse(f[i], CultureInfo.InvariantCulture);
                    Func<double, int, string> val = (x, w) => ((int)Math.Round(x)).ToString().PadLeft(w) + "?0";
                    sw.WriteLine(" " + String.Format("{0:00}{1:00}{2:00}{3:00}", (int)v(0) % 100, (int)v(1), (int)v(2), (int)v(3))
                        + ((int)v(10)).ToString().PadLeft(4) + ((int)v(11)).ToString().PadLeft(4)
                        + val(v(13), 4) + val(v(14), 4) + val(v(15), 4) + val(v(16) / 100, 4) + val(v(17) / 100, 4) + val(v(18) / 100, 4) + val(v(19) / 10, 4)
                        + val(v(22), 2) + val(v(23), 2) + val(v(6) * 10, 4) + val(v(7) * 10, 4) + val(v(8), 3) + val(v(9) / 100, 4)
                        + val(v(20), 3) + val(v(21) * 10, 3) + val(v(24), 4) + val(v(25), 5) + f[27].Trim().PadLeft(10, '9').Substring(0, 10)
                        + val(v(28), 3) + val(v(29) * 1000, 3) + val(v(30), 3) + val(v(31), 2));
                }
            }
            return true;
        }
        #endregion
    }
}
