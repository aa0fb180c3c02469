/*
 * Lists the mail robot configurations held by the SettingsProvider passed in
 * EntryInfo.Parameters[0], and lets the user add, delete, rename and activate them. LoadSettings
 * wraps each provider configuration in a MailRobotConfiguration and shows it as a checkable list
 * row whose Tag holds that wrapper, which SaveSettings later reads back. Adding and deleting go
 * straight to the provider, which is then re-initialized before LoadSettings rebuilds the list, so
 * check states come back from the stored configurations. Renaming happens in place through the
 * list's label editing and reaches the provider only after the new name passes the blank and
 * duplicate checks.
 */
using Telmevio.Configuration;
using System.Collections.Generic;
using Telmevio.DocuRouter.Common;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace DocuRouter.Administration.SettingsControls
{
    public partial class SettingsConfigurations : SettingsControlBase, ISettingsControl
    {
        private bool _isBound = false;
        private SettingsProvider _sp;
        private string _settingsFile = "";
        /// <summary>
        /// Wrappers built by LoadSettings, one per provider configuration in the provider's
        /// enumeration order, and cleared on every reload.
        /// </summary>
        private List<MailRobotConfiguration> _configurations = new List<MailRobotConfiguration>();

        public SettingsConfigurations()
        {
            InitializeComponent();
        }

        public string DisplayName { get { return this.Name; } }
        public bool IsDirty { get; private set; }
        public MailRobotConfiguration CurrentConfiguration { get; set; }

        public Telmevio.Docuware.PlatformServices.PlatformServicesProxy DocuwareProxy { get; set; }

        public override void LoadSettings()
        {
            base.LoadSettings();

            // Both the list and the wrappers are cleared first, so a reload after an add or delete
            // starts from the provider's current state without duplicate rows.
            listConfigurations.Items.Clear();
            _configurations.Clear();

            // EntryInfo.Parameters[0] must be a SettingsProvider; otherwise _sp is null and
            // reading its Configurations below throws.
            _sp = EntryInfo.Parameters[0] as SettingsProvider;



            foreach (var item in _sp.Configurations.Values) {
                var mcfg = new MailRobotConfiguration(item);
                _configurations.Add(mcfg);
            }

            foreach (var item in _configurations) {
                var lvItem = new ListViewItem();
                lvItem.Text = item.Name;
                lvItem.Checked = item.IsActive;
                // The Tag carries the wrapper so SaveSettings can reach the configuration behind
                // each row.
                lvItem.Tag = item;
                this.listConfigurations.Items.Add(lvItem);
            }

            IsDirty = false;
        }

        private void CurrentConfigurationOnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
            ValidateInput();
        }


        public override void SaveSettings()
        {
            base.SaveSettings();
            // Each row's check box is copied into IsActive and every configuration is saved,
            // changed or not; afterwards the control hides itself.
            foreach (ListViewItem lvItem in listConfigurations.Items) {
                var cfg = lvItem.Tag as MailRobotConfiguration;
                cfg.IsActive = lvItem.Checked;
                cfg.SaveConfiguration();
            }
            IsDirty = false;
            this.Visible = false;
        }

        private void ValidateInput()
        {
        }

        private void btnAddConfiguration_Click(object sender, System.EventArgs e)
        {
            CreateNewConfiguration();
        }

        private void btnRemoveConfiguration_Click(object sender, System.EventArgs e)
        {
            // Deletion needs a selected row and at least two rows, so at least one configuration
            // remains in the list.
            if (listConfigurations.SelectedItems.Count == 0)
                return;

            if (listConfigurations.Items.Count == 1) {
                MessageBox.Show("You cannot delete the last configuration. Please add a new configuration before deleting this one.", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            ListViewItem lvItem = listConfigurations.SelectedItems[0];
            var result = MessageBox.Show("Do you want to delete configuration " + lvItem.Text + "?", this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question);
            if (result == DialogResult.No)
                return;

            // The row text is the key passed to the provider; the provider is then re-initialized
            // and LoadSettings rebuilds the list from it.
            _sp.DeleteConfiguration(lvItem.Text);
            _sp.InitializeSettingProvider();
            LoadSettings();
            this.OnInformationStatus("Configuration has been deleted.");
        }

        private void btnRenameConfiguration_Click(object sender, System.EventArgs e)
        {
            // Put the row in edit mode.
            if (listConfigurations.SelectedItems.Count == 0)
                return;

            ListViewItem lvItem = listConfigurations.SelectedItems[0];
            // Only starts in-place editing; the new name is checked and applied in
            // listConfigurations_AfterLabelEdit.
            lvItem.BeginEdit();
        }

        private void CreateNewConfiguration()
        {
            bool isValid = false;
            var name = string.Empty;
            // The prompt repeats while the name matches an existing row, e.g. entering an existing
            // "Default" warns and asks again; an empty result counts as valid, so cancelling the
            // box leaves the loop.
            do {
                name = Interaction.InputBox("Please enter a name for the new configuration:", "Create new configuration");
                isValid = IsValidConfigurationName(name);
                if (!isValid)
                    OnWarningStatus("The configuration is already used. Please enter another one.");
            } while (!isValid);

            // Empty or whitespace-only input ends here without creating anything.
            if (string.IsNullOrWhiteSpace(name)) {
                OnInformationStatus("Creating a new configuration was cancelt.");
                return;
            }

            _sp.CreateConfiguration(name);
            _sp.InitializeSettingProvider();
            LoadSettings();
        }


        /// <summary>
        /// Returns false only when the value exactly equals an existing row's text
        /// (case-sensitive); null or empty returns true so the caller can treat it as a cancel.
        /// </summary>
        private bool IsValidConfigurationName(string value)
        {
            if (string.IsNullOrEmpty(value))
                return true;

            foreach (ListViewItem lvItem in listConfigurations.Items) {
                if (lvItem.Text == value) {
                    return false;
                }
            }
            return true;
        }


        private void listConfigurations_AfterLabelEdit(object sender, LabelEditEventArgs e)
        {
            // Editing was cancelled or the label was left unchanged.
            if (e.Label == null)
                return;

            // A blank name cancels the edit and reopens the editor on the same row, so the user
            // has to type a name or press Escape.
            if (string.IsNullOrWhiteSpace(e.Label)) {
                MessageBox.Show("The configuration name must not be empty.", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                e.CancelEdit = true;
                this.listConfigurations.Items[e.Item].BeginEdit();
                return;
            }

            // Duplicate name handling. 
            foreach (ListViewItem lvItem in listConfigurations.Items) {
                // The edited row is skipped so only the other rows are compared against the new
                // name.
                if (lvItem.Index == e.Item) {
                    continue;
                }
                if (lvItem.Text == e.Label) {
                    MessageBox.Show("This configuration is already in use. Please enter another configuration name.", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    e.CancelEdit = true;
                    this.listConfigurations.Items[e.Item].BeginEdit();
                    return;
                }
            }


            // Inside AfterLabelEdit the item's Text still holds the old name, so it is passed as
            // the source and e.Label as the target; the list shows the new text once the event
            // returns.
            _sp.RenameConfiguration(listConfigurations.Items[e.Item].Text, e.Label);

        }

    }
}
