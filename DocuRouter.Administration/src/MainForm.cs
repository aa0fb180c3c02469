using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DocuRouter.Administration.Properties;
using DocuRouter.Administration.SettingsControls;
using Telmevio.Common;
using Telmevio.Configuration;
using Telmevio.Controls;
using Telmevio.DocuRouter.Common;
using Telmevio.Docuware.PlatformServices;

namespace DocuRouter.Administration
{
    /// <summary>
    /// Hosts the settings pages: the configurations page for the settings file and, for the configuration
    /// chosen in the toolbar, the seven pages that edit it.
    /// </summary>
    public partial class MainForm : Form
    {
        #region Fields

        private readonly SettingsProvider _settingsProvider;
        private readonly SettingsConfigurations _configurationsPage;
        private readonly HashSet<SettingsControlBase> _loadedPages = new HashSet<SettingsControlBase>();
        private string _configurationName;
        private PlatformServicesProxy _docuwareProxy;

        #endregion

        #region ctor

        /// <summary>
        /// Opens the given settings file; the configurations page is shown first.
        /// </summary>
        public MainForm(string settingsFile)
        {
            InitializeComponent();

            _settingsProvider = new SettingsProvider(settingsFile);
            _configurationsPage = new SettingsConfigurations { Name = "Configurations", EntryInfo = new NavigationEntryInfo { Parameters = { _settingsProvider } } };
            AddPage(_configurationsPage);
            FillConfigurations();
        }

        #endregion

        #region Pages

        private void MainForm_Load(object sender, EventArgs e)
        {
            treePages.SelectedNode = treePages.Nodes[0];
        }

        private void AddPage(SettingsControlBase page)
        {
            page.InformationStatus += (o, args) => ShowStatus(Resources.information, args.Value);
            page.WarningStatus += (o, args) => ShowStatus(Resources.exclamation, args.Value);
            page.ErrorStatus += (o, args) => ShowStatus(Resources.error, args.Value);
            page.LockOnError += Page_LockOnError;
            treePages.Nodes.Add(new TreeNode(((ISettingsControl)page).DisplayName) { Tag = page });
        }

        /// <summary>
        /// Shows the page and loads it the first time; the pages read their configuration and proxy
        /// when they are first shown. The configurations page closes the open configuration and loads
        /// again each time, since both write the same configurations.
        /// </summary>
        private void treePages_AfterSelect(object sender, TreeViewEventArgs e)
        {
            var page = (SettingsControlBase)e.Node.Tag;
            if (page == _configurationsPage && _configurationName != null)
            {
                _configurationName = null;
                comboConfiguration.SelectedIndex = -1;
                CloseConfiguration();
            }
            panelContent.Controls.Clear();
            page.Dock = DockStyle.Fill;
            panelContent.Controls.Add(page);
            page.Visible = true;
            if (page == _configurationsPage || _loadedPages.Add(page))
                Run(page.LoadSettings);
        }

        /// <summary>
        /// Makes new pages for the configuration, since a page stays bound to the configuration object
        /// of its first load, and logs in to DocuWare with the configuration's access data.
        /// </summary>
        private void OpenConfiguration(string name)
        {
            var configuration = new MailRobotConfiguration(_settingsProvider.Configurations[name]);
            _docuwareProxy = new PlatformServicesProxy
                                 {
                                     UserName = configuration.DocuwareUserName,
                                     Password = configuration.DocuwarePassword,
                                     Organization = configuration.DocuwareOrganization,
                                     DocuwareServer = configuration.DocuwareServer
                                 };

            var pages = new ISettingsControl[]
                            {
                                new SettingsDocuware { Name = "DocuWare" },
                                new SettingsFileCabinetSearch { Name = "File Cabinet Search" },
                                new SettingsUpdateDocuware { Name = "Update DocuWare" },
                                new SettingsAppendix { Name = "Appendix" },
                                new SettingsPdfConversion { Name = "PDF Conversion" },
                                new SettingsSimulationMode { Name = "Simulation Mode" },
                                new SettingsVariables { Name = "Variables" }
                            };
            foreach (var page in pages)
            {
                page.CurrentConfiguration = configuration;
                page.DocuwareProxy = _docuwareProxy;
                AddPage((SettingsControlBase)page);
            }
            // The DocuWare page fills in the proxy's default server when the configuration has none.
            treePages.SelectedNode = treePages.Nodes[1];
            Run(() => _docuwareProxy.Login(""));
        }

