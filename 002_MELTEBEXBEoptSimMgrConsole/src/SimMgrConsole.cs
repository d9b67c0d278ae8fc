/*
 * A command-line front end that checks that no other process of the same name is running, parses
 * options into cmdLineOptions, and maps the engine directory to an engine type. It then checks the
 * Unix-only python and wine paths and hands everything to SimMgr.Start. SimMgr reports back
 * through three callbacks passed at creation and two events, and the console logs those event
 * reports through NLog. The order matters: the handlers are wired before Start so every status
 * change during the run is logged. Every failure prints a message and returns from Main.
 */
using System;
using NLog;
using MELTEBEX.BEopt.SimMgrNS;
using MELTEBEX.BEopt.BEoptCommon;
using CommandLine;
using CommandLine.Text;
using System.Diagnostics;

namespace MELTEBEX.BEopt.SimMgrConsole
{
    class SimMgrConsole
    {
        private static Logger simMgrConsoleLogger = LogManager.GetCurrentClassLogger();

        static void Main(string[] args)
        {
            LogEventInfo e = new LogEventInfo(LogLevel.Debug, "", "Pass my custom value");
            e.Properties["ProcName"] = "Main";

            // don't allow multiple instantiations
            Process currentProcess = Process.GetCurrentProcess();
            string nameOfProcess = currentProcess.ProcessName;

            // The list includes the current process, so a count above one means another process
            // with this exact name is running.
            if (Process.GetProcessesByName(nameOfProcess).Length > 1)
            {
                Console.WriteLine("Sim Manager Console is already running. Aborting...");
                return;
            }

            cmdLineOptions options = new cmdLineOptions();
            CommandLineParser parser = new CommandLineParser(
                new CommandLineParserSettings(Console.Error));
            // The parser prints its own errors to standard error, and a false return (for example,
            // a missing required option) ends the program before the manager is created.
            if (!parser.ParseArguments(args, options))
            {
                return;
            }

            // Event handlers
            SimMgr mgr = SimMgr.Instance(stdOutEvent, stdErrEvent, runStateChange);
            // Subscribed before Start so that status changes raised while simulations run are not
            // missed.
            mgr.SimStateChangeEvent += new simEventHandler(mgr_simStateChangeEvent);
            mgr.SimMgrStateChangeEvent += new simMgrEventHandler(mgr_simMgrStateChangeEvent);

            // get simulation engine type
            SimEngine.SimEngineType? simEngineType = SimMgr.simEngineDirectoryToType(options.simEngineDirectory);
            // Null means the directory does not match any engine type known to SimMgr, so there is
            // nothing to run.
            if (simEngineType == null)
            {
                Console.WriteLine("Simulation engine directory is not valid. Aborting...");
                return;
            }
            // The null case has already returned, so this cast takes the value out of the
            // nullable.
            SimEngine.SimEngineType simEngine = (SimEngine.SimEngineType)(simEngineType);

            // require python and wine on Unix systems
            if (CommonMethods.RunningOnUnix)
            {
                if (String.IsNullOrEmpty(options.PythonPath))
                {
                    Console.WriteLine("You must supply the pythonPath argument on Unix machines. Aborting...");
                    return;
                }

                // Wine is demanded only for DOE2, so other engine types run on Unix with just the
                // python path.
                if (simEngine == SimEngine.SimEngineType.DOE2
                      && String.IsNullOrEmpty(options.winePath))
                {
                    Console.WriteLine("You must supply the winePath argument on Unix machines when running DOE2. Aborting...");
                    return;
                }
            }

            try
            {
                // Catch order matters: the two BEopt exception types come first and print their
                // ErrorMessage, and any other exception falls through to the general handler's
                // Message.
                mgr.Start(options.inputData, options.simEngineDirectory, options.simProjsDirectory, options.outputDataDirectory, options.PreProcessScript, options.PostProcessScript, options.numProcessors, options.PythonPath, options.winePath, options.summaryOutput);
            }
            catch (NonFatalBEoptException e1)
            {
                Console.WriteLine(e1.ErrorMessage);
                return;
            }
            catch (FatalBEoptException e1)
            {
                Console.WriteLine(e1.ErrorMessage);
                return;
            }
            catch (Exception e1)
            {
                Console.WriteLine(e1.Message);
                return;
            }
        }

        /// <summary>
        /// Empty body, so standard output text from simulations that reaches this callback is not
        /// shown by the console.
        /// </summary>
        public static void stdOutEvent(string data, SimStatusEventArgs e)
        {
        }
        /// <summary>
        /// Empty body, so standard error text reaching this callback is dropped as well.
        /// </summary>
        public static void stdErrEvent(string data, SimStatusEventArgs e)
        {
        }
        /// <summary>
        /// Runs on every run state change; instances are shut down only when the run reaches
        /// FINISHED.
        /// </summary>
        static void runStateChange(RunState state)
        {
            // if sim is complete, shutdown all instances
            if (state == RunState.FINISHED)
            {
                HPCAmazon.ShutDownInstances();
            }
        }

