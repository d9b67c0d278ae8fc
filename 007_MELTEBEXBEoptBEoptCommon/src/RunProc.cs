using System;
using NLog;

namespace MELTEBEX.BEopt.BEoptCommon
{
    /// <summary>
    /// Process preset to run without the shell, with both output streams redirected and exit events
    /// enabled; it is not started here.
    /// </summary>
    public class RunProc : System.Diagnostics.Process
    {
        private static readonly Logger processLogger = LogManager.GetCurrentClassLogger();

        public RunProc(string workingDir, string procName, string procArgs, bool showWindow)
        {
            try
            {
                // Off Windows the command shell's "cmd /C line" runs as "sh -c 'line'".
                if (CommonMethods.RunningOnUnix && procName == "cmd" && procArgs.StartsWith("/C "))
                {
                    procName = "sh";
                    procArgs = "-c '" + procArgs.Substring(3).Replace("'", "'\\''") + "'";
                }
                StartInfo.WorkingDirectory = workingDir;
                StartInfo.FileName = procName;
                StartInfo.Arguments = procArgs;
                StartInfo.CreateNoWindow = !showWindow;
                // Redirecting standard output and error needs UseShellExecute false.
                StartInfo.UseShellExecute = false;
                StartInfo.RedirectStandardOutput = true;
                StartInfo.RedirectStandardError = true;
                // Without this the Exited event is never raised.
                EnableRaisingEvents = true;
            }
            catch (Exception e)
            {
                processLogger.ErrorException(e.Message, e);
                throw e;
            }
        }
    }
}
