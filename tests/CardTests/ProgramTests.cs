/*
 * Runs the built demo as a separate dotnet process and checks what it prints, with one environment
 * variable set for the child before it starts. The acquisition test reads output until channel AI3
 * appears, then writes a key to standard input to end the run. The no-card test only reads to the
 * end of output. Turning off parallelization makes test classes run one after another, so the
 * process-wide setenv calls and open device handles of one class never overlap another's.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Sys.Tests
{
    /// <summary>The demo started as a user starts it, on the stand-in card.</summary>
    public class ProgramTests
    {
        /// <summary>
        /// Launches Program.dll from the test output folder through dotnet. Both stdin and stdout
        /// are redirected so the test can read printed lines and send the key that ends the loop.
        /// The named variable is added on top of the environment the child inherits.
        /// </summary>
        static Process Start(string name, string value)
        {
            var info = new ProcessStartInfo("dotnet", Path.Combine(AppContext.BaseDirectory, "Program.dll"))
            {
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
            };
            info.Environment[name] = value;
            return Process.Start(info);
        }

        [Fact]
        public void PrintsEachChannelsVoltsUntilAKeyIsPressed()
        {
            using var program = Start("USB5621A_AI_INPUT", "1.25,-3.5,12");
            var output = new StringBuilder();
            string line;
            // Stops at the first AI3 line so that AI0 to AI2 have each been printed at least once.
            // A null means the child closed its output early.
            while ((line = program.StandardOutput.ReadLine()) != null && !line.StartsWith("AI3"))
                output.AppendLine(line);
            // Flush pushes the buffered key through the redirected pipe; without it the child
            // would not see the key and WaitForExit would time out.
            program.StandardInput.Write('q');
            program.StandardInput.Flush();
            output.Append(program.StandardOutput.ReadToEnd());
            Assert.True(program.WaitForExit(10000));
            Assert.Equal(0, program.ExitCode);
            Assert.Contains("AI0 = +1.2500 V", output.ToString());
            Assert.Contains("AI1 = -3.5001 V", output.ToString());
            Assert.Contains("AI2 = +9.9997 V", output.ToString()); // 12 V clips to the top code
        }

        [Fact]
        public void SaysSoWhenNoCardIsPresent()
        {
            // With a device count of zero the demo prints only its not-found message and exits by
            // itself, so no key is written.
            using var program = Start("USB5621A_DEV_COUNT", "0");
            string output = program.StandardOutput.ReadToEnd();
            Assert.True(program.WaitForExit(10000));
            Assert.Equal("No USB5621A card was found!", output.Trim());
        }
    }
}
