/*
 * Writes UI events to an NLog logger and tags each one with the calling method. The static
 * constructor writes a startup banner with the product version and the time, once, before the
 * first LogUIEvent entry. LogUIEvent looks one stack frame up to get the caller's type and method
 * name. When ParamValues is non-empty, it is appended after " - ".
 */
using System; 
using System.Diagnostics;
using NLog;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public static class UIEventLogger
    {
        private static readonly Logger _logger;
        static UIEventLogger()
        {
            _logger = LogManager.GetCurrentClassLogger();
            LogEventInfo _lei = new LogEventInfo(LogLevel.Info, "BEoptCommon", Environment.NewLine + Environment.NewLine + "*** BEOPT V" + ApplicationInfo.GetProductVersion() + " APPLICATION STARTING ***  " + DateTime.Now + Environment.NewLine);
            _logger.Log(_lei);
        }

        public static void LogUIEvent(string ParamValues="")
        {
            try
            {
                var sf = new StackFrame(1);
                var mb = sf.GetMethod();

                LogEventInfo _lei;
                
                if (String.IsNullOrEmpty(ParamValues))
                {
                    _lei = new LogEventInfo(LogLevel.Info, "BEoptCommon", mb.DeclaringType + "." + mb.Name);
                }
                else
                {
                    // Produces for example "MELTEBEX.BEopt.BEoptCommon.StringInputForm.BtnOK_Click
                    // - sender: ...".
                    _lei = new LogEventInfo(LogLevel.Info, "BEoptCommon", mb.DeclaringType + "." + mb.Name + " - " + ParamValues);
                }
                _logger.Log(_lei);
            }
            catch (Exception ex)
            {
                // Failures are shown to the user instead of being thrown back into the UI handler
                // that called.
                ErrorDisplayForm.ShowError(ex);
            }
        }
    }
}
