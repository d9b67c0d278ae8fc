/*
 * Runs one cloud cycle against temporary input and output folders. Through the status and output
 * callbacks, it checks the order of the run phases and that only the building with a results file
 * yields output.
 */
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using MELTEBEX.BEopt.BEoptCommon;
using MELTEBEX.BEopt.SimMgrNS;
using Xunit;
using SimulationStatus = MELTEBEX.BEopt.BEoptCommon.CommonEnums.SimulationStatus;

namespace MELTEBEX.BEopt.Tests
{
    /// <summary>
    /// A cloud run through the cloud script's stand-in shipped beside the program (Modeling/hpc).
    /// </summary>
    public class CloudRunTests
    {
        [Fact]
        public void CloudRunStartsSubmitsRetrievesEachBuildingAndShutsDown()
        {
            // The start-up path is a private static field, so it is set by reflection with a null
            // target; pointing it at the test assembly's folder makes the program resolve its
            // files beside the test binaries.
            typeof(ApplicationInfo).GetField("_startuppath", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, Path.GetDirectoryName(typeof(CloudRunTests).Assembly.Location));
            string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Sim.inputDataDirectory = Path.Combine(dir, "in");
            Sim.outputDataDirectory = Path.Combine(dir, "out");
            Directory.CreateDirectory(Sim.inputDataDirectory);
            Directory.CreateDirectory(Sim.outputDataDirectory);
            var files = new List<string> { Path.Combine(Sim.inputDataDirectory, "a.xml"), Path.Combine(Sim.inputDataDirectory, "b.xml") };
            files.ForEach(f => File.WriteAllText(f, "<bldgdesc />"));
            // Only b gets a results file, so a single output line is expected, for b.xml, while
            // a.xml is still reported as post-processed.
            File.WriteAllText(Path.Combine(Sim.outputDataDirectory, "b.Sim.out"), "Heating,Electricity,300,1,1");
            var states = new List<string>();
            var outputs = new List<string>();
            var sim = new Sim { SimOutputReadEvent = (data, file, xml) => outputs.Add(xml + ": " + data) };

            HPCAmazon.Initialize("key", "secret", sim, (s, e) => states.Add(e.SimStatus + " " + e.FileName));
            Assert.True(HPCAmazon.CallPython(files, SimEngine.SimEngineType.EnergyPlus, Sim.inputDataDirectory, Sim.outputDataDirectory, "m1.small", 4));
            Assert.True(HPCAmazon.ShutDownInstances());

            // Run-wide phases carry no file name, which leaves a trailing space after the status.
            // Each building gets its own POST_PROCESSED entry, in input order.
            Assert.Equal(new[] { "STARTING_INSTANCES ", "SUBMITTING_JOB ", "RETRIEVING_RESULTS ", "POST_PROCESSED a.xml", "POST_PROCESSED b.xml", "SHUTTING_DOWN " }, states);
            Assert.Equal("b.xml: Heating,Electricity,300,1,1", Assert.Single(outputs));
            CommonMethods.DirDeleteIfExists(dir);
        }
    }
}
