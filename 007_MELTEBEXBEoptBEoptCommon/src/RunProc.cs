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
                    string line = procArgs.Substring(3);
                    // As cmd does, a line that starts with a quote loses that quote and its last one.
                    int lastQuote = line.LastIndexOf('"');
                    if (line.StartsWith("\"") && lastQuote > 0)
                        line = line.Substring(1, lastQuote - 1) + line.Substring(lastQuote + 1);
                    procArgs = "-c '" + line.Replace("'", "'\\''") + "'";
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
