namespace DocuRouter.Administration.SettingsControls
{
    partial class SettingsConfigurations
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SettingsConfigurations));
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.panelHeadline = new System.Windows.Forms.Panel();
            this.labelHeadlineText = new System.Windows.Forms.Label();
            this.panelContent = new System.Windows.Forms.Panel();
            this.groupConfigurations = new System.Windows.Forms.GroupBox();
            this.listConfigurations = new System.Windows.Forms.ListView();
            this.name = new System.Windows.Forms.ColumnHeader();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.picHeaderIcon = new System.Windows.Forms.PictureBox();
            this.btnRenameConfiguration = new System.Windows.Forms.Button();
            this.btnRemoveConfiguration = new System.Windows.Forms.Button();
            this.btnAddConfiguration = new System.Windows.Forms.Button();
            this.tableLayoutPanel1.SuspendLayout();
            this.panelHeadline.SuspendLayout();
            this.panelContent.SuspendLayout();
            this.groupConfigurations.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderIcon)).BeginInit();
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
            this.labelHeadlineText.Size = new System.Drawing.Size(167, 20);
            this.labelHeadlineText.TabIndex = 1;
            this.labelHeadlineText.Text = "Configuration Settings";
            // 
            // panelContent
            // 
            this.panelContent.Controls.Add(this.groupConfigurations);
            this.panelContent.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelContent.Location = new System.Drawing.Point(3, 48);
            this.panelContent.Name = "panelContent";
            this.panelContent.Size = new System.Drawing.Size(419, 350);
            this.panelContent.TabIndex = 1;
            // 
            // groupConfigurations
            // 
            this.groupConfigurations.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupConfigurations.Controls.Add(this.listConfigurations);
            this.groupConfigurations.Controls.Add(this.btnRenameConfiguration);
            this.groupConfigurations.Controls.Add(this.btnRemoveConfiguration);
            this.groupConfigurations.Controls.Add(this.btnAddConfiguration);
            this.groupConfigurations.Location = new System.Drawing.Point(3, 19);
            this.groupConfigurations.Name = "groupConfigurations";
            this.groupConfigurations.Size = new System.Drawing.Size(413, 328);
            this.groupConfigurations.TabIndex = 0;
            this.groupConfigurations.TabStop = false;
            this.groupConfigurations.Text = "Configurations";
            // 
            // listConfigurations
            // 
            this.listConfigurations.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.listConfigurations.CheckBoxes = true;
            this.listConfigurations.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.name});
            this.listConfigurations.FullRowSelect = true;
            this.listConfigurations.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.listConfigurations.LabelEdit = true;
            this.listConfigurations.Location = new System.Drawing.Point(6, 50);
            this.listConfigurations.Name = "listConfigurations";
            this.listConfigurations.ShowGroups = false;
            this.listConfigurations.Size = new System.Drawing.Size(401, 272);
            this.listConfigurations.TabIndex = 3;
            this.listConfigurations.UseCompatibleStateImageBehavior = false;
            this.listConfigurations.View = System.Windows.Forms.View.Details;
            this.listConfigurations.AfterLabelEdit += new System.Windows.Forms.LabelEditEventHandler(this.listConfigurations_AfterLabelEdit);
            // 
            // name
            // 
            this.name.Width = 296;
            // 
            // picHeaderIcon
            // 
            this.picHeaderIcon.Image = ((System.Drawing.Image)(resources.GetObject("picHeaderIcon.Image")));
            this.picHeaderIcon.Location = new System.Drawing.Point(0, 0);
            this.picHeaderIcon.Name = "picHeaderIcon";
            this.picHeaderIcon.Size = new System.Drawing.Size(32, 32);
            this.picHeaderIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.picHeaderIcon.TabIndex = 0;
            this.picHeaderIcon.TabStop = false;
            // 
            // btnRenameConfiguration
            // 
            this.btnRenameConfiguration.Image = global::DocuRouter.Administration.Properties.Resources.brick_edit;
            this.btnRenameConfiguration.Location = new System.Drawing.Point(78, 19);
            this.btnRenameConfiguration.Name = "btnRenameConfiguration";
            this.btnRenameConfiguration.Size = new System.Drawing.Size(30, 25);
            this.btnRenameConfiguration.TabIndex = 2;
            this.toolTip.SetToolTip(this.btnRenameConfiguration, "Edit selected configuration");
            this.btnRenameConfiguration.UseVisualStyleBackColor = true;
            this.btnRenameConfiguration.Click += new System.EventHandler(this.btnRenameConfiguration_Click);
            // 
            // btnRemoveConfiguration
            // 
            this.btnRemoveConfiguration.Image = global::DocuRouter.Administration.Properties.Resources.brick_delete;
            this.btnRemoveConfiguration.Location = new System.Drawing.Point(42, 19);
            this.btnRemoveConfiguration.Name = "btnRemoveConfiguration";
            this.btnRemoveConfiguration.Size = new System.Drawing.Size(30, 25);
            this.btnRemoveConfiguration.TabIndex = 1;
            this.toolTip.SetToolTip(this.btnRemoveConfiguration, "Delete selected configuration");
            this.btnRemoveConfiguration.UseVisualStyleBackColor = true;
            this.btnRemoveConfiguration.Click += new System.EventHandler(this.btnRemoveConfiguration_Click);
            // 
            // btnAddConfiguration
            // 
            this.btnAddConfiguration.Image = global::DocuRouter.Administration.Properties.Resources.brick_add;
            this.btnAddConfiguration.Location = new System.Drawing.Point(6, 19);
            this.btnAddConfiguration.Name = "btnAddConfiguration";
            this.btnAddConfiguration.Size = new System.Drawing.Size(30, 25);
            this.btnAddConfiguration.TabIndex = 0;
            this.toolTip.SetToolTip(this.btnAddConfiguration, "Add new configuration");
            this.btnAddConfiguration.UseVisualStyleBackColor = true;
            this.btnAddConfiguration.Click += new System.EventHandler(this.btnAddConfiguration_Click);
            // 
            // SettingsConfigurations
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "SettingsConfigurations";
            this.Size = new System.Drawing.Size(425, 401);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.panelHeadline.ResumeLayout(false);
            this.panelHeadline.PerformLayout();
            this.panelContent.ResumeLayout(false);
            this.groupConfigurations.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderIcon)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Panel panelHeadline;
        private System.Windows.Forms.Label labelHeadlineText;
        private System.Windows.Forms.PictureBox picHeaderIcon;
        private System.Windows.Forms.Panel panelContent;
        private System.Windows.Forms.GroupBox groupConfigurations;
        private System.Windows.Forms.Button btnRenameConfiguration;
        private System.Windows.Forms.Button btnRemoveConfiguration;
        private System.Windows.Forms.Button btnAddConfiguration;
        private System.Windows.Forms.ListView listConfigurations;
        private System.Windows.Forms.ColumnHeader name;
        private System.Windows.Forms.ToolTip toolTip;
    }
}
