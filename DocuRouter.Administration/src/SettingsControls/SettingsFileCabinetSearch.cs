/*
 * Settings page where the user picks a search dialog and its search criteria, which are then
 * stored in the configuration. On Load, the page hands the proxy and the stored criteria to a
 * single DocuwareSearch control, docks it into a panel and marks the page dirty on any value
 * change. SaveSettings writes the criteria, the dialog's file cabinet GUID and the dialog GUID
 * back, persists the configuration and clears IsDirty. CurrentConfiguration and DocuwareProxy must
 * be set before the control loads, because the Load handler reads both.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

using Telmevio.Docuware;
using Telmevio.Docuware.PlatformServices;
using Telmevio.DocuRouter.Common;

using DocuRouter.Administration.UserControls;

namespace DocuRouter.Administration.SettingsControls
{
    public class SettingsFileCabinetSearch: SettingsControlBase, ISettingsControl 
    {
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Panel panelHeadline;
        private System.Windows.Forms.Label labelHeadlineText;
        private System.Windows.Forms.PictureBox picHeaderIcon;
        private System.Windows.Forms.Panel panelContent;
        private System.Windows.Forms.Panel panelDocuwareSearch;
        /// <summary>
        /// One search control is created with the page and reused by both Load and SaveSettings.
        /// </summary>
        private DocuwareSearch dws = new DocuwareSearch();
        private System.ComponentModel.IContainer components = null;

        public SettingsFileCabinetSearch()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Returns the control's Name, which InitializeComponent sets to
        /// "SettingsFileCabinetSearch" unless a caller changes it.
        /// </summary>
        public string DisplayName
        {
            get
            {
                return Name;
            }
        }

        public bool IsDirty 
        {
            get;
            private set;
        }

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
        /// Does no reading of its own; the criteria are loaded in the Load handler.
        /// </summary>
        public override void LoadSettings()
        {
            base.LoadSettings();
        }

        public override void SaveSettings()
        {
            base.SaveSettings();
            CurrentConfiguration.SetSearchCriteria(dws.MetadataCollection, dws.SearchModeOperator);
            CurrentConfiguration.DocuwareFileCabinet = dws.SelectedDialog.AssociatedFileCabinetGuid;
            CurrentConfiguration.DocuwareSearchDialog = dws.SelectedDialog.Guid;
            CurrentConfiguration.SaveConfiguration();
            // Cleared only after SaveConfiguration returns, so a failed save leaves the page
            // marked dirty.
            IsDirty = false;
        }


        private void SettingsFileCabinetSearch_Load(object sender, EventArgs e)
        {
            dws.DocuwareProxy = DocuwareProxy;
            SearchMode mode;
            // GetSearchCriteria returns the criteria and, through the out parameter, the operator
            // that joins them.
            dws.MetadataCollection = CurrentConfiguration.GetSearchCriteria(out mode);
            dws.SearchModeOperator = mode;
            dws.IsSearchMode = true;
            // Any edit in the search control flags the page as dirty until the next save.
            dws.ValueChanged += (o, args) => IsDirty = true;
            panelDocuwareSearch.Controls.Add(dws);
            dws.Dock = DockStyle.Fill;
            dws.Visible = true;

            // The stored dialog is selected only after the proxy and criteria are in place.
            dws.SelectedDialogGuid = CurrentConfiguration.DocuwareSearchDialog;

        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Of the five row styles, only the first two rows are used: a 45-pixel header and the
        /// content below it.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SettingsFileCabinetSearch));
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.panelHeadline = new System.Windows.Forms.Panel();
            this.labelHeadlineText = new System.Windows.Forms.Label();
            this.picHeaderIcon = new System.Windows.Forms.PictureBox();
            this.panelContent = new System.Windows.Forms.Panel();
            this.panelDocuwareSearch = new System.Windows.Forms.Panel();
            this.tableLayoutPanel1.SuspendLayout();
            this.panelHeadline.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderIcon)).BeginInit();
            this.panelContent.SuspendLayout();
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
            this.labelHeadlineText.Size = new System.Drawing.Size(247, 20);
            this.labelHeadlineText.TabIndex = 1;
            this.labelHeadlineText.Text = "File Cabinet Search Configuration";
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
            this.panelContent.Controls.Add(this.panelDocuwareSearch);
            this.panelContent.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelContent.Location = new System.Drawing.Point(3, 48);
            this.panelContent.Name = "panelContent";
            this.panelContent.Size = new System.Drawing.Size(419, 350);
            this.panelContent.TabIndex = 1;
            // 
            // panelDocuwareSearch
            // 
            this.panelDocuwareSearch.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panelDocuwareSearch.Location = new System.Drawing.Point(6, 3);
            this.panelDocuwareSearch.Name = "panelDocuwareSearch";
            this.panelDocuwareSearch.Size = new System.Drawing.Size(410, 344);
            this.panelDocuwareSearch.TabIndex = 3;
            // 
            // SettingsFileCabinetSearch
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "SettingsFileCabinetSearch";
            this.Size = new System.Drawing.Size(425, 401);
            this.Load += new System.EventHandler(this.SettingsFileCabinetSearch_Load);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.panelHeadline.ResumeLayout(false);
            this.panelHeadline.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderIcon)).EndInit();
            this.panelContent.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }
}
