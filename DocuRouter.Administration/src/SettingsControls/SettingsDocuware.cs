/*
 * A settings page for the connection settings in CurrentConfiguration: the server, organization,
 * user name and password text boxes are data-bound to its properties. LoadSettings needs
 * CurrentConfiguration set, and on its first call may fill a blank server and organization from
 * DocuwareProxy before binding. Every call to LoadSettings clears IsDirty. TextChanged handlers
 * set IsDirty again, and SaveSettings writes the configuration and clears it. Checking Windows
 * authentication hides the credential group and blanks both credentials.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Telmevio.DocuRouter.Common;

namespace DocuRouter.Administration.SettingsControls
{
    public class SettingsDocuware : SettingsControlBase, ISettingsControl
    {
        private TableLayoutPanel tableLayoutPanel1;
        private Panel panelHeadline;
        private Label labelHeadlineText;
        private PictureBox picHeaderIcon;
        private Panel panelContent;
        private TextBox txtServer;
        private Label label1;
        private CheckBox chkWindowsAuthentication;
        private GroupBox groupDocuwareCredentials;
        private TextBox txtPassword;
        private Label label4;
        private TextBox txtUsername;
        private Label label5;
        private TextBox txtOrganization;
        private Label label3;
        private ErrorProvider errorProviderPort;
        private Button btnRestart;
        private Label label2;
        /// <summary>
        /// Set by the first LoadSettings and never reset, so later loads skip defaulting and
        /// binding and only clear IsDirty.
        /// </summary>
        private bool _isBound;
        private IContainer components = null;

        public SettingsDocuware()
        {
            // Must run before the handlers below are attached, since it creates the text boxes
            // they attach to.
            InitializeComponent();
            // An edit in any of the four text boxes marks the page dirty until the next load or
            // save.
            txtServer.TextChanged += Control_Changed;
            txtOrganization.TextChanged += Control_Changed;
            txtUsername.TextChanged += Control_Changed;
            txtPassword.TextChanged += Control_Changed;
        }

        /// <summary>
        /// InitializeComponent sets Name to "SettingsDocuware", so that is the text shown unless
        /// Name is changed later.
        /// </summary>
        public string DisplayName => Name;
        public bool IsDirty { get; private set; }

        /// <summary>
        /// Read without a null check in LoadSettings, SaveSettings and the checkbox handler, so it
        /// must be assigned before any of them runs.
        /// </summary>
        public MailRobotConfiguration CurrentConfiguration { get; set; }

        /// <summary>
        /// Read only on the first LoadSettings, and only when server and organization are both
        /// blank.
        /// </summary>
        public Telmevio.Docuware.PlatformServices.PlatformServicesProxy DocuwareProxy { get; set; }

        public override void LoadSettings()
        {
            base.LoadSettings();

            // Setup Docuware Settings
            if (!_isBound)
            {
                // Defaults come from the proxy only when both server and organization are blank.
                // If either one holds text, both are kept as entered.
                if ( string.IsNullOrWhiteSpace( CurrentConfiguration.DocuwareServer ) && string.IsNullOrWhiteSpace( CurrentConfiguration.DocuwareOrganization ) )
                {
                    // These values must reach the configuration before the bindings below are
                    // added, so the text boxes show them on first display.
                    DocuwareProxy.InitializeConnectionSettings();
                    CurrentConfiguration.DocuwareServer = DocuwareProxy.DocuwareServer;
                    CurrentConfiguration.DocuwareOrganization = DocuwareProxy.Organization;
                }
                // Bindings are added only once. A second binding to the same Text property would
                // throw, and _isBound prevents that on repeated loads.
                txtServer.DataBindings.Add("Text", CurrentConfiguration, "DocuwareServer");
                txtOrganization.DataBindings.Add("Text", CurrentConfiguration, "DocuwareOrganization");
                txtUsername.DataBindings.Add("Text", CurrentConfiguration, "DocuwareUserName");
                txtPassword.DataBindings.Add("Text", CurrentConfiguration, "DocuwarePassword");
                CurrentConfiguration.PropertyChanged += CurrentConfigurationOnPropertyChanged;

                _isBound = true;
            }
            // The page counts as clean after loading, because filling the bound boxes raises
            // TextChanged and would otherwise mark it dirty.
            IsDirty = false;
        }

        private void CurrentConfigurationOnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {

        }

        public override void SaveSettings()
        {
            base.SaveSettings();
            CurrentConfiguration.SaveConfiguration();
            // The page is marked clean only after the configuration is written. If saving throws,
            // it stays dirty.
            IsDirty = false;
        }

        private void Control_Changed(object sender, EventArgs e)
        {
            IsDirty = true;
        }

        private void ValidateInput()
        {
        }

        private void chkWindowsAuthentication_CheckedChanged(object sender, EventArgs e)
        {
            // The credential fields are shown only while Windows authentication is unchecked; it
            // needs no credentials, so they are cleared when it is checked.
            groupDocuwareCredentials.Visible = !chkWindowsAuthentication.Checked;
            if (chkWindowsAuthentication.Checked)
            {
                CurrentConfiguration.DocuwareUserName = string.Empty;
                CurrentConfiguration.DocuwarePassword = string.Empty;
            }
        }

        private void btnRestart_Click(object sender, EventArgs e)
        {
            // The dialog title is this control's Text.
            DialogResult result = MessageBox.Show("Do you really want to restart this Configuration Tool?", Text,
                                                  MessageBoxButtons.YesNo, MessageBoxIcon.Question);
            // The dialog offers only Yes and No, so any answer other than No goes on to restart.
            if (result == DialogResult.No) return;

            // This ends the process and starts a new instance with the same command line.
            Application.Restart();
        }

        /// <summary>
        /// The components container owns the ErrorProvider, so it is disposed here before the base
        /// class disposes the child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds a one-column table with a 45-pixel headline row above the content panel, and
        /// loads the header icon from this class's resources. The checkbox is not bound to the
        /// configuration and starts unchecked, which leaves the credential group visible on each
        /// new instance. The password box hides its text with the system password character.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(SettingsDocuware));
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.panelHeadline = new Panel();
            this.labelHeadlineText = new Label();
            this.picHeaderIcon = new PictureBox();
            this.panelContent = new Panel();
            this.btnRestart = new Button();
            this.chkWindowsAuthentication = new CheckBox();
            this.groupDocuwareCredentials = new GroupBox();
            this.txtPassword = new TextBox();
            this.label4 = new Label();
            this.txtUsername = new TextBox();
            this.label5 = new Label();
            this.txtOrganization = new TextBox();
            this.label3 = new Label();
            this.txtServer = new TextBox();
            this.label1 = new Label();
            this.errorProviderPort = new ErrorProvider(this.components);
            this.label2 = new Label();
            this.tableLayoutPanel1.SuspendLayout();
            this.panelHeadline.SuspendLayout();
            ((ISupportInitialize)(this.picHeaderIcon)).BeginInit();
            this.panelContent.SuspendLayout();
            this.groupDocuwareCredentials.SuspendLayout();
            ((ISupportInitialize)(this.errorProviderPort)).BeginInit();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.BackColor = Color.White;
            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Controls.Add(this.panelHeadline, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.panelContent, 0, 1);
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.Location = new Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 2;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 45F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new Size(425, 401);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // panelHeadline
            // 
            this.panelHeadline.Controls.Add(this.labelHeadlineText);
            this.panelHeadline.Controls.Add(this.picHeaderIcon);
            this.panelHeadline.Dock = DockStyle.Fill;
            this.panelHeadline.Location = new Point(3, 3);
            this.panelHeadline.Name = "panelHeadline";
            this.panelHeadline.Size = new Size(419, 39);
            this.panelHeadline.TabIndex = 0;
            // 
            // labelHeadlineText
            // 
            this.labelHeadlineText.AutoSize = true;
            this.labelHeadlineText.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.labelHeadlineText.Location = new Point(38, 8);
            this.labelHeadlineText.Name = "labelHeadlineText";
            this.labelHeadlineText.Size = new Size(210, 20);
            this.labelHeadlineText.TabIndex = 1;
            this.labelHeadlineText.Text = "Configure Docuware Access";
            // 
            // picHeaderIcon
            // 
            this.picHeaderIcon.Image = ((Image)(resources.GetObject("picHeaderIcon.Image")));
            this.picHeaderIcon.Location = new Point(0, 0);
            this.picHeaderIcon.Name = "picHeaderIcon";
            this.picHeaderIcon.Size = new Size(32, 32);
            this.picHeaderIcon.TabIndex = 0;
            this.picHeaderIcon.TabStop = false;
            // 
            // panelContent
            // 
            this.panelContent.Controls.Add(this.btnRestart);
            this.panelContent.Controls.Add(this.chkWindowsAuthentication);
            this.panelContent.Controls.Add(this.groupDocuwareCredentials);
            this.panelContent.Controls.Add(this.txtOrganization);
            this.panelContent.Controls.Add(this.label3);
            this.panelContent.Controls.Add(this.txtServer);
            this.panelContent.Controls.Add(this.label2);
            this.panelContent.Controls.Add(this.label1);
            this.panelContent.Dock = DockStyle.Fill;
            this.panelContent.Location = new Point(3, 48);
            this.panelContent.Name = "panelContent";
            this.panelContent.Size = new Size(419, 350);
            this.panelContent.TabIndex = 1;
            // 
            // btnRestart
            // 
            this.btnRestart.Location = new Point(10, 259);
            this.btnRestart.Name = "btnRestart";
            this.btnRestart.Size = new Size(133, 23);
            this.btnRestart.TabIndex = 4;
            this.btnRestart.Text = "Restart Configuration";
            this.btnRestart.UseVisualStyleBackColor = true;
            this.btnRestart.Click += new EventHandler(this.btnRestart_Click);
            // 
            // chkWindowsAuthentication
            // 
            this.chkWindowsAuthentication.AutoSize = true;
            this.chkWindowsAuthentication.Location = new Point(10, 120);
            this.chkWindowsAuthentication.Name = "chkWindowsAuthentication";
            this.chkWindowsAuthentication.Size = new Size(163, 17);
            this.chkWindowsAuthentication.TabIndex = 3;
            this.chkWindowsAuthentication.Text = "Use Windows Authentication";
            this.chkWindowsAuthentication.UseVisualStyleBackColor = true;
            this.chkWindowsAuthentication.CheckedChanged += new EventHandler(this.chkWindowsAuthentication_CheckedChanged);
            // 
            // groupDocuwareCredentials
            // 
            this.groupDocuwareCredentials.Controls.Add(this.txtPassword);
            this.groupDocuwareCredentials.Controls.Add(this.label4);
            this.groupDocuwareCredentials.Controls.Add(this.txtUsername);
            this.groupDocuwareCredentials.Controls.Add(this.label5);
            this.groupDocuwareCredentials.Location = new Point(6, 143);
            this.groupDocuwareCredentials.Name = "groupDocuwareCredentials";
            this.groupDocuwareCredentials.Size = new Size(395, 98);
            this.groupDocuwareCredentials.TabIndex = 3;
            this.groupDocuwareCredentials.TabStop = false;
            this.groupDocuwareCredentials.Text = "Docuware Credentials";
            // 
            // txtPassword
            // 
            this.txtPassword.Location = new Point(84, 58);
            this.txtPassword.Name = "txtPassword";
            this.txtPassword.Size = new Size(238, 20);
            this.txtPassword.TabIndex = 1;
            this.txtPassword.UseSystemPasswordChar = true;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new Point(18, 35);
            this.label4.Name = "label4";
            this.label4.Size = new Size(55, 13);
            this.label4.TabIndex = 1;
            this.label4.Text = "Username";
            // 
            // txtUsername
            // 
            this.txtUsername.Location = new Point(84, 32);
            this.txtUsername.Name = "txtUsername";
            this.txtUsername.Size = new Size(238, 20);
            this.txtUsername.TabIndex = 0;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new Point(18, 61);
            this.label5.Name = "label5";
            this.label5.Size = new Size(53, 13);
            this.label5.TabIndex = 1;
            this.label5.Text = "Password";
            // 
            // txtOrganization
            // 
            this.txtOrganization.Location = new Point(69, 83);
            this.txtOrganization.Name = "txtOrganization";
            this.txtOrganization.Size = new Size(259, 20);
            this.txtOrganization.TabIndex = 2;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new Point(3, 86);
            this.label3.Name = "label3";
            this.label3.Size = new Size(66, 13);
            this.label3.TabIndex = 1;
            this.label3.Text = "Organization";
            // 
            // txtServer
            // 
            this.txtServer.Location = new Point(69, 57);
            this.txtServer.Name = "txtServer";
            this.txtServer.Size = new Size(259, 20);
            this.txtServer.TabIndex = 0;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new Point(3, 60);
            this.label1.Name = "label1";
            this.label1.Size = new Size(38, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "Server";
            // 
            // errorProviderPort
            // 
            this.errorProviderPort.ContainerControl = this;
            // 
            // label2
            // 
            this.label2.Location = new Point(3, 19);
            this.label2.Name = "label2";
            this.label2.Size = new Size(357, 35);
            this.label2.TabIndex = 1;
            this.label2.Text = "Please note: This version of MailRobot only works with DocuWare Platform and DocuWare 6.5 or higher.";
            // 
            // SettingsDocuware
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "SettingsDocuware";
            this.Size = new Size(425, 401);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.panelHeadline.ResumeLayout(false);
            this.panelHeadline.PerformLayout();
            ((ISupportInitialize)(this.picHeaderIcon)).EndInit();
            this.panelContent.ResumeLayout(false);
            this.panelContent.PerformLayout();
            this.groupDocuwareCredentials.ResumeLayout(false);
            this.groupDocuwareCredentials.PerformLayout();
            ((ISupportInitialize)(this.errorProviderPort)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
