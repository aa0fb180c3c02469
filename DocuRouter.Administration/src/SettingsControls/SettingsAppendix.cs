/*
 * Lets the user choose where extra attachments come from: either a fixed list of file paths or a
 * file cabinet search. LoadSettings sets the two radio buttons from CurrentConfiguration, then
 * calls the CheckedChanged handler directly so the matching group box is shown. It also fills the
 * list from the stored semicolon-separated string and builds the placeholders for the embedded
 * search control. The first time the file cabinet source is chosen, the search control is set up
 * once and docked into its group box. SaveSettings writes back only the data of the selected
 * source, then the source flag, then saves the configuration.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Telmevio.Configuration;
using Telmevio.DocuRouter.Common;
using Telmevio.Docuware;

namespace DocuRouter.Administration.SettingsControls
{
    public partial class SettingsAppendix : SettingsControlBase, ISettingsControl
    {
        //instance object of docuware search control
        DocuRouter.Administration.UserControls.DocuwareSearch dws = new DocuRouter.Administration.UserControls.DocuwareSearch();
        /// <summary>
        /// Cached dialog fields. They are fetched from the proxy only while this is null or empty,
        /// so later LoadSettings calls reuse them.
        /// </summary>
        private List<DocuwareField> _docuwareFields;
        private List<Placeholder> _placeholders;
        /// <summary>
        /// Keeps the PropertyChanged handler from being attached more than once when LoadSettings
        /// runs again.
        /// </summary>
        private bool _isBound = false;
        /// <summary>
        /// Set on the first call of InitializeFileCabinetSearchControl, so the search control is
        /// configured and added to the group box only once.
        /// </summary>
        private bool _isInitializedFileCabinetSearchControl = false;

        public SettingsAppendix()
        {
            InitializeComponent();
        }


        #region ISettingsControl Members

        /// <summary>
        /// Name of the settings control in navigator
        /// </summary>
        public string DisplayName
        {
            get { return this.Name; }
        }

        /// <summary>
        /// true, when value has been changed and not yet saved
        /// </summary>
        public bool IsDirty { get; private set; }

        /// <summary>
        /// Current configuration read from file, undo of editing possible
        /// </summary>
        public MailRobotConfiguration CurrentConfiguration { get; set; }

        /// <summary>
        /// Proxy to DocuWare
        /// </summary>
        public Telmevio.Docuware.PlatformServices.PlatformServicesProxy DocuwareProxy { get; set; } //may be null when no configuration file exists

        /// <summary>
        /// Initialize the settings control with configuration from file
        /// </summary>
        public override void LoadSettings()
        {
            base.LoadSettings();
            radioAppendixFileCabinet.Checked = CurrentConfiguration.AppendixFilesFromFileCabinet;
            radioAppendixFileSystem.Checked = !CurrentConfiguration.AppendixFilesFromFileCabinet;
            // Setting Checked raises CheckedChanged only when the value changes, and only the file
            // system radio is wired to the handler. Calling it here makes the visible group match
            // the loaded source in every case.
            radioAppendixSource_CheckedChanged(null, EventArgs.Empty);
            if (radioAppendixFileSystem.Checked)
            {
                listSelectedFiles.Items.Clear();
                // Empty entries are dropped, so "a.pdf;;b.pdf" yields two items. When the file
                // cabinet source is loaded, the list keeps whatever it held before.
                listSelectedFiles.Items.AddRange(CurrentConfiguration.AppendixFiles.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries));
            }
            _placeholders = GetPlaceholders();
            //fill in extended tag property to search control to follow placeholders
            dws.ExtendedTag = new ExtendedTagAttribute() { Placeholders = this._placeholders };
            if (!this._isBound)
            {
                CurrentConfiguration.PropertyChanged += CurrentConfigurationOnPropertyChanged;
                this._isBound = true;
            }

            // Clears any dirty flag raised while the controls were being filled during loading.
            IsDirty = false;
        }
        private void CurrentConfigurationOnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
            ValidateInput();
        }
        /// <summary>
        /// Save changed settings
        /// </summary>
        public override void SaveSettings()
        {
            base.SaveSettings();
            // Only the active source's data is written. The stored values of the other source are
            // left unchanged.
            if (radioAppendixFileCabinet.Checked)
            {
                CurrentConfiguration.AppendixSearchDialog = dws.SelectedDialogGuid;
                CurrentConfiguration.SetAppendixSearchCriteria(dws.MetadataCollection, dws.SearchModeOperator);
            }
            else
            {
                string[] files = new string[listSelectedFiles.Items.Count];
                for (int i = 0; i < listSelectedFiles.Items.Count; i++)
                    files[i] = (string)listSelectedFiles.Items[i];
                // Items "a.pdf" and "b.pdf" become "a.pdf;b.pdf", the same format LoadSettings
                // splits.
                CurrentConfiguration.AppendixFiles = string.Join(";", files);
            }
            CurrentConfiguration.AppendixFilesFromFileCabinet = radioAppendixFileCabinet.Checked;

            CurrentConfiguration.SaveConfiguration();
            IsDirty = false;
        }

        private void ValidateInput()
        {
            // There are no fields to validate
        }
        #region Helper Methods

        /// <summary>
        /// Get a list of available palceholders
        /// </summary>
        /// <returns></returns>
        private List<Placeholder> GetPlaceholders()
        {
            List<Placeholder> placeholders = new List<Placeholder>();
            if (_docuwareFields == null || _docuwareFields.Count == 0)
            {
                // Fields come from the configured file cabinet and search dialog and are sorted
                // once when they are fetched.
                _docuwareFields = DocuwareProxy.GetDialogFields(CurrentConfiguration.DocuwareFileCabinet, CurrentConfiguration.DocuwareSearchDialog);
                _docuwareFields.Sort(); //sort to categories
            }
            foreach (DocuwareField field in _docuwareFields)
                placeholders.Add(new Placeholder() { Category = "File Cabinet Field", Name = "DW:" + field.DatabaseName, Value = string.Empty });
            foreach (Variable variable in CurrentConfiguration.Variables)
            {
                // Internal variables are not offered as placeholders.
                if (variable.IsInternal)
                    continue;
                placeholders.Add(new Placeholder() { Category = "Other", Name = variable.Name, Value = string.Empty });
            }
            return placeholders;
        }

        #endregion
        #endregion

        #region Event Handling

        private void btnAddFiles_Click(object sender, EventArgs e)
        {
            if (openFileDialog.ShowDialog() == DialogResult.Cancel)
                return;
            string[] files = openFileDialog.FileNames;
            // Paths already in the list are skipped, so picking the same file twice keeps a single
            // entry.
            foreach (string s in files)
                if (!listSelectedFiles.Items.Contains(s))
                    listSelectedFiles.Items.Add(s);
        }

        private void btnRemoveFiles_Click(object sender, EventArgs e)
        {
            // Always removes the first selected item, because each removal shrinks SelectedItems.
            // The loop ends when no selection remains.
            while (listSelectedFiles.SelectedItems.Count > 0)
                listSelectedFiles.Items.Remove(listSelectedFiles.SelectedItems[0]);
        }
        private void btnRemoveAll_Click(object sender, EventArgs e)
        {
            listSelectedFiles.Items.Clear();
        }

        #endregion

        private void radioAppendixSource_CheckedChanged(object sender, EventArgs e)
        {
            if (radioAppendixFileSystem.Checked)
            {
                groupAppendixFilesSystem.Visible = true;
                groupAppendixFileCabinet.Visible = false;
            }
            // Two independent checks: if neither radio is checked, both group boxes keep their
            // current visibility.
            if (radioAppendixFileCabinet.Checked)
            {
                // The cabinet group is designed at a different place and size, so it takes over
                // the file system group's bounds and anchoring to fill the same area.
                groupAppendixFileCabinet.Location = groupAppendixFilesSystem.Location;
                groupAppendixFileCabinet.Size = groupAppendixFilesSystem.Size;
                groupAppendixFileCabinet.Anchor = groupAppendixFilesSystem.Anchor;
                groupAppendixFileCabinet.Visible = true;
                groupAppendixFilesSystem.Visible = false;
                InitializeFileCabinetSearchControl();
            }
        }

        private void SettingsAppendix_Load(object sender, EventArgs e)
        {
        }
        // Moved to separate function to protect against being called when it is not necessary.
        private void InitializeFileCabinetSearchControl()
        {
            // Later calls return here, which keeps the handler and the control from being added
            // twice.
            if (!_isInitializedFileCabinetSearchControl)
                _isInitializedFileCabinetSearchControl = true;
            else return;
            //set properties to DocuwareSearch instance
            dws.DocuwareProxy = DocuwareProxy;
            SearchMode searchModeOperator; Guid selectedDialog;
            dws.MetadataCollection = CurrentConfiguration.GetAppendixSearchCriteria(out selectedDialog, out searchModeOperator);
            dws.SearchModeOperator = searchModeOperator;
            dws.IsSearchMode = true;
            //Control was forgettting to enable save button wehen changes are made in control.
            dws.ValueChanged += ((object o, EventArgs args) => this.IsDirty = true);
            groupAppendixFileCabinet.Controls.Add(dws); //fill up within an existing group box to reuse space
            dws.Dock = System.Windows.Forms.DockStyle.Fill;
            dws.Visible = true;
            // The selected dialog is assigned last, after the proxy, criteria and docking are in
            // place.
            dws.SelectedDialogGuid = CurrentConfiguration.AppendixSearchDialog;
        }
    }
}
