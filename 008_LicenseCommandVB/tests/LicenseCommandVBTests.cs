/*
 * Runs LicenseCommandVB.exe as a Mono child process and checks its combined console output: help,
 * argument errors, the query listing, refused licence files and the global path. xUnit creates a
 * new instance for every test, so each test gets a fresh settings folder from the constructor, and
 * Dispose deletes it. Run points HOME there and sets or removes the Solid Edge version variable.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace LicenseCommandVB.Tests
{
    /// <summary>Runs the licence utility as a user does: LicenseCommandVB.exe under Mono, beside Tools and Languages.</summary>
    public class LicenseCommandVBTests : IDisposable
    {
        /// <summary>
        /// CodeBase is a URI; the Uri gives the local folder, where the utility is expected beside
        /// this assembly.
        /// </summary>
        private static readonly string ExeDir = Path.GetDirectoryName(new Uri(typeof(LicenseCommandVBTests).Assembly.CodeBase).LocalPath);

        /// <summary>Runs the utility with its own settings folder (HOME: Mono keeps the registry there).</summary>
        private static string Run(string home, string seVersion, params string[] args)
        {
            var psi = new ProcessStartInfo("mono", "\"" + Path.Combine(ExeDir, "LicenseCommandVB.exe") + "\" " + string.Join(" ", args))
            {
                WorkingDirectory = ExeDir, UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true
            };
            // Mono keeps the registry under HOME, so stored settings stay inside this test's
            // folder.
            psi.EnvironmentVariables["HOME"] = home;
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            // A fixed locale is used, so the query prints the language as en-US.
            psi.EnvironmentVariables["LANG"] = "en_US.UTF-8";
            // The inherited value is removed first, so a null seVersion really runs without it, as
            // in Query_WithoutSolidEdge.
            psi.EnvironmentVariables.Remove("VALRETIA_SE_VERSION");
            if (seVersion != null) psi.EnvironmentVariables["VALRETIA_SE_VERSION"] = seVersion;
            using (var p = Process.Start(psi))
            {
                // Standard error is read asynchronously while standard output is read to its end,
                // so neither pipe can fill up and block the child.
                var error = p.StandardError.ReadToEndAsync();
                string output = p.StandardOutput.ReadToEnd();
                Assert.True(p.WaitForExit(60000), "utility did not end");
                // Standard output comes first, then standard error; the asserts do not care which
                // stream a message used.
                return output + error.Result;
            }
        }

        /// <summary>Settings folder of one test, removed afterwards.</summary>
        private readonly string home = Path.Combine(Path.GetTempPath(), "lictest-" + Guid.NewGuid().ToString("N"));

        public LicenseCommandVBTests() { Directory.CreateDirectory(home); }

        public void Dispose() { Directory.Delete(home, true); }

        [Fact]
        public void Help_Switch_PrintsEverySwitch()
        {
            string output = Run(home, "107", "-?");
            Assert.StartsWith("VALRETIA License Utility", output);
            foreach (string sw in new[] { "-f, --filename <Path to license file>", "-q, --query", "-v, --Verbose", "-o, --off", "-g, --global", "-?, --help" })
                Assert.Contains(sw, output);
        }

        [Fact]
        public void WrongArguments_ReportedWithHelp()
        {
            string unknown = Run(home, "107", "-x");
            Assert.Contains("Invalid command: -x", unknown);
            Assert.Contains("Usage:", unknown);

            string missing = Run(home, "107", "-q", "-f");
            Assert.Contains("ERROR: Missing argument: -f <Path to license file>", missing);
            // After an argument error, no tool search is reported.
            Assert.DoesNotContain("Found", missing);
        }

        [Fact]
        public void Query_ListsVersionToolsAndLicenses()
        {
            string output = Run(home, "107", "-q");
            Assert.Contains("Computer: " + Environment.MachineName + ", installed Solid Edge Version: 107", output);
            Assert.Contains("Language:    en-US", output);
            Assert.Contains("Global Path: ?", output);
            // The regex needs a count without a leading zero, so at least one tool must be found.
            Assert.Matches(@"Found [1-9]\d* SE Tools", output);
            Assert.Contains("Licenses for: 0", output);
            Assert.Contains("No licenses installed", output);
        }

        [Fact]
        public void Query_WithoutSolidEdge_AsksToInstallIt()
        {
            string output = Run(home, null, "-q");
            Assert.Contains("Install Solid Edge first", output);
            Assert.Contains("installed Solid Edge Version unknown", output);
            Assert.DoesNotContain("Found", output);
        }

        [Fact]
        public void LicenseFile_RefusedOrNotFound_NothingSwitched()
        {
            string file = Path.Combine(home, "tools.lic");
            // This content is not accepted as a licence; the utility must refuse it before
            // switching anything.
            File.WriteAllLines(file, new[] { "; licence file", "AAAA", "1" });

            string refused = Run(home, "107", "-f", file, "-o", "1:4", "-v");
            Assert.Contains("LicenseFile = " + file, refused);
            Assert.Contains("Wrong license file:", refused);
            Assert.DoesNotContain("Licenses stored", refused);
            Assert.DoesNotContain("Switch tools off", refused);
            // Under HOME the Mono registry keeps keys in lower case; the missing tools key shows
            // that nothing was stored for version 107.
            Assert.False(Directory.Exists(Path.Combine(home, ".mono", "registry", "CurrentUser", "software", "valretia", "se tools", "version 107", "tools")));

            string missing = Run(home, "107", "-f", Path.Combine(home, "none.lic"));
            Assert.Contains("File not found:  " + Path.Combine(home, "none.lic"), missing);
        }

        [Fact]
        public void GlobalPath_SetThenQueried()
        {
            string prefs = Path.Combine(home, "prefs");
            Assert.Contains("Global preference path set to:  " + prefs, Run(home, "107", "-g", prefs));
            Assert.Contains("Global Path: " + prefs, Run(home, "107", "-q"));
            // The global path is stored per Solid Edge version: set for 107, it is still unset
            // ("?") for 108.
            Assert.Contains("Global Path: ?", Run(home, "108", "-q"));
        }
    }
}
