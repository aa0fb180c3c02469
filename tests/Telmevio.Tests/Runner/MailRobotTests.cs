/*
 * Runs MailRobot.exe under mono with MONO_IOMAP=all and checks its console output. One test covers
 * the help text and a missing settings file. The other covers an unlicensed run against a cabinet
 * and the SMTP sink of the RunnerServices fixture, which must send no mail and leave the
 * document's STATUS unchanged.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace Telmevio.Tests.Runner
{
    /// <summary>
    /// MailRobot.exe as the README starts it (mono, MONO_IOMAP=all).
    /// </summary>
    public class MailRobotTests : IClassFixture<RunnerServices>
    {
        private readonly RunnerServices _s;

        public MailRobotTests(RunnerServices services)
        {
            _s = services;
        }

        /// <summary>Runs MailRobot.exe with a key ready on its input and returns what it printed.</summary>
        private static string MailRobot(string arguments)
        {
            // The executable is taken from the test output folder, with its path quoted so that
            // spaces pass.
            var start = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MailRobot.exe") + "\" " + arguments)
            {
                UseShellExecute = false,
                RedirectStandardInput = true,
                RedirectStandardOutput = true
            };
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (var process = Process.Start(start))
            {
                // A line ready on input answers the "Press any key" prompt, and closing input
                // keeps any further read from blocking.
                process.StandardInput.WriteLine();
                process.StandardInput.Close();
                // Output is read to the end before waiting, so a full pipe cannot stall the
                // process; it must then exit within 60 s.
                var output = process.StandardOutput.ReadToEnd();
                Assert.True(process.WaitForExit(60000));
                return output;
            }
        }

        [Fact]
        public void MissingSettingsFileStopsWithAMessageAndHelpListsTheOptions()
        {
            var output = MailRobot("-help -keepOpen -settingsPath /no/such/settings.xml");

            Assert.Contains("-settingsPath <value>", output);
            Assert.Contains("-config <value>", output);
            Assert.Contains("The Settings File provided by the command line does not exists.", output);
            Assert.Contains("Press any key to exit MailRobot...", output);
        }

        [Fact]
        public void UnlicensedRunLogsTheErrorAndProcessesNothing()
        {
            var cabinet = Guid.NewGuid();
            var dialog = Guid.NewGuid();
            // One document, NO 1 with STATUS new, whose configured update would set STATUS to
            // sent.
            _s.Cabinet(cabinet, dialog, new[] { "NO", "EMAIL", "STATUS" },
                       (new Dictionary<string, string> { { "NO", "1" }, { "EMAIL", "c@example.com" }, { "STATUS", "new" } }, _s.Pdf("Invoice 1")));
            var settings = _s.SettingsFile(_s.Configuration("Unlicensed", cabinet, dialog, RunnerServices.Update("STATUS", "sent")));

            var output = MailRobot("-settingsPath \"" + settings + "\" -config Unlicensed");

            Assert.Contains("This product is not licensed.", output);
            Assert.DoesNotContain("Processing configuration", output);
            Assert.Empty(_s.Mails());
            // STATUS is still new, which shows the update never ran.
            Assert.Equal("new", _s.Index(cabinet, 1)["STATUS"]);
        }
    }
}
