/*
 * Runs the 7-Zip executable named in settings to extract, add to or list an archive, using one
 * shared ScriptRunner started in the application's startup directory. Each method clears the
 * runner's handlers and re-registers the error handler, which logs every non-empty error line.
 * Only listing also registers the output handler. That handler skips output lines until a header
 * line starting with "Date" appears, then takes each later line that contains a dot as a file
 * entry. The runner, flag and list are static, so all calls share them. Exceptions are logged and
 * rethrown.
 */
using NLog;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using MELTEBEX.BEopt.BEoptCommon.Properties;

namespace MELTEBEX.BEopt.BEoptCommon
{
    /// <summary>
    /// Class that will manage the running of 7zip process.
    /// </summary>
    public static class SevenZipManagement
    {
        static Logger sevenzipRunnerLogger = LogManager.GetCurrentClassLogger();

        private static ScriptRunner _sr = new ScriptRunner();

        /// <summary>
        /// extract zip file
        /// </summary>
        /// <param name="filename">Zip file</param>
        /// <param name="outdir">destination directory.</param>
        public static void ExtractFiles(string filename, string outdir, string filter = "")
        {
            try
            {
                _sr.ErrOutHandlers.Clear();
                _sr.ErrOutHandlers.Add(multiStdErrEvent);
                //run the process
                _sr.StdOutHandlers.Clear(); 
                // The "e" command extracts every matching file straight into outdir without its
                // stored folder paths, and -aoa overwrites existing files without prompting.
                string sCmdArgs = "e " + '"' + filename + '"' + " -o" + '"' + outdir + '"' + " -aoa";  //remember the "-" infront of the "o" specifies the directory, but no space seperates the "-" from the absolute path
                // A non-empty filter is appended as is, without quotes. It can be a wildcard such
                // as *.csv or several names separated by spaces.
                if (!string.IsNullOrEmpty(filter))
                {
                    sCmdArgs += " " + filter;
                }
                // The runner's return value is ignored, so a failed extraction shows up only as
                // logged error lines.
                _sr.RunMultiOutputScript(ApplicationInfo.StartupPath, Settings.Default.SevenZipExe, sCmdArgs);

            }
            catch (Exception e)
            {
                sevenzipRunnerLogger.ErrorException(e.Message, e);
                throw e;
            }

        }


        /// <summary>
        /// compress a file
        /// </summary>
        /// <param name="filetoadd"></param>
        /// <param name="filename"></param>
        public static void CompressToFile(string filetoadd, string filename)
        {
            try
            {
                _sr.ErrOutHandlers.Clear();
                _sr.ErrOutHandlers.Add(multiStdErrEvent);
                //run the process
                _sr.StdOutHandlers.Clear(); 
                // Adds filetoadd to the archive at filename at compression level 3, giving for
                // example: a -mx=3 "out.7z" "in.txt". Its return value is ignored as well.
                string sCmdArgs = "a -mx=3 " + '"' + filename + '"' + " " + '"' + filetoadd + '"';
                _sr.RunMultiOutputScript(ApplicationInfo.StartupPath, Settings.Default.SevenZipExe, sCmdArgs);
            }
            catch (Exception e)
            {
                sevenzipRunnerLogger.ErrorException(e.Message, e);
                throw e;
            }
        }

        /// <summary>
        /// list files in archive and return them in a list
        /// </summary>
        /// <param name="FileToList"></param>
        /// <returns></returns>
        public static IList<String> ListFiles(string FileToList)
        {
            try
            {
                _sr.ErrOutHandlers.Clear();
                _sr.ErrOutHandlers.Add(multiStdErrEvent);
                //run the process
                _sr.StdOutHandlers.Clear(); 
                _sr.StdOutHandlers.Add(multiStdOutEvent);
                // The list and flag are reset before the run, because the output handler appends
                // to them for the whole run.
                _filelist.Clear();
                _startList = false;
                string sCmdArgs = "l " + '"' + FileToList + '"';
                _sr.RunMultiOutputScript(ApplicationInfo.StartupPath, Settings.Default.SevenZipExe, sCmdArgs);
                // Returns the shared static list itself, so the next ListFiles call clears and
                // refills the list that earlier callers hold.
                return _filelist;
            }
            catch (Exception e)
            {
                sevenzipRunnerLogger.ErrorException(e.Message, e);
                throw e;
            }
        }

        /// <summary>
        /// _startList becomes true once the listing header is seen, and _filelist gathers the names
        /// for the current ListFiles run.
        /// </summary>
        static bool _startList = false;
        static IList<String> _filelist = new List<string>();


        #region Callback event handlers
        private static void multiStdOutEvent(object sendingProcess, DataReceivedEventArgs outLine)
        {
            try
            {
                if (outLine.Data==null)
                {
                    return;
                }
                // The last space-separated token is taken as the name. For example, a line ending
                // in "1024  512  data.csv" yields "data.csv". A name that contains spaces keeps
                // only its last word, and lines with no dot are skipped.
                if (_startList && outLine.Data.Contains("."))
                {
                    string[] splitLine = outLine.Data.Trim().Split(' ');
                    string filename = splitLine[splitLine.Length - 1];
                    _filelist.Add(filename);
                }
                // The flag is set after the check above, so the header line itself is never added.
                if (!_startList && outLine.Data.Trim().StartsWith("Date"))
                {
                    _startList = true;
                }
            }
            catch (Exception e)
            {
                sevenzipRunnerLogger.ErrorException(e.Message, e);
                throw e;
            }
        }

        private static void multiStdErrEvent(object sendingProcess, DataReceivedEventArgs outLine)
        {
            try
            {
                // Null or empty error lines are dropped. The rest are only logged, not collected.
                if (outLine == null || string.IsNullOrEmpty(outLine.Data))
                {
                    return;
                }
                sevenzipRunnerLogger.Error(outLine.Data);
            }
            catch (Exception e)
            {
                sevenzipRunnerLogger.ErrorException(e.Message, e);
                throw e;
            }
        }
        #endregion

    }
}
