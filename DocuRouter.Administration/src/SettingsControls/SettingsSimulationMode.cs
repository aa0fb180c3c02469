/*
 * Settings page for simulation mode, holding an on/off switch, a recipient address, subject and
 * body prefixes, and an optional cap on results. LoadSettings copies the configuration into the
 * controls, binds them to it on the first call and subscribes to the configuration's
 * PropertyChanged. After that, every property change re-runs the recipient check. Any tracked
 * control edit sets IsDirty, LoadSettings and SaveSettings clear it, and SaveSettings leaves
 * persistence to the configuration object.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using Telmevio.DocuRouter.Common;
using Telmevio.Docuware.PlatformServices;

namespace DocuRouter.Administration.SettingsControls
{
    /// <summary>
    /// Test run page. Mode, recipient, prefixes and limit are data-bound to CurrentConfiguration,
    /// so edits land in the configuration at once and SaveSettings only persists it.
    /// </summary>
    public class SettingsSimulationMode : SettingsControlBase, ISettingsControl 
    {
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Panel panelHeadline;
        private System.Windows.Forms.Label labelHeadlineText;
        private System.Windows.Forms.PictureBox picHeaderIcon;
        private System.Windows.Forms.Panel panelContent;
        private System.Windows.Forms.CheckBox chkIsSimulationMode;
        private System.Windows.Forms.TextBox txtSimulationRecipient;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtSimulationBodyPrefix;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox txtSimulationSubjectPrefix;
        private System.Windows.Forms.Label label2;
        /// <summary>
        /// Shows the icon beside the recipient box, padded 5 pixels as set in InitializeComponent.
        /// ValidateInput is the only method that sets or clears its message.
        /// </summary>
        private System.Windows.Forms.ErrorProvider errorProviderRecipient;
        private System.Windows.Forms.CheckBox checkSimulationLimited;
        private System.Windows.Forms.NumericUpDown txtSimulationLimitCount;
        private System.Windows.Forms.Label labelSimulationLimitCount;
        /// <summary>
        /// The error provider is created inside this container, so Dispose releases it together
        /// with this control.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public SettingsSimulationMode()
        {
            // InitializeComponent already attaches checkSimulationLimited_CheckedChanged, so on
            // that checkbox the designer handler runs before Control_Changed.
            InitializeComponent();

            // register change events
            chkIsSimulationMode.CheckStateChanged += Control_Changed;
            txtSimulationRecipient.TextChanged += Control_Changed;
            txtSimulationSubjectPrefix.TextChanged += Control_Changed;
            txtSimulationBodyPrefix.TextChanged += Control_Changed;
            checkSimulationLimited.CheckedChanged += Control_Changed;
            txtSimulationLimitCount.ValueChanged += Control_Changed;
        }


        public string DisplayName
        {
            get
            {
                // InitializeComponent sets Name to "SettingsSimulationMode", so that is the value
                // returned unless a caller renames the control.
                return Name;
            }
        }

        /// <summary>
        /// Only this class writes the flag. It turns true after any tracked edit and false after
        /// LoadSettings or a SaveSettings call that completes.
        /// </summary>
        public bool IsDirty 
        {
            get;
            private set;
        }

        /// <summary>
        /// LoadSettings, SaveSettings and the limit checkbox handler all dereference this without a
        /// null check, so it must be assigned before any of them runs.
        /// </summary>
        public MailRobotConfiguration CurrentConfiguration
        {
            get;
            set;
        }
        
        public PlatformServicesProxy DocuwareProxy
        {
            get;
            set;
        }


        /// <summary>
        /// Only LoadSettings reads and sets this, and nothing resets it.
        /// </summary>
        private bool _isBound = false;

        public override void LoadSettings()
        {
            base.LoadSettings();

            // bind data source
            checkSimulationLimited.Checked = CurrentConfiguration.TestmodeLimit > 0;
            // The checkbox state comes from the stored limit: 0 means no limit, and 25 checks the
            // box and shows 25. The value must lie in 0 to 1000, the range of this NumericUpDown,
            // or the assignment throws.
            txtSimulationLimitCount.Value = CurrentConfiguration.TestmodeLimit;

            // LoadSettings may run more than once. Adding a second binding for the same property
            // throws, and a second PropertyChanged subscription would validate twice. The bindings
            // stay tied to the configuration object present at the first load.
            if(!_isBound)
            {
                chkIsSimulationMode.DataBindings.Add("Checked", CurrentConfiguration, "IsTestmode");
                txtSimulationRecipient.DataBindings.Add("Text", CurrentConfiguration, "TestmodeRecipient");
                txtSimulationSubjectPrefix.DataBindings.Add("Text", CurrentConfiguration, "TestmodeSubjectPrefix");
                txtSimulationBodyPrefix.DataBindings.Add("Text", CurrentConfiguration, "TestmodeBodyPrefix");
                txtSimulationLimitCount.DataBindings.Add("Value", CurrentConfiguration, "TestmodeLimit");

                // The handler runs for every property, not only the recipient, so switching
                // IsTestmode re-checks the address. Example: with the mode on, recipient "" fails
                // the pattern and shows the error, while "a@b" matches and clears it.
                CurrentConfiguration.PropertyChanged += CurrentConfiguration_PropertyChanged;

                _isBound = true;
            }
            // Pushing values into the controls raises their change events, so the dirty flag is
            // cleared only afterwards.
            IsDirty = false;
        }

        void CurrentConfiguration_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            ValidateInput();
        }

        public override void SaveSettings()
        {
            base.SaveSettings();
            // If SaveConfiguration throws, the next line is not reached and IsDirty stays true.
            CurrentConfiguration.SaveConfiguration();
            IsDirty = false;
        }

        #region Helper

        void Control_Changed(object sender, EventArgs e)
        {
            // Sender is ignored, so changes made by LoadSettings also count until it clears the
            // flag at its end.
            IsDirty = true;
        }

        /// <summary>
        /// An empty message removes the error icon. The error only marks the field and does not
        /// stop SaveSettings.
        /// </summary>
        private void ValidateInput()
        {
            if (ValidateEmailAddress())
                errorProviderRecipient.SetError(txtSimulationRecipient, string.Empty);
            else
                errorProviderRecipient.SetError(txtSimulationRecipient, "Please enter a valid email address.");
        }

        /// <summary>
        /// Reads the checkbox, not the configuration. With simulation mode off, any recipient is
        /// accepted, including an empty one.
        /// </summary>
        private bool ValidateEmailAddress()
        {
            if (!chkIsSimulationMode.Checked)
                return true;

            // compare email addresss based on pattern
            return Regex.IsMatch(txtSimulationRecipient.Text, "[a-zA-Z0-9.!#$%&'*+-/=?\\^_`{|}~-]+@[a-zA-Z0-9-]+(?:\\.[a-zA-Z0-9-]+)*");
        }
        #endregion

        #region Events

        /// <summary>
        /// Unchecking writes 0, the value for no limit, into the configuration. The label and the
        /// count are enabled only while the box is checked.
        /// </summary>
        private void checkSimulationLimited_CheckedChanged(object sender, EventArgs e)
        {
            // Example: with a stored limit of 25, unchecking the box sets TestmodeLimit to 0. The
            // next LoadSettings then leaves the box unchecked because the limit is no longer above
            // 0.
            if (!checkSimulationLimited.Checked)
                CurrentConfiguration.TestmodeLimit = 0;

            labelSimulationLimitCount.Enabled = checkSimulationLimited.Checked;
            txtSimulationLimitCount.Enabled = checkSimulationLimited.Checked;
        }
        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The count starts at 10 with a range of 0 to 1000, and it and its label start disabled
        /// until LoadSettings or the limit checkbox handler changes them. The error provider is
        /// registered in components and uses this page as its ContainerControl.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SettingsSimulationMode));
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.panelHeadline = new System.Windows.Forms.Panel();
            this.labelHeadlineText = new System.Windows.Forms.Label();
            this.picHeaderIcon = new System.Windows.Forms.PictureBox();
            this.panelContent = new System.Windows.Forms.Panel();
            this.checkSimulationLimited = new System.Windows.Forms.CheckBox();
            this.txtSimulationLimitCount = new System.Windows.Forms.NumericUpDown();
            this.labelSimulationLimitCount = new System.Windows.Forms.Label();
            this.txtSimulationBodyPrefix = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.txtSimulationSubjectPrefix = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtSimulationRecipient = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.chkIsSimulationMode = new System.Windows.Forms.CheckBox();
            this.errorProviderRecipient = new System.Windows.Forms.ErrorProvider(this.components);
            this.tableLayoutPanel1.SuspendLayout();
            this.panelHeadline.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderIcon)).BeginInit();
            this.panelContent.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtSimulationLimitCount)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.errorProviderRecipient)).BeginInit();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.BackColor = System.Drawing.Color.White;
            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Controls.Add(this.panelHeadline, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.panelContent, 0, 1);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 2;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(425, 401);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // panelHeadline
            // 
            this.panelHeadline.Controls.Add(this.labelHeadlineText);
            this.panelHeadline.Controls.Add(this.picHeaderIcon);
            this.panelHeadline.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelHeadline.Location = new System.Drawing.Point(3, 3);
            this.panelHeadline.Name = "panelHeadline";
            this.panelHeadline.Size = new System.Drawing.Size(419, 39);
            this.panelHeadline.TabIndex = 0;
            // 
            // labelHeadlineText
            // 
            this.labelHeadlineText.AutoSize = true;
            this.labelHeadlineText.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelHeadlineText.Location = new System.Drawing.Point(38, 8);
            this.labelHeadlineText.Name = "labelHeadlineText";
            this.labelHeadlineText.Size = new System.Drawing.Size(264, 20);
            this.labelHeadlineText.TabIndex = 1;
            this.labelHeadlineText.Text = "Modify the Simulation Mode settings";
            // 
            // picHeaderIcon
            // 
            this.picHeaderIcon.Image = ((System.Drawing.Image)(resources.GetObject("picHeaderIcon.Image")));
            this.picHeaderIcon.Location = new System.Drawing.Point(0, 0);
            this.picHeaderIcon.Name = "picHeaderIcon";
            this.picHeaderIcon.Size = new System.Drawing.Size(32, 32);
            this.picHeaderIcon.TabIndex = 0;
            this.picHeaderIcon.TabStop = false;
            // 
            // panelContent
            // 
            this.panelContent.Controls.Add(this.checkSimulationLimited);
            this.panelContent.Controls.Add(this.txtSimulationLimitCount);
            this.panelContent.Controls.Add(this.labelSimulationLimitCount);
            this.panelContent.Controls.Add(this.txtSimulationBodyPrefix);
            this.panelContent.Controls.Add(this.label3);
            this.panelContent.Controls.Add(this.txtSimulationSubjectPrefix);
            this.panelContent.Controls.Add(this.label2);
            this.panelContent.Controls.Add(this.txtSimulationRecipient);
            this.panelContent.Controls.Add(this.label1);
            this.panelContent.Controls.Add(this.chkIsSimulationMode);
            this.panelContent.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelContent.Location = new System.Drawing.Point(3, 48);
            this.panelContent.Name = "panelContent";
            this.panelContent.Size = new System.Drawing.Size(419, 350);
            this.panelContent.TabIndex = 1;
            // 
            // checkSimulationLimited
            // 
            this.checkSimulationLimited.AutoSize = true;
            this.checkSimulationLimited.Location = new System.Drawing.Point(6, 132);
            this.checkSimulationLimited.Name = "checkSimulationLimited";
            this.checkSimulationLimited.Size = new System.Drawing.Size(80, 17);
            this.checkSimulationLimited.TabIndex = 4;
            this.checkSimulationLimited.Text = "Limit results";
            this.checkSimulationLimited.UseVisualStyleBackColor = true;
            this.checkSimulationLimited.CheckedChanged += new System.EventHandler(this.checkSimulationLimited_CheckedChanged);
            // 
            // txtSimulationLimitCount
            // 
            this.txtSimulationLimitCount.Enabled = false;
            this.txtSimulationLimitCount.Location = new System.Drawing.Point(208, 131);
            this.txtSimulationLimitCount.Maximum = new decimal(new int[] {
            1000,
            0,
            0,
            0});
            this.txtSimulationLimitCount.Name = "txtSimulationLimitCount";
            this.txtSimulationLimitCount.Size = new System.Drawing.Size(55, 20);
            this.txtSimulationLimitCount.TabIndex = 5;
            this.txtSimulationLimitCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.txtSimulationLimitCount.Value = new decimal(new int[] {
            10,
            0,
            0,
            0});
            // 
            // labelSimulationLimitCount
            // 
            this.labelSimulationLimitCount.AutoSize = true;
            this.labelSimulationLimitCount.Enabled = false;
            this.labelSimulationLimitCount.Location = new System.Drawing.Point(108, 133);
            this.labelSimulationLimitCount.Name = "labelSimulationLimitCount";
            this.labelSimulationLimitCount.Size = new System.Drawing.Size(94, 13);
            this.labelSimulationLimitCount.TabIndex = 1;
            this.labelSimulationLimitCount.Text = "Results to process";
            // 
            // txtSimulationBodyPrefix
            // 
            this.txtSimulationBodyPrefix.Location = new System.Drawing.Point(82, 100);
            this.txtSimulationBodyPrefix.Name = "txtSimulationBodyPrefix";
            this.txtSimulationBodyPrefix.Size = new System.Drawing.Size(248, 20);
            this.txtSimulationBodyPrefix.TabIndex = 3;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(3, 103);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(59, 13);
            this.label3.TabIndex = 1;
            this.label3.Text = "Body prefix";
            // 
            // txtSimulationSubjectPrefix
            // 
            this.txtSimulationSubjectPrefix.Location = new System.Drawing.Point(82, 74);
            this.txtSimulationSubjectPrefix.Name = "txtSimulationSubjectPrefix";
            this.txtSimulationSubjectPrefix.Size = new System.Drawing.Size(248, 20);
            this.txtSimulationSubjectPrefix.TabIndex = 2;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(3, 77);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(71, 13);
            this.label2.TabIndex = 1;
            this.label2.Text = "Subject prefix";
            // 
            // txtSimulationRecipient
            // 
            this.errorProviderRecipient.SetIconPadding(this.txtSimulationRecipient, 5);
            this.txtSimulationRecipient.Location = new System.Drawing.Point(82, 48);
            this.txtSimulationRecipient.Name = "txtSimulationRecipient";
            this.txtSimulationRecipient.Size = new System.Drawing.Size(248, 20);
            this.txtSimulationRecipient.TabIndex = 1;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(3, 51);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(52, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "Recipient";
            // 
            // chkIsSimulationMode
            // 
            this.chkIsSimulationMode.AutoSize = true;
            this.chkIsSimulationMode.Location = new System.Drawing.Point(3, 19);
            this.chkIsSimulationMode.Name = "chkIsSimulationMode";
            this.chkIsSimulationMode.Size = new System.Drawing.Size(135, 17);
            this.chkIsSimulationMode.TabIndex = 0;
            this.chkIsSimulationMode.Text = "Simulation mode active";
            this.chkIsSimulationMode.UseVisualStyleBackColor = true;
            // 
            // errorProviderRecipient
            // 
            this.errorProviderRecipient.ContainerControl = this;
            // 
            // SettingsSimulationMode
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "SettingsSimulationMode";
            this.Size = new System.Drawing.Size(425, 401);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.panelHeadline.ResumeLayout(false);
            this.panelHeadline.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderIcon)).EndInit();
            this.panelContent.ResumeLayout(false);
            this.panelContent.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.txtSimulationLimitCount)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.errorProviderRecipient)).EndInit();
            this.ResumeLayout(false);

        }
    }
}
