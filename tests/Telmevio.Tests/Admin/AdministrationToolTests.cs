using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Linq;
using DocuRouter.Administration;
using DocuRouter.Administration.SettingsControls;
using DocuRouter.Administration.UserControls;
using Telmevio.Common;
using Telmevio.Configuration;
using Telmevio.Configuration.SettingTypes;
using Telmevio.Controls.Telmevio.Controls;
using Telmevio.DocuRouter.Common;
using Telmevio.Docuware;
using Telmevio.Tests.Docuware;
using Telmevio.Tests.PropertyGrid;
using Xunit;
using Timer = System.Windows.Forms.Timer;

namespace Telmevio.Tests.Admin
{
    /// <summary>
    /// The administration tool as Program starts it, on DefaultConfiguration.xml in a temporary application
    /// data directory, with the DocuWare stand-in serving one file cabinet.
    /// </summary>
    public sealed class AdministrationToolTests : IDisposable
    {
        private static readonly Guid Cabinet = Guid.NewGuid();
        private static readonly Guid Dialog = Guid.NewGuid();
        /// <summary>
        /// xunit creates one instance per test, so each test gets its own folder and cannot see
        /// another test's settings or task files.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "admin-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Field initializers run before the constructor body, so this holds the variable's value
        /// from before this test, which Dispose puts back.
        /// </summary>
        private readonly string _configHome = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
        private readonly DocuwareStandIn _server;
        private readonly MainForm _form;

        public AdministrationToolTests()
        {
            // Set before anything below reads the application data directory, so the configuration
            // written here and the one the form loads lie under _folder.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _folder);
            // The scheduling test looks for the task XML under tasks/MailRobot in this folder.
            Environment.SetEnvironmentVariable("TASKSCHEDULER_STANDIN_ROOT", Path.Combine(_folder, "tasks"));
            string data = Path.Combine(_folder, "docuware");
            // These credentials match the ones stored in the "Invoices" configuration below.
            DocuwareStandIn.WriteUsers(data, "Demo", "robot", "secret");
            // The COMPANY and STATUS fields are the ones the search, write-back and appendix tests
            // fill in.
            DocuwareStandIn.AddCabinet(data, Cabinet, "Invoices", Dialog, "Search", "COMPANY", "STATUS");
            // Started only after its data is written.
            _server = DocuwareStandIn.Start(data);

            // xunit calls no Dispose when the constructor fails, so the stand-in is ended here then.
            try
            {
                // "Blank" is created but never filled in, so it keeps the defaults, which the
                // DocuWare test checks against.
                var provider = new SettingsProvider(SettingsFile);
                provider.CreateConfiguration("Invoices");
                provider.CreateConfiguration("Blank");
                // AppendixFiles gives the appendix test two files, one to remove. SendAsOriginal
                // starts as true so the merging test can watch it being cleared.
                var configuration = new MailRobotConfiguration(provider.Configurations["Invoices"])
                                        {
                                            DocuwareServer = _server.Url,
                                            DocuwareOrganization = "Demo",
                                            DocuwareUserName = "robot",
                                            DocuwarePassword = "secret",
                                            DocuwareFileCabinet = Cabinet,
                                            DocuwareSearchDialog = Dialog,
                                            AppendixFiles = "a.pdf;b.pdf",
                                            SendAsOriginal = true
                                        };
                // Written before the form is created, so Program.CreateMainForm loads these
                // values.
                configuration.SaveConfiguration();

                _form = Program.CreateMainForm();
                _form.Show();
                // Lets the form's load and show handlers run before a test touches it.
                Pump();
            }
            catch
            {
                _server.Dispose();
                throw;
            }
        }

        public void Dispose()
        {
            // The form is closed before the server stops.
            _form.Close();
            _form.Dispose();
            _server.Dispose();
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _configHome);
            // The recursive delete removes the settings, the DocuWare data and the task files
            // together.
            Directory.Delete(_folder, true);
        }

        #region helpers

        private static string SettingsFile => Path.Combine(FileSystem.GetAppDataDirectory(), "DefaultConfiguration.xml");

