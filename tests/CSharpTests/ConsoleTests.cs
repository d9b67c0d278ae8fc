/*
 * Runs the console simulation manager as a separate process on a per-test copy of the building
 * inputs, then checks what it printed and the files it wrote. The constructor copies every file
 * from the repository's tests/data/buildings folder into an in folder under a fresh temporary
 * root. RunConsole points the program at that folder and at projs and out folders under the same
 * root, and Dispose deletes the whole root. Heating reads one number back from a house's output
 * file so that houses can be compared.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using MELTEBEX.BEopt.BEoptCommon;
using Xunit;

namespace MELTEBEX.BEopt.Tests
{
    public class ConsoleTests : IDisposable
    {
        /// <summary>
        /// Each test instance gets its own random folder under the temp path, so tests never share
        /// inputs or outputs.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

        public ConsoleTests()
        {
            Directory.CreateDirectory(Path.Combine(_dir, "in"));
            foreach (string f in Directory.GetFiles(RepoPath("tests/data/buildings")))
                File.Copy(f, Path.Combine(_dir, "in", Path.GetFileName(f)));
        }
        public void Dispose() { CommonMethods.DirDeleteIfExists(_dir); }

        private static string RepoPath(string relative)
        {
            // Walks up from the test binaries' folder one parent at a time until the relative path
            // exists beneath it. For example, from repo/tests/bin/Debug with tests/data/buildings,
            // it stops at repo.
            string d = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(d, relative))) d = Path.GetDirectoryName(d);
            return Path.Combine(d, relative);
        }

        /// <summary>Runs the console program to its end; what it printed.</summary>
        private string RunConsole(string engineDirectory)
        {
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MELTEBEX.BEopt.SimMgrConsole.exe");
            // Every path is quoted so that temp paths containing spaces stay single arguments. The
            // projs and out folders are not created here.
            var start = new ProcessStartInfo("mono", "\"" + exe + "\" --inputData \"" + Path.Combine(_dir, "in") + "\" --simEngineDirectory \"" + engineDirectory
                + "\" --simProjsDirectory \"" + Path.Combine(_dir, "projs") + "\" --outputDataDirectory \"" + Path.Combine(_dir, "out") + "\" --pythonPath python3")
            { UseShellExecute = false, RedirectStandardOutput = true };
            using (Process p = Process.Start(start))
            {
                // Standard output is read to its end before waiting for exit. Waiting first could
                // block if the program fills the redirected pipe.
                string printed = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return printed;
            }
        }

        private double Heating(string house)
        {
            // Single requires exactly one line starting with "Heating," and throws otherwise. The
            // third comma-separated field is parsed with the invariant culture, so a decimal point
            // reads the same on any locale.
            string row = File.ReadAllLines(Path.Combine(_dir, "out", house + ".Sim.out")).Single(l => l.StartsWith("Heating,"));
            return double.Parse(row.Split(',')[2], CultureInfo.InvariantCulture);
        }

        [Fact]
        public void RunsEveryInputOnTheEngineAndWritesItsSummary()
        {
            string printed = RunConsole(RepoPath("stubs/energyplus"));

            Assert.Contains("FINISHED", printed);
            foreach (string house in new[] { "house1", "house2" })
                Assert.True(File.Exists(Path.Combine(_dir, "out", house + "Table.csv")) && File.Exists(Path.Combine(_dir, "out", house + ".Costs.out")), house);
            // The bigger, glassier house loses more heat.
            Assert.True(Heating("house2") > Heating("house1") && Heating("house1") > 0);
        }

        [Fact]
        public void AFolderWithNoEngineIsRefused()
        {
            Directory.CreateDirectory(Path.Combine(_dir, "empty"));

            Assert.Contains("Simulation engine directory is not valid", RunConsole(Path.Combine(_dir, "empty")));
            // A refused engine folder must stop the run before any output folder is made.
            Assert.False(Directory.Exists(Path.Combine(_dir, "out")));
        }
    }
}
