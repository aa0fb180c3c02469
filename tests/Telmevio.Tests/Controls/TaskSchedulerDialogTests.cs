/*
 * Tests the scheduling dialog end to end. Each test points an environment variable at a fresh
 * folder, opens the dialog for one configuration, fills controls found by name, presses OK, and
 * reads back the one task XML file written there. The first test registers a daily task, then an
 * interval task, then a Local System task, and each replaces the previous file. The second checks
 * that a refused task brings up a message box and leaves the dialog open with nothing written.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.XtraEditors;
using Telmevio.Controls;
using Xunit;

namespace Telmevio.Tests.Controls
{
    public class TaskSchedulerDialogTests : IDisposable
    {
        /// <summary>
        /// Every element lookup in the saved task XML has to use this namespace.
        /// </summary>
        private static readonly XNamespace Ns = "http://schemas.microsoft.com/windows/2004/02/mit/task";
        /// <summary>
        /// xUnit creates a new class instance for each test, so every test gets its own root, which
        /// Dispose deletes.
        /// </summary>
        private readonly string _root = Path.Combine(Path.GetTempPath(), "tasks-" + Guid.NewGuid().ToString("N"));

        public TaskSchedulerDialogTests()
        {
            Environment.SetEnvironmentVariable("TASKSCHEDULER_STANDIN_ROOT", _root);
        }

        public void Dispose()
        {
            Environment.SetEnvironmentVariable("TASKSCHEDULER_STANDIN_ROOT", null);
            if (Directory.Exists(_root))
                Directory.Delete(_root, true);
        }

        [Fact]
        public void RegistersADailyThenAnIntervalTaskForOneConfigurationUnderAUserAccountThenUnderLocalSystem()
        {
            using (TaskSchedulerDialog dialog = Open())
            {
                Get<CheckEdit>(dialog, "checkDaily").Checked = true;
                // StartBoundary is expected to hold this value in ISO 8601 form with no offset,
                // and a daily task should have no Repetition element.
                Get<TimeEdit>(dialog, "timeDaily").EditValue = new DateTime(2013, 9, 6, 6, 30, 0);
                EnterUser(dialog, "bob", "secret");
                Get<SimpleButton>(dialog, "btnOk").PerformClick();
                Assert.Equal(DialogResult.OK, dialog.DialogResult);
            }
            XElement task = ReadOnlyTask();
            XElement trigger = task.Descendants(Ns + "CalendarTrigger").Single();
            Assert.Equal("2013-09-06T06:30:00", (string)trigger.Element(Ns + "StartBoundary"));
            Assert.Null(trigger.Element(Ns + "Repetition"));
            Assert.Equal("bob", (string)task.Descendants(Ns + "UserId").Single());
            Assert.Equal("Password", (string)task.Descendants(Ns + "LogonType").Single());
            Assert.Equal("/opt/robot/Robot.exe", (string)task.Descendants(Ns + "Command").Single());
            // The command and arguments are taken as is from the ExecutableFullPath and
            // ExecutableArguments set in Open.
            Assert.Equal("-config Invoices", (string)task.Descendants(Ns + "Arguments").Single());

            using (TaskSchedulerDialog dialog = Open())
            {
                SpinEdit spin = Get<SpinEdit>(dialog, "txtTimeInterval");
                spin.EditValue = 15m;
                // Interval 0, typed and then left, is refused as the buttons' and code's changes are.
                Ui.Click(spin, new System.Drawing.Point(10, spin.Height / 2));
                // Real keystrokes through xdotool replace the text with 0, so the value arrives
                // through the editor's own input handling rather than EditValue.
                using (System.Diagnostics.Process xdotool = System.Diagnostics.Process.Start("xdotool", "key End BackSpace BackSpace type 0"))
                    xdotool.WaitForExit();
                Ui.PumpUntil(() => spin.Text == "0");
                // Moving focus away makes the editor deal with the typed 0, and the PT15M check
                // shows the earlier 15 minutes must survive.
                Get<ComboBoxEdit>(dialog, "comboDuration").Focus();
                Ui.PumpUntil(() => false, 200);
                // The assertion below expects index 3 of the duration list to give PT8H.
                Get<ComboBoxEdit>(dialog, "comboDuration").SelectedIndex = 3;
                EnterUser(dialog, "bob", "secret");
                Get<SimpleButton>(dialog, "btnOk").PerformClick();
                Assert.Equal(DialogResult.OK, dialog.DialogResult);
            }
            XElement repetition = ReadOnlyTask().Descendants(Ns + "Repetition").Single();
            Assert.Equal("PT15M", (string)repetition.Element(Ns + "Interval"));
            Assert.Equal("PT8H", (string)repetition.Element(Ns + "Duration"));

            // With Local System chosen, a name and password typed at the user fields don't reach the task.
            using (TaskSchedulerDialog dialog = Open())
            {
                // A real click is used rather than setting Checked, so the dialog responds as it
                // would to a user before the name fields are typed into.
                Ui.Click(Get<CheckEdit>(dialog, "checkAccountLocalSystem"), new System.Drawing.Point(6, 9));
                foreach (string field in new[] { "txtUserName", "txtUserPassword" })
                {
                    Ui.Click(Get<TextEdit>(dialog, field), new System.Drawing.Point(10, 10));
                    Ui.PumpUntil(() => false, 200);
                    using (System.Diagnostics.Process xdotool = System.Diagnostics.Process.Start("xdotool", "type bob"))
                        xdotool.WaitForExit();
                    Ui.PumpUntil(() => false, 200);
                }
                Get<SimpleButton>(dialog, "btnOk").PerformClick();
                Assert.Equal(DialogResult.OK, dialog.DialogResult);
            }
            XElement system = ReadOnlyTask();
            Assert.Equal("SYSTEM", (string)system.Descendants(Ns + "UserId").Single());
            Assert.Equal("ServiceAccount", (string)system.Descendants(Ns + "LogonType").Single());
        }

        [Fact]
        public void ShowsTheErrorBoxAndStaysOpenWhenTheSchedulerRefusesTheTask()
        {
            using (TaskSchedulerDialog dialog = Open())
            {
                // The message check for the word password shows that an empty password for a user
                // account is what gets refused here.
                EnterUser(dialog, "bob", "");
                string message = null;
                // PerformClick does not return while the message box is up. A WinForms timer
                // therefore polls for the box titled with the product name, records its label and
                // presses its button.
                Timer timer = new Timer { Interval = 100 };
                timer.Tick += (s, e) =>
                {
                    Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f != dialog && f.Text == "Robot");
                    if (box == null)
                        return;
                    timer.Stop();
                    message = box.Controls.OfType<Label>().Single().Text;
                    box.Controls.OfType<Button>().Single().PerformClick();
                };
                timer.Start();
                Get<SimpleButton>(dialog, "btnOk").PerformClick();
                timer.Dispose();

                Assert.StartsWith("Unable to create a new scheduled task.", message);
                Assert.Contains("password", message);
                // A DialogResult of None and a visible dialog show it stayed open, and the empty
                // root shows no task file was written.
                Assert.Equal(DialogResult.None, dialog.DialogResult);
                Assert.True(dialog.Visible);
                Assert.Empty(Directory.GetFiles(_root, "*", SearchOption.AllDirectories));
            }
        }

        private static TaskSchedulerDialog Open()
        {
            // ReadOnlyTask expects the task to be named Robot (Configuration Invoices) inside a
            // folder named after TaskProductName.
            TaskSchedulerDialog dialog = new TaskSchedulerDialog("Invoices")
            {
                TaskProductName = "Robot",
                ExecutableFullPath = "/opt/robot/Robot.exe",
                ExecutableArguments = "-config Invoices"
            };
            dialog.Show();
            // Pending messages from showing the dialog are handled before the tests touch its
            // controls.
            Ui.PumpUntil(() => false, 200);
            return dialog;
        }

        private static void EnterUser(TaskSchedulerDialog dialog, string user, string password)
        {
            Get<CheckEdit>(dialog, "checkAccountUser").Checked = true;
            Get<TextEdit>(dialog, "txtUserName").Text = user;
            Get<TextEdit>(dialog, "txtUserPassword").Text = password;
        }

        private static T Get<T>(Form dialog, string name) where T : Control
        {
            // The search also looks inside nested containers, and Single fails the test if the
            // name is missing or matches more than one control of type T.
            return dialog.Controls.Find(name, true).OfType<T>().Single();
        }

        private XElement ReadOnlyTask()
        {
            // Single also proves that registering the same configuration again replaced the file
            // instead of adding a second one.
            string file = Directory.GetFiles(_root, "*", SearchOption.AllDirectories).Single();
            Assert.Equal(Path.Combine(_root, "Robot", "Robot (Configuration Invoices)"), file);
            return XDocument.Load(file).Root;
        }
    }
}
