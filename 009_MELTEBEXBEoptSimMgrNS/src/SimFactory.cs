using NLog;
using System;
using System.Threading;
using System.Globalization;

namespace MELTEBEX.BEopt.SimMgrNS
{
    /// <summary>
    /// Creates Sim objects paired with their own unstarted worker thread.
    /// </summary>
    public class SimFactory
    {
        private static readonly Logger simFactoryLogger = LogManager.GetCurrentClassLogger();
        private readonly Thread[] runThreadArray;

        public int NumProcessors { get; set; }

        public SimFactory()
        {
            try
            {
                // Sized once per factory; the thread is created but not started, the caller starts
                // it.
                NumProcessors = Environment.ProcessorCount;
                runThreadArray = new Thread[NumProcessors];
            }
            catch (Exception ex)
            {
                // Log exception. Then rethrow to calling program.
                simFactoryLogger.ErrorException(ex.Message, ex);
                throw;
            }
        }

        public Sim GetSim()
        {
            try
            {
                // A console run names an engine folder and gets that engine's runner; otherwise
                // the base runner runs the program's own workflow.
                Sim aSim = String.IsNullOrEmpty(Sim.simEngineDirectory) ? new Sim() : Sim.simType switch
                {
                    SimEngine.SimEngineType.EnergyPlus => new EPlusSim(),
                    SimEngine.SimEngineType.DOE2 => new Doe2Sim(),
                    SimEngine.SimEngineType.CSE => new CSESim(),
                    _ => (Sim)new SEEMSim()
                };
                ThreadStart threadStart = new ThreadStart(aSim.RunSim);
                // Every Sim reuses slot zero, so the array holds only the most recent thread; the
                // other slots stay null.
                runThreadArray[0] = new Thread(threadStart);
                aSim.SimThread = runThreadArray[0];
                // Formats numbers and dates in en-US so simulation input and output parse the same
                // on any machine locale.
                aSim.SimThread.CurrentCulture = new CultureInfo("en-US", false);
                return aSim;
            }
            catch (Exception ex)
            {
                // Log exception. Then rethrow to calling program.
                simFactoryLogger.ErrorException(ex.Message, ex);
                throw;
            }
        }
    }



}
