/*
 * Runs a batch of building simulations on remote compute instances by driving a Python script
 * through its start_inst, submit_job, retrieve_results and shut_down commands. Initialize must be
 * called first: it stores the credentials, the Sim that receives errors and output, the status
 * event and a ScriptRunner wired to this class's output handlers. CallPython then writes a Boto
 * config holding the keys, sizes the run, starts instances when no job GUID is held, submits the
 * job and retrieves results, checking the abort flag between steps. Every step passes the config
 * path to Python through the BOTO_CONFIG environment variable and raises a status event first. All
 * state is static, so it is shared by every caller until Initialize or ShutDownInstances resets
 * it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.SQLite;
using System.IO;
using System.Diagnostics;
using System.Reflection;
using NLog;
using NLog.Config;
using NLog.Targets;

using MELTEBEX.BEopt.BEoptCommon;
using SimulationStatus = MELTEBEX.BEopt.BEoptCommon.CommonEnums.SimulationStatus;

namespace MELTEBEX.BEopt.SimMgrNS
{
    public static class HPCAmazon
    {
        private static Logger amazonRunnerLogger = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Path of the Python script, built from the startup directory by Initialize; each command
        /// line quotes it as its first argument.
        /// </summary>
        private static string _pythonPath = string.Empty;

        /// <summary>
        /// Substituted for the "&lt;your access key&gt;" placeholder by SetupBotoConfigFile.
        /// </summary>
        private static string _accessKey = string.Empty;

        /// <summary>
        /// Substituted for the "&lt;your secret key&gt;" placeholder by SetupBotoConfigFile.
        /// </summary>
        private static string _secretKey = string.Empty;

        /// <summary>
        /// the name of the environment variable the Python code will use to retrieve the config file path.
        /// </summary>
        private static string _evkey = string.Empty;

        /// <summary>
        /// the fully qualified Windows path to the Boto config file that contains the AWS credentials.
        /// </summary>
        private static string _evval = string.Empty;

        /// <summary>
        /// Receives the Python errors and output lines; its bldgdescName is set to null before each
        /// forward, and is set to a building name only for "---&gt;" lines.
        /// </summary>
        private static Sim _sim = null;

        /// <summary>
        /// Used only by RetrieveResults; the other commands go through
        /// PythonScriptManagment.RunPythonScript instead.
        /// </summary>
        private static ScriptRunner _sr;

        private static SimEngine.SimEngineType _engineType;

        #region DEBUG
        /// <summary>
        /// Set by Stop and cleared by Initialize; CallPython returns false at its next check once
        /// this is set.
        /// </summary>
        private static bool _aborting = false;

        /// <summary>
        /// When non-empty, Initialize copies it into _jobGuid, so CallPython skips StartInstances
        /// and ShutDownInstances returns true without shutting anything down.
        /// </summary>
        private static string _debugJobGuid = string.Empty;

        /// <summary>
        /// When true, start_inst gets " --debug" and ShutDownInstances returns true without
        /// shutting instances down.
        /// </summary>
        private static bool _debugAllowRemoteDesktop = false;
        #endregion

        /// <summary>
        /// Ties start, submit, retrieve and shut down to one group of instances; empty means no
        /// instances are held, which makes CallPython start new ones and ShutDownInstances do
        /// nothing.
        /// </summary>
        private static string _jobGuid = string.Empty;

        /// <summary>
        /// Must run before CallPython, since the handlers and every command rely on the fields set
        /// here.
        /// </summary>
        public static void Initialize(string access_key, string secret_key, Sim sim, simEventHandler simStateChangeEvent)
        {
            try
            {
                _aborting = false;

                _pythonPath = Path.Combine(ApplicationInfo.StartupPath, BEoptCommon.Properties.Settings.Default.HPCAmazonPath);
                _evkey = "BOTO_CONFIG";

                _accessKey = access_key;
                _secretKey = secret_key;

                _sim = sim;

                _simStateChangeEvent = simStateChangeEvent;
                _jobGuid = _debugJobGuid;

                _sr = new ScriptRunner();
                _sr.StdOutHandlers.Clear();
                // Standard output lines of retrieve_results reach multiStdOutEvent as they arrive,
                // which is how finished building files are processed during the run.
                _sr.StdOutHandlers.Add(new DataReceivedEventHandler(multiStdOutEvent));

                _sr.ErrOutHandlers.Clear();
                _sr.ErrOutHandlers.Add(new DataReceivedEventHandler(multiErrorOutEvent));
            }
            catch (Exception ex)
            {
                amazonRunnerLogger.ErrorException(ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// the SimState event handler thrown by the simulations to notify of state changes
        /// </summary>
        private static event simEventHandler _simStateChangeEvent;

        /// <summary>
        /// Copies the example config into the temp input directory, then rewrites it line by line
        /// with the keys filled in, and returns the path that becomes _evval.
        /// </summary>
        private static string SetupBotoConfigFile()
        {
            try
            {
                string from_path = Path.Combine
                    (ApplicationInfo.StartupPath
                    , BEoptCommon.Properties.Settings.Default.HPCAmazonBotoExampleConfigPath);

                string to_path = Path.Combine
                    (ApplicationInfo.GetTempInputDir("")
                    , BEoptCommon.Properties.Settings.Default.HPCAmazonBotoConfigPath);

                CommonMethods.MkDirIfNotExists(Path.GetDirectoryName(to_path));
                CommonMethods.FileCopy(from_path, to_path, true);

                // All lines are read before the writer is opened, because the writer is opened
                // with append false and would truncate the file first.
                string[] lines = File.ReadAllLines(to_path);

                StreamWriter sw = CommonMethods.NewStreamWriter(to_path, false, 5, 1000, amazonRunnerLogger);

                foreach (string line in lines)
                {
                    string lineOut = line;
                    // Because of the else, a line holding both placeholders gets only the access
                    // key.
                    if (lineOut.Contains("<your access key>"))
                        lineOut = lineOut.Replace("<your access key>", _accessKey);
                    else if (lineOut.Contains("<your secret key>"))
                        lineOut = lineOut.Replace("<your secret key>", _secretKey);

                    sw.WriteLine(lineOut);
                }

                sw.Close();

                return to_path;
            }
            catch (Exception ex)
            {
                amazonRunnerLogger.ErrorException(ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// Returns true only if submit and retrieve both succeed; any exception shuts instances
        /// down and yields false rather than propagating.
        /// </summary>
        public static bool CallPython(List<string> inputJobFileNames, SimEngine.SimEngineType engineType, string inputData, string outputDir, string HPCinstanceType, int HPCmaxNumInstances)
        {
            try
            {
                _evval = SetupBotoConfigFile();

                _engineType = engineType;
                #region Generate arguments
                //Arg 1
                string arg_1_engine = "--simulation_engine " + engineType.ToString().ToLower();

                //Arg 2
                string arg_2_instanceType = "-i " + HPCinstanceType;

                //Arg 3
                int cPUsPerInstance = AmazonInstance.GetCPUsPerInstance(HPCinstanceType);
                int numInstances = 1;

                // Enough instances to give each CPU one file, capped by the maximum. Example: 100
                // files at 4 CPUs per instance gives ceil(25) = 25, capped at 10 by
                // HPCmaxNumInstances = 10.
                numInstances = (int)Math.Min(HPCmaxNumInstances, (double)Math.Ceiling((float)inputJobFileNames.Count / cPUsPerInstance));

                string arg_3_numOfInstances = string.Empty;
                arg_3_numOfInstances = "--number_instances " + numInstances.ToString();

                // Three simulations per CPU, shrunk when batches would hold more than the files.
                // Example: 20 files, 4 CPUs, max 10 gives 5 instances; 12 * 5 = 60 > 20, so
                // simsPerBatch = floor(20 / 5) = 4. With zero files numInstances is 0, the test is
                // false and simsPerBatch stays 12.
                int simsPerBatch = cPUsPerInstance * 3;

                if (simsPerBatch * numInstances > inputJobFileNames.Count)
                    simsPerBatch = (int)Math.Floor((float)inputJobFileNames.Count / numInstances);

                //Arg 4
                string arg_4_simsPerBatch = "--sims_per_batch " + simsPerBatch.ToString();
                #endregion

                if (_aborting) return false;

                #region start instances, if a Guid is not given.
                // A fresh GUID is made before StartInstances, which returns false without one.
                if (string.IsNullOrEmpty(_jobGuid))
                {
                    _jobGuid = Guid.NewGuid().ToString();

                    if (!StartInstances(arg_3_numOfInstances, arg_2_instanceType))
                        return false;
                }
                #endregion

                if (_aborting) return false;

                // The job id that SubmitJob returns is checked, so a failed submit does not go
                // on to RetrieveResults.
                string jobId = SubmitJob(arg_1_engine, inputData, arg_4_simsPerBatch, _jobGuid);

                if (string.IsNullOrEmpty(jobId))
                    return false;

                if (_aborting) return false;

                if (!RetrieveResults(outputDir))
                    return false;
            }
            catch (Exception ex)
            {
                // The shutdown is attempted so that a failure at any step does not leave instances
                // running.
                amazonRunnerLogger.ErrorException(ex.Message, ex);
                ShutDownInstances();
                return false;
            }

            return true;
        }

        /// <returns>The jobId</returns>
        private static string SubmitJob(string simEngineArg, string xmlPathArg, string simsPerBatchArg, string guidArg = "")
        {
            try
            {
                #region Submitting job...
                // Reports SUBMITTING_JOB, then runs submit_job with the engine, batch size,
                // optional GUID and the quoted input path last.
                SimStatusEventArgs ssea = new SimStatusEventArgs(string.Empty, SimulationStatus.SUBMITTING_JOB,
                    _engineType.ToString(),
                    "HPCAmazon", null);

                if (_simStateChangeEvent != null)
                    _simStateChangeEvent(MethodBase.GetCurrentMethod().DeclaringType, ssea);
                #endregion

                string args = "\"" + _pythonPath + "\" submit_job " + simEngineArg + " " + simsPerBatchArg;

                // An empty guidArg leaves out the --guid option altogether.
                if (!string.IsNullOrEmpty(guidArg))
                    args += " --guid " + guidArg;

                args += " \"" + xmlPathArg + "\"";

                Dictionary<string, string> envVars = new Dictionary<string, string>();

                envVars[_evkey] = _evval;

                PythonScriptOutput output = PythonScriptManagment.RunPythonScript(args, envVars);

                #region Save Errors...
                // Each line on the script's error output is passed to _sim.HandleError with the
                // building name cleared.
                foreach (string outItem in output.Errors)
                {
                    _sim.bldgdescName = null;
                    _sim.HandleError(null, outItem);
                }
                #endregion

                // The job id is accepted only when there were no errors and the script printed
                // exactly one line, which is the id; otherwise the empty string tells CallPython
                // to stop.
                if (output.Errors.Count > 0
                    || output.Output.Count != 1)
                    return string.Empty;

                return output.Output[0];
            }
            catch (Exception ex)
            {
                amazonRunnerLogger.ErrorException(ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// Reports STARTING_INSTANCES and runs start_inst with the count, type, optional debug flag
        /// and the GUID last; any error line means failure.
        /// </summary>
        private static bool StartInstances(string numInstancesArg, string instanceTypeArg)
        {
            try
            {
                if (string.IsNullOrEmpty(_jobGuid))
                    return false;

                #region Starting instances...
                SimStatusEventArgs ssea = new SimStatusEventArgs(string.Empty, SimulationStatus.STARTING_INSTANCES, 
                    _engineType.ToString(),
                    "HPCAmazon", null);

                if (_simStateChangeEvent != null)
                    _simStateChangeEvent(MethodBase.GetCurrentMethod().DeclaringType, ssea);
                #endregion

                string debugString = string.Empty;

                if (_debugAllowRemoteDesktop)
                    debugString = " --debug";

                string args = "\"" + _pythonPath + "\" start_inst " + numInstancesArg + " " + instanceTypeArg + debugString
                    + " " + _jobGuid;

                Dictionary<string, string> envVars = new Dictionary<string, string>();

                envVars[_evkey] = _evval;

                PythonScriptOutput output = PythonScriptManagment.RunPythonScript(args, envVars);

                #region Save Errors...
                foreach (string outItem in output.Errors)
                {
                    _sim.bldgdescName = null;
                    _sim.HandleError(null, outItem);
                }
                #endregion

                if (output.Errors.Count > 0)
                    return false;

                return true;
            }
            catch (Exception ex)
            {
                amazonRunnerLogger.ErrorException(ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// Runs retrieve_results through _sr from the modeling directory, using the configured
        /// Python file as the program, so output is streamed to multiStdOutEvent while it runs.
        /// </summary>
        private static bool RetrieveResults(string outputpathArg)
        {
            try
            {
                if (string.IsNullOrEmpty(_jobGuid))
                    return false;

                #region Retrieving results...
                SimStatusEventArgs ssea = new SimStatusEventArgs(string.Empty, SimulationStatus.RETRIEVING_RESULTS,
                    _engineType.ToString(),
                    "HPCAmazon", null);

                if (_simStateChangeEvent != null)
                    _simStateChangeEvent(MethodBase.GetCurrentMethod().DeclaringType, ssea);
                #endregion

                string args = "\"" + _pythonPath + "\" retrieve_results " + _jobGuid + " \"" + outputpathArg + "\"";

                string exeDir = Path.Combine(ApplicationInfo.StartupPath, BEoptCommon.Properties.Settings.Default.ModelingDirectory);

                Dictionary<string, string> envVars = new Dictionary<string, string>();

                envVars[_evkey] = _evval;

                bool success = _sr.RunMultiOutputScript(exeDir, BEoptCommon.Properties.Settings.Default.PythonFile, args, false, envVars);

                if (!success)
                {
                    return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                amazonRunnerLogger.ErrorException(ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// The abort flag is set before the shutdown, so a CallPython in progress returns false at
        /// its next check instead of going on.
        /// </summary>
        public static void Stop()
        {
            try
            {
                _aborting = true;

                ShutDownInstances();
            }
            catch (Exception ex)
            {
                amazonRunnerLogger.ErrorException(ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// Returns true without shutting down in debug mode, when a debug GUID is held, or when no
        /// instances were started; otherwise runs shut_down --force for the current GUID.
        /// </summary>
        public static bool ShutDownInstances()
        {
            try
            {
                #region Remote desktop check
                if (_debugAllowRemoteDesktop)
                    return true;
                #endregion

                #region Saved instance check
                if (!string.IsNullOrEmpty(_debugJobGuid))
                    return true;
                #endregion

                #region If a batch of HPC runs had zero simulation files to run...
                if (string.IsNullOrEmpty(_jobGuid))
                    return true;
                #endregion

                #region Shutting down instances...
                SimStatusEventArgs ssea = new SimStatusEventArgs(string.Empty, SimulationStatus.SHUTTING_DOWN, 
                    _engineType.ToString(),
                    "HPCAmazon", null);

                if (_simStateChangeEvent != null)
                    _simStateChangeEvent(MethodBase.GetCurrentMethod().DeclaringType, ssea);
                #endregion

                string args = "\"" + _pythonPath + "\" shut_down --force " + _jobGuid;

                Dictionary<string, string> envVars = new Dictionary<string, string>();

                envVars[_evkey] = _evval;

                PythonScriptOutput output = PythonScriptManagment.RunPythonScript(args, envVars);

                #region Save Errors...
                foreach (string outItem in output.Errors)
                {
                    _sim.bldgdescName = null;
                    _sim.HandleError(null, outItem);
                }
                #endregion

                // Cleared even when the script reported errors, so a repeated call returns early
                // and the next CallPython starts new instances.
                _jobGuid = string.Empty;

                if (output.Errors.Count > 0)
                    return false;

                return true;
            }
            catch (Exception ex)
            {
                amazonRunnerLogger.ErrorException(ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// Forwards every output line to the Sim, and treats a line starting with "---&gt;" as a
        /// finished building file: for "---&gt; case1.xml" the name "case1.xml" has its cost and
        /// simulation output processed and a POST_PROCESSED event is raised.
        /// </summary>
        private static void multiStdOutEvent(Object sendingProcess, DataReceivedEventArgs outLine)
        {
            try
            {
                _sim.bldgdescName = null;
                _sim.multiStdOutEvent(null, outLine);

                #region Process a building file...
                // Data is null for the end-of-stream event, so it is checked before StartsWith.
                if (outLine.Data != null && outLine.Data.StartsWith("--->"))
                {
                    string bldgdesc_name = outLine.Data.Replace("--->", "").Trim();

                    _sim.bldgdescName = bldgdesc_name;
                    _sim.ProcessPreProcessOutputFiles(_sim.GetCostsFile);
                    _sim.ProcessPostProcessOutputFiles(_sim.GetSimOutFile);

                    SimStatusEventArgs ssea = new SimStatusEventArgs(Path.GetFileName(bldgdesc_name),
                        SimulationStatus.POST_PROCESSED,
                        _engineType.ToString(),
                        "HPCAmazon", null);

                    if (_simStateChangeEvent != null)
                        _simStateChangeEvent(MethodBase.GetCurrentMethod().DeclaringType, ssea);
                }
                #endregion
            }
            catch (Exception ex)
            {
                amazonRunnerLogger.ErrorException(ex.Message, ex);
                throw ex;
            }
        }

        /// <summary>
        /// Forwards each error line to the Sim with the building name cleared first, as the output
        /// handler does for ordinary lines.
        /// </summary>
        private static void multiErrorOutEvent(Object sendingProcess, DataReceivedEventArgs outLine)
        {
            try
            {
                _sim.bldgdescName = null;
                _sim.multiErrOutEvent(null, outLine);
            }
            catch (Exception ex)
            {
                amazonRunnerLogger.ErrorException(ex.Message, ex);
                throw ex;
            }
        }
    }
}
