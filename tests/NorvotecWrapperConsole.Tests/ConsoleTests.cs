/*
 * Each test starts the built console as a separate process through dotnet, passing the given
 * arguments, and checks its exit code and standard output: the help text, the usage-plus-error
 * output when a required option is absent, and the JSON that the Get_Price and CrossH2 commands
 * print. NorvotecWrapperConsole.dll has to sit in the test's own output directory for Run to find
 * it.
 */
using System.Diagnostics;
using System.IO;
using Newtonsoft.Json.Linq;
using Xunit;

namespace NorvotecWrapperConsole.Tests
{
    public class ConsoleTests
    {
        private static (int ExitCode, string Output) Run(params string[] args)
        {
            var start = new ProcessStartInfo("dotnet") { RedirectStandardOutput = true };
            start.ArgumentList.Add(Path.Combine(System.AppContext.BaseDirectory, "NorvotecWrapperConsole.dll"));
            foreach (string arg in args)
                start.ArgumentList.Add(arg);
            using Process process = Process.Start(start);
            // Standard output is read to the end before WaitForExit so that a child writing more
            // than the pipe buffer holds cannot block while the test waits for it to exit.
            string output = process.StandardOutput.ReadToEnd();
            process.WaitForExit();
            return (process.ExitCode, output);
        }

        [Fact]
        public void HelpPrintsUsageAndSucceeds()
        {
            // With -h the console is expected to print usage without an Errors section and still
            // exit with 0.
            var (exitCode, output) = Run("-h");

            Assert.Equal(0, exitCode);
            Assert.Contains("Universal Wrapper Console", output);
            Assert.Contains("--json", output);
            Assert.DoesNotContain("Errors", output);
        }

        [Fact]
        public void MissingRequiredOptionPrintsUsageWithErrorAndFails()
        {
            // The -j option is left out on purpose, so the output should show the group heading
            // and an error naming option j.
            var (exitCode, output) = Run("-n", "Get_Price", "-t", "H20600/2.5");

            Assert.NotEqual(0, exitCode);
            Assert.Contains("Require Options", output);
            Assert.Contains("Missing required option \"j\"", output);
        }

        [Fact]
        public void GetPricePrintsRequestWithComputedPrices()
        {
            var (exitCode, output) = Run("-n", "Get_Price", "-t", "H20600/2.5", "-j",
                "{\"MaterialCode\":0,\"SealingCode\":1,\"TotalWidth\":1.2,\"BypassWidth\":0.2,\"BypassType\":1,\"Steps\":1,\"Discount\":10}");

            Assert.Equal(0, exitCode);
            JObject result = JObject.Parse(output);
            Assert.Equal(1.2, (double)result["TotalWidth"]);
            Assert.True((double)result["PriceHEX"] > 0);
            // A Discount of 10 means the net price should be 90% of the gross; precision 0
            // compares both values rounded to whole numbers.
            Assert.Equal((double)result["PriceHEX"] * 0.9, (double)result["NetPriceHEX"], 0);
            Assert.Equal(0.2, (double)result["Bypass_Width"]);
            Assert.Equal(1, (double)result["NumberofModules"]);
            Assert.True((double)result["HexTotalWeight"] > 0);
        }

        [Fact]
        public void PerformancePrintsOutletTemperaturesBetweenInletTemperatures()
        {
            var (exitCode, output) = Run("-n", "CrossH2", "-t", "H20600/2.5", "-j",
                "{\"SizeHEX\":600,\"ChannelHEX\":2.5,\"WarmInletFlow\":1.5,\"WarmPressureIn\":101325,\"WarmInletTemp\":22,\"WarmMoistIn\":0.005," +
                "\"ColdInletFlow\":1.5,\"ColdPressureIn\":101325,\"ColdInletTemp\":-5,\"ColdMoistIn\":0.002,\"WidthTotal\":1.2,\"Step\":1,\"PressureInlet\":101325}");

            Assert.Equal(0, exitCode);
            JObject result = JObject.Parse(output);
            // Both outlet temperatures are expected to fall between the cold inlet of -5 and the
            // warm inlet of 22.
            Assert.InRange((double)result["WarmOutletTemp"], -5, 22);
            Assert.InRange((double)result["ColdOutletTemp"], -5, 22);
            Assert.True((double)result["Power"] > 0);
        }
    }
}