        private void CloseConfiguration()
        {
            while (treePages.Nodes.Count > 1)
            {
                var page = (SettingsControlBase)treePages.Nodes[1].Tag;
                treePages.Nodes.RemoveAt(1);
                _loadedPages.Remove(page);
                page.Dispose();
            }
            if (_docuwareProxy != null)
                Run(_docuwareProxy.Logout);
            _docuwareProxy = null;
        }

        private void MainForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            CloseConfiguration();
        }

        #endregion

        #region Toolbar

        private void FillConfigurations()
        {
            comboConfiguration.Items.Clear();
            foreach (var name in _settingsProvider.Configurations.Keys)
                comboConfiguration.Items.Add(name);
        }

        /// <summary>
        /// Lists the configurations again, since the configurations page may have added, renamed or
        /// deleted some; while a configuration is open that page is not shown.
        /// </summary>
        private void comboConfiguration_DropDown(object sender, EventArgs e)
        {
            if (_configurationName == null)
                FillConfigurations();
        }

        private void comboConfiguration_SelectedIndexChanged(object sender, EventArgs e)
        {
            var name = (string)comboConfiguration.SelectedItem;
            if (name == _configurationName)
                return;
            _configurationName = null;
            treePages.SelectedNode = treePages.Nodes[0];
            CloseConfiguration();
            _configurationName = name;
            if (name != null)
                OpenConfiguration(name);
        }

        /// <summary>
        /// Saves the shown page. Validating first moves the last edit into the configuration, since the
        /// bindings update on validation and the toolbar button takes no focus.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            var page = (SettingsControlBase)treePages.SelectedNode.Tag;
            page.ValidateChildren();
            Run(page.SaveSettings);
            // The configurations page hides itself after saving.
            page.Visible = true;
            if (page == _configurationsPage)
                FillConfigurations();
        }

        /// <summary>
        /// Schedules the console program for the chosen configuration, or for all active ones when none
        /// is chosen.
        /// </summary>
        private void btnSchedule_Click(object sender, EventArgs e)
        {
            using (var dialog = new TaskSchedulerDialog(_configurationName))
            {
                dialog.TaskProductName = "MailRobot";
                dialog.ExecutableFullPath = Path.Combine(Path.GetDirectoryName(typeof(MainForm).Assembly.Location), "MailRobot.exe");
                dialog.ExecutableArguments = _configurationName == null ? null : "-config \"" + _configurationName + "\"";
                dialog.ShowDialog(this);
            }
        }

        #endregion

        #region Status

        /// <summary>
        /// A page that failed validation keeps the user on it until the next edit unlocks it.
        /// </summary>
        private void Page_LockOnError(object sender, EventArgs<bool> e)
        {
            treePages.Enabled = !e.Value;
            comboConfiguration.Enabled = !e.Value;
            if (e.Value)
                ShowStatus(Resources._lock, "Please correct the settings of this page before leaving it.");
        }

        private void ShowStatus(Image image, string message)
        {
            labelStatus.Image = image;
            labelStatus.Text = message;
        }

        /// <summary>
        /// Shows what went wrong in the status bar, e.g. when DocuWare cannot be reached.
        /// </summary>
        private void Run(Action action)
        {
            try
            {
                action();
            }
            catch (Exception ex)
            {
                ShowStatus(Resources.error, ex.Message);
            }
        }

        #endregion
    }
}