        private static MailRobotConfiguration Saved(string name) => new MailRobotConfiguration(new SettingsProvider(SettingsFile).Configurations[name]);

        /// <summary>
        /// Each round handles queued window messages and then sleeps 20 ms, so the default 10
        /// rounds give at least 200 ms. That is long enough for Answer's 100 ms timer to tick while
        /// a handler is still running.
        /// </summary>
        private static void Pump(int rounds = 10)
        {
            for (int i = 0; i < rounds; i++)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
        }

        /// <summary>
        /// Searches all descendants. Single throws when the name is missing or appears more than
        /// once.
        /// </summary>
        private static T Find<T>(Control parent, string name) where T : Control => (T)parent.Controls.Find(name, true).Single();

        /// <summary>
        /// Reads a private instance field by name. A wrong name makes GetField return null, and the
        /// call then fails with a NullReferenceException.
        /// </summary>
        private static object Field(object owner, string name) => owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);

        private ToolStripItem Tool(string name) => Find<ToolStrip>(_form, "toolMain").Items[name];

        private void Choose(string configuration)
        {
            ((ToolStripComboBox)Tool("comboConfiguration")).SelectedItem = configuration;
            Pump();
        }

        /// <summary>
        /// Only top-level nodes are searched. Each node's Tag is its page control, and selecting
        /// the node makes the form show that page, so each page type must have exactly one node.
        /// </summary>
        private T Page<T>() where T : SettingsControlBase
        {
            TreeView tree = Find<TreeView>(_form, "treePages");
            tree.SelectedNode = tree.Nodes.Cast<TreeNode>().Single(n => n.Tag is T);
            Pump();
            return (T)tree.SelectedNode.Tag;
        }

        private void Save()
        {
            ((ToolStripButton)Tool("btnSave")).PerformClick();
            Pump();
        }

        /// <summary>
        /// Clicks the button captioned <paramref name="button"/> in the next dialog that opens, after typing
        /// <paramref name="text"/> into its text box.
        /// </summary>
        private static Timer Answer(string button, string text = null)
        {
            // A WinForms timer ticks only while messages are pumped. A modal dialog's own loop
            // does that, so this can click inside a dialog opened by a call that is still
            // blocking.
            var timer = new Timer { Interval = 100 };
            timer.Tick += (sender, args) =>
                          {
                              // The first visible form other than the main form counts as the
                              // dialog. Until one appears, the tick does nothing and the timer
                              // keeps polling.
                              Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && !(f is MainForm));
                              if (dialog == null)
                                  return;
                              timer.Stop();
                              List<Control> controls = All(dialog).ToList();
                              // Takes the first text box in the depth-first order that All yields.
                              if (text != null)
                                  controls.OfType<TextBox>().First().Text = text;
                              // Removing "&" lets a mnemonic caption such as "&Yes" match "Yes".
                              // First throws when no button matches.
                              controls.OfType<Button>().First(b => b.Text.Replace("&", "") == button).PerformClick();
                          };
            timer.Start();
            // Callers wrap this in using, so a timer whose dialog never opened is disposed and
            // stops ticking.
            return timer;
        }

        /// <summary>
        /// Yields each control and then its descendants, depth first, in pre-order.
        /// </summary>
        private static IEnumerable<Control> All(Control parent) => parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));

        /// <summary>
        /// Types a value into a criteria row of a page's DocuWare field grid.
        /// </summary>
        private static void SetField(Control page, string field, object value)
        {
            // Only rows whose Tag is a DocuwareField are considered, so the operator row and other
            // rows are skipped.
            Find<PropertyGridEx>(page, "gridFields").Item.Cast<CustomProperty>().Single(p => (p.Tag as DocuwareField)?.DatabaseName == field).Value = value;
        }

        private static GridItem Row(PropertyGridEx grid, string category, string label)
        {
            // Climbs from the selected item to the root, so a grid must have a selected item
            // first; with none, root is null and the loop throws.
            GridItem root = grid.SelectedGridItem;
            while (root.Parent != null)
                root = root.Parent;
            return root.GridItems.Cast<GridItem>().Single(c => c.Label == category).GridItems.Cast<GridItem>().Single(r => r.Label == label);
        }

        /// <summary>
        /// Sets a row's value and raises PropertyValueChanged as the grid does after an edit.
        /// </summary>
        private static void Edit(PropertyGridEx grid, string category, string label, object value)
        {
            // The row is located by category and label in the grid's own Item collection, not in
            // the displayed GridItems.
            int index = grid.Item.IndexOf(category, label);
            object old = grid.Item[index].Value;
            grid.Item[index].Value = value;
            // Refresh rebuilds the displayed items, so Row finds the current row with the new
            // value.
            grid.Refresh();
            // OnPropertyValueChanged is protected, so reflection is used to raise the event that
            // the page's handlers listen to.
            typeof(System.Windows.Forms.PropertyGrid).GetMethod("OnPropertyValueChanged", BindingFlags.NonPublic | BindingFlags.Instance)
                                .Invoke(grid, new object[] { new PropertyValueChangedEventArgs(Row(grid, category, label), old) });
            Pump();
        }

        #endregion

        [Fact]
        public void ConfigurationsAreAddedRenamedDeletedAndActivated()
        {
            var page = Page<SettingsConfigurations>();
            var list = Find<ListView>(page, "listConfigurations");

            using (Answer("OK", "Orders"))
                Find<Button>(page, "btnAddConfiguration").PerformClick();
            // A fresh provider already lists "Orders", so adding a configuration writes to the
            // file before any Save.
            Assert.Contains("Orders", new SettingsProvider(SettingsFile).Configurations.Keys);

            // Renaming to a name in use is refused; another name is taken.
            int orders = list.Items.Cast<ListViewItem>().Single(i => i.Text == "Orders").Index;
            // Calling the protected handler directly stands in for finishing an in-place label
            // edit. The handler marks a refused edit through CancelEdit.
            MethodInfo afterLabelEdit = typeof(ListView).GetMethod("OnAfterLabelEdit", BindingFlags.NonPublic | BindingFlags.Instance);
            var refused = new LabelEditEventArgs(orders, "Blank");
            // "OK" answers the message about the name already in use.
            using (Answer("OK"))
                afterLabelEdit.Invoke(list, new object[] { refused });
            Assert.True(refused.CancelEdit);
            // Renames "Orders" to "Archive", which is free, so no dialog is expected.
            afterLabelEdit.Invoke(list, new object[] { new LabelEditEventArgs(orders, "Archive") });

            list.Items.Cast<ListViewItem>().Single(i => i.Text == "Blank").Selected = true;
            // "Yes" confirms the removal prompt.
            using (Answer("Yes"))
                Find<Button>(page, "btnRemoveConfiguration").PerformClick();
            Pump();

            // The check box of a list item marks that configuration as the active one.
            list.Items.Cast<ListViewItem>().Single(i => i.Text == "Invoices").Checked = true;
            Save();

            // "Archive" is saved after "Invoices", and "Blank" is gone.
            Assert.Equal(new[] { "Invoices", "Archive" }, new SettingsProvider(SettingsFile).Configurations.Keys);
            Assert.True(Saved("Invoices").IsActive);
            Assert.False(Saved("Archive").IsActive);
        }

        [Fact]
        public void DocuwareAccessIsSavedAndABlankServerTakesTheDefaults()
        {
            Choose("Invoices");
            var page = Page<SettingsDocuware>();
            // Windows authentication keeps no credentials (saved from another page, since the hidden boxes
            // write theirs back); unchecked again, the ones entered are kept.
            var windows = Find<CheckBox>(page, "chkWindowsAuthentication");
            windows.Checked = true;
            // Switching away first keeps the hidden credential boxes from writing their values
            // back during Save.
            Page<SettingsPdfConversion>();
            Save();
            Assert.Equal("", Saved("Invoices").DocuwarePassword);
            Page<SettingsDocuware>();
            windows.Checked = false;
            Find<TextBox>(page, "txtUsername").Text = "clerk";
            Save();
            Assert.Equal("clerk", Saved("Invoices").DocuwareUserName);

            Choose("Blank");
            // "Blank" has no server of its own, so the page shows the default address.
            Assert.Equal("http://127.0.0.1:9080/", Find<TextBox>(Page<SettingsDocuware>(), "txtServer").Text);
        }

        [Fact]
        public void SearchCriteriaAndOperatorAreSaved()
        {
            Choose("Invoices");
            var page = Page<SettingsFileCabinetSearch>();
            SetField(page, "COMPANY", "Acme");
            // The operator row is the one whose Tag is the string "SearchModeOperator", not a
            // DocuwareField.
            Find<PropertyGridEx>(page, "gridFields").Item.Cast<CustomProperty>().Single(p => "SearchModeOperator".Equals(p.Tag)).Value = SearchMode.Or;
            Save();

            SearchMode mode;
            MailRobotConfiguration saved = Saved("Invoices");
            Assert.Equal("Acme", saved.GetSearchCriteria(out mode)["COMPANY"].FieldValue);
            Assert.Equal(SearchMode.Or, mode);
            // The cabinet and dialog ids are kept when only the criteria change.
            Assert.Equal(Dialog, saved.DocuwareSearchDialog);
            Assert.Equal(Cabinet, saved.DocuwareFileCabinet);
        }

        [Fact]
        public void ValuesToWriteBackAreSaved()
        {
            Choose("Invoices");
            var page = Page<SettingsUpdateDocuware>();
            SetField(page, "STATUS", "{EmailHasBeenSent}");
            // Without an operator row the default one is read.
            Assert.Equal(SearchMode.Auto, ((DocuwareSearch)Field(page, "dws")).SearchModeOperator);
            Save();

            Assert.Equal("{EmailHasBeenSent}", Saved("Invoices").GetMetadataUpdateData()["STATUS"].FieldValue);
        }

        [Fact]
        public void AppendixFromFilesAndFromAFileCabinetSearchIsSaved()
        {
            Choose("Invoices");
            var page = Page<SettingsAppendix>();
            var files = Find<ListBox>(page, "listSelectedFiles");
            files.SelectedItem = "a.pdf";
            Find<Button>(page, "btnRemoveFiles").PerformClick();
            Save();
            // Only "b.pdf" remains of the "a.pdf;b.pdf" list set in the constructor.
            Assert.Equal("b.pdf", Saved("Invoices").AppendixFiles);

            Find<RadioButton>(page, "radioAppendixFileCabinet").Checked = true;
            Pump();
            // Saved before a search dialog is chosen.
            Save();
            Assert.True(Saved("Invoices").AppendixFilesFromFileCabinet);
            var dialogs = (ToolStripComboBox)Find<ToolStrip>(page, "toolStrip1").Items["tsComboFileCabinets"];
            dialogs.SelectedIndex = 0;
            Pump();
            // The search value's "..." editor offers the configuration's placeholders.
            var grid = Find<PropertyGridEx>(page, "gridFields");
            grid.SelectedGridItem = Row(grid, "Field: COMPANY", "Search Value");
            Pump();
            UIEditorsTests.OpenEditor(grid, editor =>
            {
                // The placeholder picked as "DW:COMPANY" is saved wrapped in braces, as the
                // assertion below shows.
                UIEditorsTests.Pick(UIEditorsTests.Picker(editor), "DW:COMPANY");
                UIEditorsTests.Ok(editor);
            });
            Save();

            Guid cabinet;
            SearchMode mode;
            MailRobotConfiguration saved = Saved("Invoices");
            Assert.True(saved.AppendixFilesFromFileCabinet);
            Assert.Equal(Dialog, saved.AppendixSearchDialog);
            Assert.Equal("{DW:COMPANY}", saved.GetAppendixSearchCriteria(out cabinet, out mode)["COMPANY"].FieldValue);
            Assert.Equal(Cabinet, cabinet);
        }

        [Fact]
        public void MergingExcludesOriginalsAndTheIncrementationReachesTheConsoleSetting()
        {
            Choose("Invoices");
            var page = Page<SettingsPdfConversion>();
            Assert.True(Find<CheckBox>(page, "checkSendAsOriginal").Checked);
            Find<CheckBox>(page, "checkMergeAttachments").Checked = true;
            // Checking merge clears send-as-original straight away, before any save.
            Assert.False(Find<CheckBox>(page, "checkSendAsOriginal").Checked);
            Find<ComboBox>(page, "comboFileIncrementation").SelectedValue = RenameOption.IncrementWholeFilename;
            Save();

            MailRobotConfiguration saved = Saved("Invoices");
            Assert.True(saved.MergeAttachments);
            Assert.False(saved.SendAsOriginal);
            Assert.Equal(RenameOption.IncrementWholeFilename, saved.AttachmentFileIncrementation);
        }

        [Fact]
        public void SimulationModeIsSavedAndTheRecipientChecked()
        {
            Choose("Invoices");
            var page = Page<SettingsSimulationMode>();
            var recipient = Find<TextBox>(page, "txtSimulationRecipient");
            Find<CheckBox>(page, "chkIsSimulationMode").Checked = true;
            recipient.Text = "nobody";
            Save();
            // The error provider is a private field of the page; Save sets an error on the
            // recipient box for "nobody".
            var errors = (ErrorProvider)Field(page, "errorProviderRecipient");
            Assert.NotEqual("", errors.GetError(recipient));

            recipient.Text = "test@example.com";
            Find<TextBox>(page, "txtSimulationSubjectPrefix").Text = "[TEST] ";
            Save();
            // A well-formed address clears the error on the next Save.
            Assert.Equal("", errors.GetError(recipient));
            // The limit alone makes the page dirty.
            Find<CheckBox>(page, "checkSimulationLimited").Checked = true;
            Assert.True(page.IsDirty);
            Find<NumericUpDown>(page, "txtSimulationLimitCount").Value = 5;
            Save();
            MailRobotConfiguration saved = Saved("Invoices");
            Assert.Equal(5, saved.TestmodeLimit);
            Assert.True(saved.IsTestmode);
            Assert.Equal("test@example.com", saved.TestmodeRecipient);
            Assert.Equal("[TEST] ", saved.TestmodeSubjectPrefix);
        }

        [Fact]
        public void AVariableIsAddedRetypedAndDeletedByRightClick()
        {
            Choose("Invoices");
            var page = Page<SettingsVariables>();
            var grid = Find<PropertyGridEx>(page, "gridVariables");
            Find<TextBox>(page, "txtNewVariableName").Text = "Account";
            Find<Button>(page, "btnAddNewVariable").PerformClick();
            Pump();
            Assert.True(page.IsDirty);
            // Refused, the new type goes back, since the datasource stays.
            using (Answer("No"))
                Edit(grid, "Account", "Type", SettingsType.Sql);
            // The refusal kept the type as Simple, and this save confirms it in the file.
            Save();
            Assert.Equal(SettingsType.Simple, Saved("Invoices").GetVariable("Account").VariableType);
            using (Answer("Yes"))
                Edit(grid, "Account", "Type", SettingsType.Sql);
            Save();
            Assert.IsType<SqlType>(Saved("Invoices").GetVariable("Account").Value);

            // Renamed, the variable is saved under its new name.
            Edit(grid, "Account", "Name", "Accounts");
            Save();
            Assert.IsType<SqlType>(Saved("Invoices").GetVariable("Accounts")?.Value);

            // "Accounts" sorts first, so its category is the grid's first row.
            Point first = grid.GetChildAtPoint(new Point(40, 40)).PointToScreen(new Point(60, 8));
            // Mono's property grid opens its own Reset/Description menu as well and waits in it; a click
            // elsewhere closes it.
            Point elsewhere = _form.PointToScreen(new Point(20, _form.ClientSize.Height - 60));
            var menu = (ContextMenuStrip)Field(page, "contextGridVariables");
            void RightClick()
            {
                var escape = new Timer { Interval = 500 };
                // The escape timer first fires after 500 ms. RightClick's Pump(30) sleeps at least
                // 30 × 20 = 600 ms, so the timer's click elsewhere lands inside that wait.
                escape.Tick += (sender, args) => Process.Start("xdotool", "mousemove " + elsewhere.X + " " + elsewhere.Y + " click 1").WaitForExit();
                escape.Start();
                // Button 3 is the right mouse button.
                Process.Start("xdotool", "mousemove " + first.X + " " + first.Y + " click 3").WaitForExit();
                Pump(30);
                escape.Dispose();
            }
            RightClick();
            Assert.True(menu.Visible);
            using (Answer("Yes"))
                menu.Items["tsmiDeleteVariable"].PerformClick();
            Save();

            Assert.Null(Saved("Invoices").GetVariable("Accounts"));
            // "Subject" is a variable of the configuration that the right-click deletion does not
            // touch.
            Assert.NotNull(Saved("Invoices").GetVariable("Subject"));

            // With every variable deleted nothing is selected, and a right-click shows no menu.
            foreach (string name in grid.Item.GetCategories())
                using (Answer("Yes"))
                {
                    // The Tag is set to each category name before the click, so every variable is
                    // deleted without right-clicking its row.
                    menu.Items["tsmiDeleteVariable"].Tag = name;
                    menu.Items["tsmiDeleteVariable"].PerformClick();
                }
            Pump();
            // With no variables left, the grid has no selected item.
            Assert.Null(grid.SelectedGridItem);
            RightClick();
            Assert.False(menu.Visible);
        }

        [Fact]
        public void AnUndefinedVariableIsRefusedAndKeepsTheUserOnThePage()
        {
            Choose("Invoices");
            var page = Page<SettingsVariables>();
            var grid = Find<PropertyGridEx>(page, "gridVariables");
            Edit(grid, "Subject", "Datasource", "Invoice {Missing}");
            using (Answer("OK"))
                Save();

            // After the refused save the page tree is disabled, so the user cannot leave the page
            // with the invalid value in place.
            Assert.False(Find<TreeView>(_form, "treePages").Enabled);
            // The undefined datasource did not reach the file.
            Assert.NotEqual("Invoice {Missing}", Convert.ToString(Saved("Invoices").GetVariable("Subject").Value));

            Edit(grid, "Subject", "Datasource", "Invoice {Filename}");
            // A valid datasource re-enables the tree without a save.
            Assert.True(Find<TreeView>(_form, "treePages").Enabled);

            // Without a file cabinet the editors still offer the variables.
            Choose("Blank");
            grid = Find<PropertyGridEx>(Page<SettingsVariables>(), "gridVariables");
            grid.SelectedGridItem = Row(grid, "Subject", "Datasource");
            Pump();
            int offered = 0;
            UIEditorsTests.OpenEditor(grid, editor =>
            {
                // Exactly one placeholder matching "Recipient" is offered, even though "Blank" has
                // no file cabinet set.
                offered = UIEditorsTests.Picker(editor).FindPlaceholder("Recipient").Length;
                UIEditorsTests.Ok(editor);
            });
            Assert.Equal(1, offered);
        }

        [Fact]
        public void SchedulingRegistersTheConsoleForTheConfiguration()
        {
            Choose("Invoices");
            using (Answer("OK"))
                ((ToolStripButton)Tool("btnSchedule")).PerformClick();

            XNamespace ns = "http://schemas.microsoft.com/windows/2004/02/mit/task";
            // Single asserts that exactly one task file was written under the MailRobot folder.
            XElement exec = XDocument.Load(Directory.GetFiles(Path.Combine(_folder, "tasks", "MailRobot")).Single()).Descendants(ns + "Exec").Single();
            Assert.Equal("MailRobot.exe", Path.GetFileName((string)exec.Element(ns + "Command")));
            // The task passes the configuration name, in quotes, through -config.
            Assert.Equal("-config \"Invoices\"", (string)exec.Element(ns + "Arguments"));
        }
    }
}
