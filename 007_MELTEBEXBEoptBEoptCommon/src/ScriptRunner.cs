/*
 * Starts an external command through RunProc and collects its output in one of two ways.
 * RunSingleOutputScript sends both output streams to SingleStdOutEvent, which joins the lines into
 * stdOutString, and then returns that string. RunMultiOutputScript instead attaches the caller's
 * handlers from StdOutHandlers and ErrOutHandlers, keeps the process in _theProcess, blocks until
 * it exits and reports success from the exit code. stdOutString and _theProcess are shared
 * instance state, so one runner should run one process at a time.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using NLog;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public class ScriptRunner
    {
        /// <summary>
        /// Only RunMultiOutputScript assigns this field. TheProcessID and TheProcessHasExited read
        /// it, so they fail with a null reference before that call.
        /// </summary>
        private RunProc _theProcess;
        public Boolean IsRunning { get; set; }
        public processExitDelegate ExitDelegate { get; set; }
        private string stdOutString;
        private readonly List<DataReceivedEventHandler> _stdOutHandlers;
        private readonly List<DataReceivedEventHandler> _errOutHandlers;
        private static readonly Logger scriptRunnerLogger = LogManager.GetCurrentClassLogger();

        public ScriptRunner()
        {
            this._stdOutHandlers = new List<DataReceivedEventHandler>();
            this._errOutHandlers = new List<DataReceivedEventHandler>();
        }

        public Int32 TheProcessID
        {
            get
            {
                return _theProcess.Id;
            }

        }

        public Boolean TheProcessHasExited
        {
            get
            {
                return _theProcess.HasExited;
            }
        }

        /// <summary>
        /// If bWaitForExit is false, the returned string holds only the lines received before the
        /// return, which is often none. If it is true, the parameterless WaitForExit also waits for
        /// the redirected streams to reach their end.
        /// </summary>
        public string RunSingleOutputScript(string workingDir, string procName, string procArgs, bool bWaitForExit, bool showWindow)
        {
            try
            {
                stdOutString = "";
                RunProc theProcess = new RunProc(workingDir, procName, procArgs, showWindow);
                IsRunning = true;
                theProcess.OutputDataReceived += new DataReceivedEventHandler(SingleStdOutEvent);
                // Standard error goes to the same handler, so the result mixes both streams in the
                // order the lines arrive.
                theProcess.ErrorDataReceived += new DataReceivedEventHandler(SingleStdOutEvent);
                theProcess.Start();
                theProcess.BeginOutputReadLine();
                theProcess.BeginErrorReadLine();
                if (bWaitForExit)
                {
                    theProcess.WaitForExit();
                }
            }
            catch (Exception e)
            {
                throw e;
            }
            return stdOutString;
        }

        public Boolean RunMultiOutputScript(string workingDir, string procName, string procArgs, bool showWindow = false, IDictionary<string, string> envvars = null)
        {
            Boolean bReturnValue=false;
            try
            {
                stdOutString = "";
                this._theProcess = new RunProc(workingDir, procName, procArgs, showWindow);
                // Each entry adds to or replaces a variable inherited from the current
                // environment. For example, {"PATH":"/x"} replaces PATH for the child process
                // only.
                if (envvars != null)
                    foreach (var v in envvars) _theProcess.StartInfo.EnvironmentVariables[v.Key] = v.Value;
                IsRunning = true;
                // Handlers must already be in the lists before this call. Handlers added later
                // apply only to the next run.
                foreach (DataReceivedEventHandler dataReceivedEventMethod in this._stdOutHandlers)
                {
                    _theProcess.OutputDataReceived += dataReceivedEventMethod;
                }

                foreach (DataReceivedEventHandler dataReceivedEventMethod in this._errOutHandlers)
                {
                    _theProcess.ErrorDataReceived += dataReceivedEventMethod;
                }

                // Exited is raised because RunProc sets EnableRaisingEvents. A delegate assigned
                // after Start is not hooked for this run.
                if (this.ExitDelegate != null)
                {
                    _theProcess.Exited += this.TheProcess_Exited;
                }

                _theProcess.Start();
                _theProcess.BeginOutputReadLine();
                _theProcess.BeginErrorReadLine();
                _theProcess.WaitForExit();
                IsRunning = false;
            }
            catch (Exception e)
            {
                scriptRunnerLogger.ErrorException(e.Message, e);
                throw e;
            }

            // ExitCode is read before Close, which frees the process data that ExitCode depends
            // on.
            if (this._theProcess.ExitCode == 0)
            {
                bReturnValue = true;
            }
            else
            {
                bReturnValue = false;
            }

            try
            {
                this._theProcess.Close();
            }
            catch (InvalidOperationException e)
            {
                scriptRunnerLogger.ErrorException(e.Message, e);
                scriptRunnerLogger.Info("InvalidOperationException on theProcess.Close(). Not fatal; moving on.");
            }

            return bReturnValue;
        }

        private void TheProcess_Exited(object sender, EventArgs e)
        {
            this.ExitDelegate.Invoke();
        }

        private void SingleStdOutEvent(object sendingProcess, DataReceivedEventArgs outLine)
        {
            // Empty and null lines are dropped, and null marks the end of a stream. The lines "a",
            // "" and "b" give "a" + NewLine + "b".
            if (!String.IsNullOrEmpty(outLine.Data))
            {
                if (stdOutString != "")
                {
                    stdOutString = stdOutString + Environment.NewLine;
                }
                stdOutString = stdOutString + outLine.Data;
            }
        }

        public List<DataReceivedEventHandler> StdOutHandlers
        {
            get{return this._stdOutHandlers;}
        }

        public List<DataReceivedEventHandler> ErrOutHandlers
        {
            get{return this._errOutHandlers;}
        }
    }
}
