/*
 * Loads PDF output options from a configuration object into a settings page, tracks unsaved edits
 * and writes them back. The two annotation options and the file incrementation are linked through
 * data bindings that are added once. The send-as-original and merge flags are copied by hand in
 * LoadSettings and SaveSettings. The shared _supress flag keeps the check-box handlers from
 * reacting to changes made by code, while the handlers keep merging and sending originals from
 * both being checked after a user click.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Telmevio.Common;
using Telmevio.DocuRouter.Common;

namespace DocuRouter.Administration.SettingsControls
{
    public partial class SettingsPdfConversion : SettingsControlBase, ISettingsControl
    {
        /// <summary>
        /// Adding a second binding for the same control property makes WinForms throw, so later
        /// LoadSettings calls skip the binding block.
        /// </summary>
        private bool _isBound=false;
        /// <summary>
        /// While true, the CheckedChanged handlers and HandleUiLogic return at once. This lets code
        /// set check boxes without one handler clearing another.
        /// </summary>
        private bool _supress = false;

        public SettingsPdfConversion()
        {
            InitializeComponent();

            // Control_Changed ignores _supress, so even check changes made by code mark the page
            // dirty.
            checkExportWithAnnotations.CheckStateChanged += Control_Changed;
            checkExportAppendixWithAnnotations.CheckStateChanged += Control_Changed;

            checkSendAsOriginal.CheckStateChanged += Control_Changed;
            checkSendAttachmentAsOriginal.CheckStateChanged += Control_Changed;
            checkMergeAttachments.CheckedChanged += this.Control_Changed;

            // HandleUiLogic also keeps the group hidden later.
            chkCreatePdfAFiles.Visible = false;
            chkAttachIgnoredFiles.Visible = false;
            label2.Visible = false;
            comboUnconvertibleOption.Visible = false;
            groupUnconvertibleOptions.Visible = false;
            comboFileIncrementation.SelectedValueChanged += this.Control_Changed;

        }

        public string DisplayName { get { return this.Name; } }

        public bool IsDirty { get; private set; }

        public MailRobotConfiguration CurrentConfiguration { get; set; }

        public Telmevio.Docuware.PlatformServices.PlatformServicesProxy DocuwareProxy { get; set; }


        public override void LoadSettings()
        {
            base.LoadSettings();

            // The bound SelectedValue is each item's Key, which the binding writes to
            // AttachmentFileIncrementation.
            comboFileIncrementation.ValueMember = "Key";
            comboFileIncrementation.DisplayMember = "Value";
            comboFileIncrementation.DataSource=Telmevio.Common.EnumHelper.ToList(typeof(Telmevio.Common.RenameOption));


            // Binding
            if(!_isBound)
            {
                checkExportWithAnnotations.DataBindings.Add("Checked", CurrentConfiguration, "AddAnnotations");
                checkExportAppendixWithAnnotations.DataBindings.Add("Checked", CurrentConfiguration, "AddAnnotationsToAppendix");
                comboFileIncrementation.DataBindings.Add("SelectedValue", CurrentConfiguration, "AttachmentFileIncrementation");

                _isBound = true;
            }

            if (CurrentConfiguration != null)
            {
                // Without suppression, loading SendAsOriginal=true and then MergeAttachments=true
                // would make the merge handler uncheck the send box that was just loaded.
                _supress = true;
                checkSendAsOriginal.Checked = CurrentConfiguration.SendAsOriginal;
                checkSendAttachmentAsOriginal.Checked = CurrentConfiguration.SendAttachmentAsOriginal;
                checkMergeAttachments.Checked = CurrentConfiguration.MergeAttachments;
                _supress = false;
            }

            HandleUiLogic();

            // Cleared last because the assignments above fire Control_Changed through
            // CheckStateChanged.
            IsDirty = false;
        }

        public override void SaveSettings()
        {
            // These three flags have no bindings, so they are copied back here. The bound values
            // already reach the object through their bindings.
            CurrentConfiguration.SendAsOriginal = checkSendAsOriginal.Checked;
            CurrentConfiguration.SendAttachmentAsOriginal = checkSendAttachmentAsOriginal.Checked;
            CurrentConfiguration.MergeAttachments = checkMergeAttachments.Checked;
            base.SaveSettings();
            CurrentConfiguration.SaveConfiguration();

            IsDirty = false;
        }

        void Control_Changed(object sender, EventArgs e)
        {
            IsDirty = true;
        }

        private void comboUnconvertibleOption_SelectedValueChanged(object sender, EventArgs e)
        {
            if (comboUnconvertibleOption.SelectedValue == null) return;
            HandleUiLogic();
        }

        private void chkAttachIgnoredFiles_CheckedChanged(object sender, EventArgs e)
        {
            HandleUiLogic();
        }

        /// <summary>
        /// The flag pair returns early when the method is re-entered. As written, the method only
        /// hides the unconvertible-files group.
        /// </summary>
        private void HandleUiLogic()
        {
            if (_supress)return;

            _supress = true;

            groupUnconvertibleOptions.Visible = false;

            _supress = false;
        }

        private void btnShowPathEditor_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog dialog = new FolderBrowserDialog())
            {
                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    // Cancelling the dialog leaves the text unchanged.
                    txtStoreLocation.Text = dialog.SelectedPath;
                }
            }
        }

        private void checkMergeAttachments_CheckedChanged(object sender, EventArgs e)
        {
            if (_supress) return;
            IsDirty = true;

            // Unchecking merge clears nothing. Checking it clears both send boxes, with
            // suppression so their handler does not clear merge in turn.
            if (checkMergeAttachments.Checked)
            {
                _supress = true;
                checkSendAsOriginal.Checked = false;
                checkSendAttachmentAsOriginal.Checked = false;
                _supress = false;
            }
        }

        /// <summary>
        /// Both send boxes share this handler, so checking either one unchecks merge.
        /// </summary>
        private void checkSendAsOriginal_CheckedChanged(object sender, EventArgs e)
        {
            if (_supress) return;
            
            IsDirty = true;

            if (checkSendAsOriginal.Checked || checkSendAttachmentAsOriginal.Checked)
            {
                _supress = true;
                checkMergeAttachments.Checked = false;
                _supress = false;
            }
        }
    }
}