        /// <summary>
        /// Logs manager-wide status at Info, with ProcName fixed to "SimMgrConsole" so these
        /// entries are separate from per-processor simulation entries.
        /// </summary>
        static private void mgr_simMgrStateChangeEvent(object sender, SimMgrStatusEventArgs e)
        {
            string d = e.SimStatus.ToString();
            LogEventInfo lei = new LogEventInfo(LogLevel.Info, "SimMgrLogger", d);
            lei.Properties["ProcName"] = "SimMgrConsole";
            // Frame 1 is the method that raised this event, not this handler, so Caller records
            // who fired it.
            string executingFuncName = new System.Diagnostics.StackTrace().GetFrame(1).GetMethod().Name;
            // Prefixes the declaring type, giving "Type.Method" in the Caller property.
            executingFuncName = new System.Diagnostics.StackTrace().GetFrame(1).GetMethod().ReflectedType + "." + executingFuncName;
            lei.Properties["Caller"] = executingFuncName;
            simMgrConsoleLogger.Log(lei);
        }

        /// <summary>
        /// Logs per-simulation status, for example file "a.xml" gives "a.xml - " followed by the
        /// status text, tagged with the processor so parallel runs can be told apart.
        /// </summary>
        static private void mgr_simStateChangeEvent(object sender, SimStatusEventArgs e)
        {
            string d = e.FileName + " - " + e.SimStatus.ToString();
            LogEventInfo lei = new LogEventInfo(LogLevel.Info, "SimMgrLogger", d);
            lei.Properties["ProcName"] = e.Processor;
            string executingFuncName = new System.Diagnostics.StackTrace().GetFrame(1).GetMethod().Name;
            executingFuncName = new System.Diagnostics.StackTrace().GetFrame(1).GetMethod().ReflectedType + "." + executingFuncName;
            lei.Properties["Caller"] = executingFuncName;
            simMgrConsoleLogger.Log(lei);
        }
    }

    /// <summary>
    /// Filled in by CommandLineParser; each option passes null as its short name, so only the long
    /// "--name=value" form is used, and field initialisers act as defaults when an option is
    /// absent.
    /// </summary>
    public class cmdLineOptions
    {
        [Option(null, "inputData", Required = true, HelpText = "Path to building description xml input file(s); can be a file or directory.")]
        public string inputData;
        [Option(null, "simEngineDirectory", Required = true, HelpText = "Directory of simulation engine installation.")]
        public string simEngineDirectory;
        [Option(null, "simProjsDirectory", Required = false, HelpText = "Directory under which all simulation processing takes place.*")]
        public string simProjsDirectory;
        [Option(null, "outputDataDirectory", Required = false, HelpText = "Directory of output files. Default: inputData directory.")]
        public string outputDataDirectory;
        /// <summary>
        /// Stays 1 unless --processors is given, and is passed to Start unchanged.
        /// </summary>
        [Option(null, "processors", Required = false, HelpText = "Number of processors to use. Default: 1.")]
        public int numProcessors = 1;
        [Option(null, "preProcessScript", Required = false, HelpText = "Name of pre-simulation script to run, which generates simulation input files.")]
        public string PreProcessScript = "";
        [Option(null, "postProcessScript", Required = false, HelpText = "Name of post-simulation script to run which processes simulation output files.")]
        public string PostProcessScript = "";
        /// <summary>
        /// A flag that stays false unless the option appears.
        /// </summary>
        [Option(null, "summaryOutput", Required = false, HelpText = "Only produce the summary output files (Costs.out and Sim.out), not all output files.")]
        public bool summaryOutput;
        [Option(null, "pythonPath", Required = false, HelpText = "The path of the python v2 binary file. Only required on Unix machines.")]
        public string PythonPath = "";
        [Option(null, "winePath", Required = false, HelpText = "The path of the wine binary file. Only required on Unix machines if running DOE2.")]
        public string winePath = "";

        /// <summary>
        /// The name and version printed at the top of the help screen.
        /// </summary>
        private HeadingInfo _headingInfo = new HeadingInfo("BEopt.SimMgrConsole", "2.2.0.1");

        /// <summary>
        /// The HelpOption attribute tells the parser to call this method when help is requested.
        /// </summary>
        [HelpOption(HelpText = "Display this help screen.")]
        public string GetUsage()
        {
            HelpText help = new HelpText(_headingInfo);
            help.AdditionalNewLineAfterOption = true;
            help.Copyright = new CopyrightInfo(
                "MELTEBEX", 2013);
            help.AddPreOptionsLine(
            "Usage: BEopt --inputData=<xml input file or dir>");
            help.AddPreOptionsLine(
            "             --simEngineDirectory=<simulation engine dir>");
            help.AddPostOptionsLine(" * simProjsDirectory default:");
            // Computed each time help is built, so the default shown matches what SimMgr reports
            // on this machine.
            help.AddPostOptionsLine(" " + SimMgr.GetDefaultBaseDirectory());
            help.AddPostOptionsLine("");
            help.AddPostOptionsLine("");
            help.AddOptions(this);
            // HelpText is returned through its conversion to string, and it holds the pre-lines,
            // the option list added just above, and the post-lines.
            return help;
        }       
    }
}
