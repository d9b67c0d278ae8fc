/*
 * Drives the simulation manager directly on a one-file job with a chosen workflow program and
 * checks the statuses and output text it reports. Each test writes a small building description
 * into its own temporary folder. Run then swaps the OpenStudioExe setting to the given program,
 * subscribes to the manager's three events, starts one job and blocks until FINISHED is reported.
 * The handlers are removed in finally because the manager is shared by the whole process, so a
 * failed wait cannot leave them attached for later tests. Dispose restores the setting and deletes
 * the folder.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.BEoptCommon.Properties;
using MELTEBEX.BEopt.SimMgrNS;
using Xunit;
using SimulationStatus = MELTEBEX.BEopt.BEoptCommon.CommonEnums.SimulationStatus;

namespace MELTEBEX.BEopt.Tests
{
    public class SimMgrTests : IDisposable
    {
        // SimMgr is one instance per process and keeps the handlers of its first caller.
        private readonly SimMgr _mgr = SimMgr.Instance((d, e) => { }, (d, e) => { }, s => { });
        private readonly string _dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        /// <summary>
        /// The setting's value when the test starts; Run overwrites this process-wide setting, and
        /// Dispose puts it back.
        /// </summary>
        private readonly string _workflow = Settings.Default.OpenStudioExe;

        public SimMgrTests() { Directory.CreateDirectory(_dir); }
        public void Dispose() { Settings.Default.OpenStudioExe = _workflow; CommonMethods.DirDeleteIfExists(_dir); }

        private string Building(int walls)
        {
            string xml = Path.Combine(_dir, "1.xml");
            // new string[walls] is used only for its length: Building(3) writes three identical
            // wall elements of area 10.
            File.WriteAllText(xml, "<bldgdesc><geometry><walls>" + string.Concat(new string[walls].Select(w => "<wall area=\"10\" />")) + "</walls></geometry></bldgdesc>");
            return xml;
        }

        /// <summary>Runs the file through SimMgr on the given workflow program; the states and texts it reports.</summary>
        private (List<(string, SimulationStatus)> states, List<string> outputs) Run(string workflow, string xml)
        {
            Settings.Default.OpenStudioExe = workflow;
            var states = new List<(string, SimulationStatus)>();
            var outputs = new List<string>();
            var finished = new ManualResetEventSlim();
            // The handlers can be called off the test thread, so both lists are locked while
            // appending; FINISHED releases the wait.
            simEventHandler onState = (s, e) => { lock (states) states.Add((e.FileName, e.SimStatus)); };
            simOutputEventHandler onOutput = (data, file, xmlName) => { lock (outputs) outputs.Add(xmlName + ": " + data); };
            simMgrEventHandler onMgr = (s, e) => { if (e.SimStatus == SimMgrStatusEventArgs.Status.FINISHED) finished.Set(); };
            _mgr.SimStateChangeEvent += onState;
            _mgr.SimOutputReadEvent += onOutput;
            _mgr.SimMgrStateChangeEvent += onMgr;
            try
            {
                // If Start refuses the job, the test fails before waiting. A 30-second timeout
                // fails the test instead of letting it hang.
                Assert.True(_mgr.Start(new List<string> { xml }, 1, false, false));
                Assert.True(finished.Wait(30000));
            }
            finally
            {
                _mgr.SimStateChangeEvent -= onState;
                _mgr.SimOutputReadEvent -= onOutput;
                _mgr.SimMgrStateChangeEvent -= onMgr;
            }
            return (states, outputs);
        }

        [Fact]
        public void RunsAJobOnTheWorkflowAndReadsItsResultsBack()
        {
            // The workflow stand-in: results from the description's wall count, where the runner reads them.
            string engine = Path.Combine(_dir, "engine.sh");
            // The script takes the description path as its third argument and makes a run folder
            // named after the file without .xml. It writes a Heating row whose third field is the
            // wall count followed by 00, so three walls give 300.
            File.WriteAllText(engine, "#!/bin/sh\nout=\"${3%.xml}/run\"; mkdir -p \"$out\"\n"
                + "echo \"Heating,Electricity,$(grep -o '<wall ' \"$3\" | wc -l)00,1,1\" > \"$out/results_annual.csv\"\n");
            // chmod marks the script executable so it can be launched directly.
            Process.Start("chmod", "+x \"" + engine + "\"").WaitForExit();

            var (states, outputs) = Run(engine, Building(3));

            Assert.Equal(new[] { ("1.xml", SimulationStatus.Running), ("1.xml", SimulationStatus.Successful) }, states);
            // Exactly one output text is expected: the results line with its trailing newline,
            // prefixed by the file name.
            Assert.Equal("1.xml: Heating,Electricity,300,1,1\n", Assert.Single(outputs));
        }

        [Fact]
        public void AMissingWorkflowFailsTheJobAndSaysWhy()
        {

            // A workflow path that does not exist still reports Running first, then failed, and no
            // output is read.
            var (states, outputs) = Run(Path.Combine(_dir, "no-such-engine"), Building(1));

            Assert.Equal(new[] { ("1.xml", SimulationStatus.Running), ("1.xml", SimulationStatus.failed) }, states);
            Assert.Empty(outputs);
        }
    }
}
