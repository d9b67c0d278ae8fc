/*
 * Runs the Python file named in settings through one shared ScriptRunner and gathers its standard
 * output and error lines into a PythonScriptOutput. Each run clears and re-registers both handlers
 * and clears the static buffers before starting, and the handlers then append lines as the process
 * emits them. The runner, the buffers and the current argument string are static with no lock, so
 * concurrent runs would share them. Exceptions are logged and then rethrown.
 */
using NLog;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using MELTEBEX.BEopt.BEoptCommon.Properties;

namespace MELTEBEX.BEopt.BEoptCommon
{
    /// <summary>
    /// Class that will manage the call of the python script
    /// </summary>
    public static class PythonScriptManagment
    {
        private static ScriptRunner _sr = new ScriptRunner();

        static Logger scriptRunnerLogger = LogManager.GetCurrentClassLogger();

        private static List<string> _srError = new List<string>();
        private static List<string> _srOutput = new List<string>();

        /// <summary>
        /// Kept only so that each logged error line can name the arguments of the run that produced
        /// it.
        /// </summary>
        private static string _pythonArgs;

        public static PythonScriptOutput RunPythonScript(string PythonArgs)
        {
            // This overload passes an empty set of extra environment variables.
            return RunPythonScript(PythonArgs, new Dictionary<string, string>());
        }

        public static PythonScriptOutput RunPythonScript(string PythonArgs, IDictionary<string, string> envvars)
        {
            bool scriptCompleted = false;

            try
            {
                _pythonArgs = PythonArgs;

                // The script runs from the modeling directory under the application's startup
                // path.
                string workingDirectory = Path.Combine(ApplicationInfo.StartupPath, Settings.Default.ModelingDirectory);

                //run the process
                _sr.StdOutHandlers.Clear();
                _sr.StdOutHandlers.Add(multiStdOutEvent);
                _srOutput.Clear();
                _sr.ErrOutHandlers.Clear();
                _sr.ErrOutHandlers.Add(multiErrorOutEvent);
                _srError.Clear();
                // The runner's return value is passed through unchanged as ScriptCompleted.
                scriptCompleted = _sr.RunMultiOutputScript(workingDirectory, Settings.Default.PythonFile, PythonArgs, envvars:envvars);

                // Passes copies of the static lists, so the next run does not clear the
                // result the caller holds.
                var returnPyOut = new PythonScriptOutput(scriptCompleted, new List<string>(_srOutput), new List<string>(_srError));
                return returnPyOut;
            }
            catch (Exception e)
            {
                scriptRunnerLogger.ErrorException(e.Message, e);
                // The exception is logged here and then rethrown to the caller.
                throw e;
            }
        }

        #region Callback event handlers
        private static void multiStdOutEvent(object sendingProcess, DataReceivedEventArgs outLine)
        {
            try
            {
                // Null Data marks the end of the stream and is skipped. Empty lines are kept here,
                // unlike in the error handler.
                if (outLine.Data != null)
                {
                    _srOutput.Add(outLine.Data);
                }

            }

            catch (Exception e)
            {
                scriptRunnerLogger.ErrorException(e.Message, e);
                throw e;
            }
        }

        private static void multiErrorOutEvent(object sendingProcess, DataReceivedEventArgs outLine)
        {
            try
            {
                // Null and empty lines are dropped. Each kept line is logged as "args | message"
                // and also collected.
                if (!string.IsNullOrEmpty(outLine.Data))
                {
                    scriptRunnerLogger.Error(_pythonArgs + " | " + outLine.Data);
                    _srError.Add(outLine.Data);
                }
            }
            catch (Exception e)
            {
                scriptRunnerLogger.ErrorException(e.Message, e);
                throw e;
            }
        }
        #endregion
    }

    /// <summary>
    /// Result of one run: whether it completed, plus the output lines and error lines in the order
    /// they were received.
    /// </summary>
    public class PythonScriptOutput
    {
        public bool ScriptCompleted { get; private set; }

        public IList<string> Errors { get; private set; }
        public IList<string> Output { get; private set; }

        public PythonScriptOutput(bool scriptCompleted, IList<string> output, IList<string> errors)
        {
            ScriptCompleted = scriptCompleted;
            Output = output;
            Errors = errors;
        }
    }
}
