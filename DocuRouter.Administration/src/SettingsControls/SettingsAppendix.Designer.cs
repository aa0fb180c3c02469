namespace DocuRouter.Administration.SettingsControls
{
    partial class SettingsAppendix
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SettingsAppendix));
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.panelHeadline = new System.Windows.Forms.Panel();
            this.labelHeadlineText = new System.Windows.Forms.Label();
            this.picHeaderIcon = new System.Windows.Forms.PictureBox();
            this.panelContent = new System.Windows.Forms.Panel();
            this.groupAppendixFileCabinet = new System.Windows.Forms.GroupBox();
            this.groupAppendixFilesSystem = new System.Windows.Forms.GroupBox();
            this.btnRemoveAll = new System.Windows.Forms.Button();
            this.btnRemoveFiles = new System.Windows.Forms.Button();
            this.btnAddFiles = new System.Windows.Forms.Button();
            this.listSelectedFiles = new System.Windows.Forms.ListBox();
            this.radioAppendixFileCabinet = new System.Windows.Forms.RadioButton();
            this.radioAppendixFileSystem = new System.Windows.Forms.RadioButton();
            this.openFileDialog = new System.Windows.Forms.OpenFileDialog();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.tableLayoutPanel1.SuspendLayout();
            this.panelHeadline.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderIcon)).BeginInit();
            this.panelContent.SuspendLayout();
            this.groupAppendixFilesSystem.SuspendLayout();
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
            this.labelHeadlineText.Size = new System.Drawing.Size(243, 20);
            this.labelHeadlineText.TabIndex = 1;
            this.labelHeadlineText.Text = "Configure additional attachments";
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
            this.panelContent.Controls.Add(this.groupAppendixFileCabinet);
            this.panelContent.Controls.Add(this.groupAppendixFilesSystem);
            this.panelContent.Controls.Add(this.radioAppendixFileCabinet);
            this.panelContent.Controls.Add(this.radioAppendixFileSystem);
            this.panelContent.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelContent.Location = new System.Drawing.Point(3, 48);
            this.panelContent.Name = "panelContent";
            this.panelContent.Size = new System.Drawing.Size(419, 350);
            this.panelContent.TabIndex = 1;
            // 
            // groupAppendixFileCabinet
            // 
            this.groupAppendixFileCabinet.Location = new System.Drawing.Point(117, 42);
            this.groupAppendixFileCabinet.Name = "groupAppendixFileCabinet";
            this.groupAppendixFileCabinet.Size = new System.Drawing.Size(267, 217);
            this.groupAppendixFileCabinet.TabIndex = 5;
            this.groupAppendixFileCabinet.TabStop = false;
            this.groupAppendixFileCabinet.Text = "Configure File Cabinet Search for attachments";
            this.groupAppendixFileCabinet.Visible = false;
            // 
            // groupAppendixFilesSystem
            // 
            this.groupAppendixFilesSystem.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.groupAppendixFilesSystem.Controls.Add(this.btnRemoveAll);
            this.groupAppendixFilesSystem.Controls.Add(this.btnRemoveFiles);
            this.groupAppendixFilesSystem.Controls.Add(this.btnAddFiles);
            this.groupAppendixFilesSystem.Controls.Add(this.listSelectedFiles);
            this.groupAppendixFilesSystem.Location = new System.Drawing.Point(3, 60);
            this.groupAppendixFilesSystem.Name = "groupAppendixFilesSystem";
            this.groupAppendixFilesSystem.Size = new System.Drawing.Size(413, 287);
            this.groupAppendixFilesSystem.TabIndex = 4;
            this.groupAppendixFilesSystem.TabStop = false;
            this.groupAppendixFilesSystem.Text = "Choose files to attach";
            this.groupAppendixFilesSystem.Visible = false;
            // 
            // btnRemoveAll
            // 
            this.btnRemoveAll.Image = global::DocuRouter.Administration.Properties.Resources.table_delete;
            this.btnRemoveAll.Location = new System.Drawing.Point(78, 19);
            this.btnRemoveAll.Name = "btnRemoveAll";
            this.btnRemoveAll.Size = new System.Drawing.Size(30, 23);
            this.btnRemoveAll.TabIndex = 2;
            this.toolTip.SetToolTip(this.btnRemoveAll, "Remove all files");
            this.btnRemoveAll.UseVisualStyleBackColor = true;
            this.btnRemoveAll.Click += new System.EventHandler(this.btnRemoveAll_Click);
            // 
            // btnRemoveFiles
            // 
            this.btnRemoveFiles.Image = global::DocuRouter.Administration.Properties.Resources.delete;
            this.btnRemoveFiles.Location = new System.Drawing.Point(42, 19);
            this.btnRemoveFiles.Name = "btnRemoveFiles";
            this.btnRemoveFiles.Size = new System.Drawing.Size(30, 23);
            this.btnRemoveFiles.TabIndex = 1;
            this.toolTip.SetToolTip(this.btnRemoveFiles, "Remove selected files");
            this.btnRemoveFiles.UseVisualStyleBackColor = true;
            this.btnRemoveFiles.Click += new System.EventHandler(this.btnRemoveFiles_Click);
            // 
            // btnAddFiles
            // 
            this.btnAddFiles.Image = global::DocuRouter.Administration.Properties.Resources.add;
            this.btnAddFiles.Location = new System.Drawing.Point(6, 19);
            this.btnAddFiles.Name = "btnAddFiles";
            this.btnAddFiles.Size = new System.Drawing.Size(30, 23);
            this.btnAddFiles.TabIndex = 0;
            this.toolTip.SetToolTip(this.btnAddFiles, "Add files");
            this.btnAddFiles.UseVisualStyleBackColor = true;
            this.btnAddFiles.Click += new System.EventHandler(this.btnAddFiles_Click);
            // 
            // listSelectedFiles
            // 
            this.listSelectedFiles.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.listSelectedFiles.FormattingEnabled = true;
            this.listSelectedFiles.Location = new System.Drawing.Point(6, 43);
            this.listSelectedFiles.Name = "listSelectedFiles";
            this.listSelectedFiles.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            this.listSelectedFiles.Size = new System.Drawing.Size(401, 238);
            this.listSelectedFiles.TabIndex = 0;
            // 
            // radioAppendixFileCabinet
            // 
            this.radioAppendixFileCabinet.AutoSize = true;
            this.radioAppendixFileCabinet.Location = new System.Drawing.Point(172, 19);
            this.radioAppendixFileCabinet.Name = "radioAppendixFileCabinet";
            this.radioAppendixFileCabinet.Size = new System.Drawing.Size(161, 17);
            this.radioAppendixFileCabinet.TabIndex = 1;
            this.radioAppendixFileCabinet.TabStop = true;
            this.radioAppendixFileCabinet.Text = "Attachments from file cabinet";
            this.radioAppendixFileCabinet.UseVisualStyleBackColor = true;
            // 
            // radioAppendixFileSystem
            // 
            this.radioAppendixFileSystem.AutoSize = true;
            this.radioAppendixFileSystem.Location = new System.Drawing.Point(3, 19);
            this.radioAppendixFileSystem.Name = "radioAppendixFileSystem";
            this.radioAppendixFileSystem.Size = new System.Drawing.Size(158, 17);
            this.radioAppendixFileSystem.TabIndex = 0;
            this.radioAppendixFileSystem.TabStop = true;
            this.radioAppendixFileSystem.Text = "Attachments from file system";
            this.radioAppendixFileSystem.UseVisualStyleBackColor = true;
            this.radioAppendixFileSystem.CheckedChanged += new System.EventHandler(this.radioAppendixSource_CheckedChanged);
            // 
            // openFileDialog
            // 
            this.openFileDialog.DefaultExt = "*.pdf";
            this.openFileDialog.Filter = "PDF files (*.pdf)|*.pdf|All files (*.*)|*.*";
            this.openFileDialog.Multiselect = true;
            this.openFileDialog.SupportMultiDottedExtensions = true;
            this.openFileDialog.Title = "Select attachments";
            // 
            // SettingsAppendix
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "SettingsAppendix";
            this.Size = new System.Drawing.Size(425, 401);
            this.Load += new System.EventHandler(this.SettingsAppendix_Load);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.panelHeadline.ResumeLayout(false);
            this.panelHeadline.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderIcon)).EndInit();
            this.panelContent.ResumeLayout(false);
            this.panelContent.PerformLayout();
            this.groupAppendixFilesSystem.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Panel panelHeadline;
        private System.Windows.Forms.Label labelHeadlineText;
        private System.Windows.Forms.PictureBox picHeaderIcon;
        private System.Windows.Forms.Panel panelContent;
        private System.Windows.Forms.GroupBox groupAppendixFilesSystem;
        private System.Windows.Forms.Button btnRemoveFiles;
        private System.Windows.Forms.Button btnAddFiles;
        private System.Windows.Forms.ListBox listSelectedFiles;
        private System.Windows.Forms.RadioButton radioAppendixFileCabinet;
        private System.Windows.Forms.RadioButton radioAppendixFileSystem;
        private System.Windows.Forms.OpenFileDialog openFileDialog;
        private System.Windows.Forms.Button btnRemoveAll;
        private System.Windows.Forms.ToolTip toolTip;
        private System.Windows.Forms.GroupBox groupAppendixFileCabinet;
    }
}
