namespace DocuRouter.Administration.SettingsControls
{
    partial class SettingsPdfConversion
    {
        /// <summary> 
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SettingsPdfConversion));
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.panelHeadline = new System.Windows.Forms.Panel();
            this.labelHeadlineText = new System.Windows.Forms.Label();
            this.picHeaderIcon = new System.Windows.Forms.PictureBox();
            this.panelContent = new System.Windows.Forms.Panel();
            this.checkExportAppendixWithAnnotations = new System.Windows.Forms.CheckBox();
            this.checkExportWithAnnotations = new System.Windows.Forms.CheckBox();
            this.checkSendAttachmentAsOriginal = new System.Windows.Forms.CheckBox();
            this.checkSendAsOriginal = new System.Windows.Forms.CheckBox();
            this.comboFileIncrementation = new System.Windows.Forms.ComboBox();
            this.helpIncrementation = new System.Windows.Forms.PictureBox();
            this.comboUnconvertibleOption = new System.Windows.Forms.ComboBox();
            this.groupUnconvertibleOptions = new System.Windows.Forms.GroupBox();
            this.helpStoreLocation = new System.Windows.Forms.PictureBox();
            this.btnShowPathEditor = new System.Windows.Forms.Button();
            this.txtStoreLocation = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.chkAttachIgnoredFiles = new System.Windows.Forms.CheckBox();
            this.chkCreatePdfAFiles = new System.Windows.Forms.CheckBox();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.checkMergeAttachments = new System.Windows.Forms.CheckBox();
            this.tableLayoutPanel1.SuspendLayout();
            this.panelHeadline.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderIcon)).BeginInit();
            this.panelContent.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.helpIncrementation)).BeginInit();
            this.groupUnconvertibleOptions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.helpStoreLocation)).BeginInit();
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
            this.labelHeadlineText.Size = new System.Drawing.Size(194, 20);
            this.labelHeadlineText.TabIndex = 1;
            this.labelHeadlineText.Text = "Configure the PDF Output";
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
            this.panelContent.Controls.Add(this.checkMergeAttachments);
            this.panelContent.Controls.Add(this.checkExportAppendixWithAnnotations);
            this.panelContent.Controls.Add(this.checkExportWithAnnotations);
            this.panelContent.Controls.Add(this.checkSendAttachmentAsOriginal);
            this.panelContent.Controls.Add(this.checkSendAsOriginal);
            this.panelContent.Controls.Add(this.comboFileIncrementation);
            this.panelContent.Controls.Add(this.helpIncrementation);
            this.panelContent.Controls.Add(this.comboUnconvertibleOption);
            this.panelContent.Controls.Add(this.groupUnconvertibleOptions);
            this.panelContent.Controls.Add(this.label3);
            this.panelContent.Controls.Add(this.label2);
            this.panelContent.Controls.Add(this.chkAttachIgnoredFiles);
            this.panelContent.Controls.Add(this.chkCreatePdfAFiles);
            this.panelContent.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelContent.Location = new System.Drawing.Point(3, 48);
            this.panelContent.Name = "panelContent";
            this.panelContent.Size = new System.Drawing.Size(419, 350);
            this.panelContent.TabIndex = 1;
            // 
            // checkExportAppendixWithAnnotations
            // 
            this.checkExportAppendixWithAnnotations.AutoSize = true;
            this.checkExportAppendixWithAnnotations.Location = new System.Drawing.Point(6, 78);
            this.checkExportAppendixWithAnnotations.Name = "checkExportAppendixWithAnnotations";
            this.checkExportAppendixWithAnnotations.Size = new System.Drawing.Size(242, 17);
            this.checkExportAppendixWithAnnotations.TabIndex = 6;
            this.checkExportAppendixWithAnnotations.Text = "Add DocuWare Annotations to Appendix-PDF";
            this.checkExportAppendixWithAnnotations.UseVisualStyleBackColor = true;
            // 
            // checkExportWithAnnotations
            // 
            this.checkExportWithAnnotations.AutoSize = true;
            this.checkExportWithAnnotations.Location = new System.Drawing.Point(6, 55);
            this.checkExportWithAnnotations.Name = "checkExportWithAnnotations";
            this.checkExportWithAnnotations.Size = new System.Drawing.Size(195, 17);
            this.checkExportWithAnnotations.TabIndex = 6;
            this.checkExportWithAnnotations.Text = "Add DocuWare Annotations to PDF";
            this.checkExportWithAnnotations.UseVisualStyleBackColor = true;
            // 
            // checkSendAttachmentAsOriginal
            // 
            this.checkSendAttachmentAsOriginal.AutoSize = true;
            this.checkSendAttachmentAsOriginal.Location = new System.Drawing.Point(6, 124);
            this.checkSendAttachmentAsOriginal.Name = "checkSendAttachmentAsOriginal";
            this.checkSendAttachmentAsOriginal.Size = new System.Drawing.Size(177, 17);
            this.checkSendAttachmentAsOriginal.TabIndex = 5;
            this.checkSendAttachmentAsOriginal.Text = "Send Appendix in original format";
            this.checkSendAttachmentAsOriginal.UseVisualStyleBackColor = true;
            this.checkSendAttachmentAsOriginal.CheckedChanged += new System.EventHandler(this.checkSendAsOriginal_CheckedChanged);
            // 
            // checkSendAsOriginal
            // 
            this.checkSendAsOriginal.AutoSize = true;
            this.checkSendAsOriginal.Location = new System.Drawing.Point(6, 101);
            this.checkSendAsOriginal.Name = "checkSendAsOriginal";
            this.checkSendAsOriginal.Size = new System.Drawing.Size(185, 17);
            this.checkSendAsOriginal.TabIndex = 5;
            this.checkSendAsOriginal.Text = "Send documents in original format";
            this.checkSendAsOriginal.UseVisualStyleBackColor = true;
            this.checkSendAsOriginal.CheckedChanged += new System.EventHandler(this.checkSendAsOriginal_CheckedChanged);
            // 
            // comboFileIncrementation
            // 
            this.comboFileIncrementation.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.comboFileIncrementation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboFileIncrementation.FormattingEnabled = true;
            this.comboFileIncrementation.Location = new System.Drawing.Point(88, 16);
            this.comboFileIncrementation.Name = "comboFileIncrementation";
            this.comboFileIncrementation.Size = new System.Drawing.Size(248, 21);
            this.comboFileIncrementation.TabIndex = 2;
            // 
            // helpIncrementation
            // 
            this.helpIncrementation.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.helpIncrementation.Image = global::DocuRouter.Administration.Properties.Resources.help;
            this.helpIncrementation.Location = new System.Drawing.Point(384, 19);
            this.helpIncrementation.Name = "helpIncrementation";
            this.helpIncrementation.Size = new System.Drawing.Size(16, 16);
            this.helpIncrementation.TabIndex = 4;
            this.helpIncrementation.TabStop = false;
            this.toolTip.SetToolTip(this.helpIncrementation, "Increment by ignoring file extension:\r\nInvoice.pdf\r\nInvoice_1.pdf\r\nInvoice.docx\r" +
        "\nInvoice_1.docx\r\n\r\nIncrementation by whole filename:\r\nInvoice.pdf\r\nInvoice_1.pdf" +
        "\r\nInvoice_2.docx\r\nInvoice_3.docx ");
            // 
            // comboUnconvertibleOption
            // 
            this.comboUnconvertibleOption.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.comboUnconvertibleOption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboUnconvertibleOption.FormattingEnabled = true;
            this.comboUnconvertibleOption.Location = new System.Drawing.Point(112, 267);
            this.comboUnconvertibleOption.Name = "comboUnconvertibleOption";
            this.comboUnconvertibleOption.Size = new System.Drawing.Size(248, 21);
            this.comboUnconvertibleOption.TabIndex = 1;
            this.comboUnconvertibleOption.SelectedValueChanged += new System.EventHandler(this.comboUnconvertibleOption_SelectedValueChanged);
            // 
            // groupUnconvertibleOptions
            // 
            this.groupUnconvertibleOptions.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupUnconvertibleOptions.Controls.Add(this.helpStoreLocation);
            this.groupUnconvertibleOptions.Controls.Add(this.btnShowPathEditor);
            this.groupUnconvertibleOptions.Controls.Add(this.txtStoreLocation);
            this.groupUnconvertibleOptions.Controls.Add(this.label1);
            this.groupUnconvertibleOptions.Location = new System.Drawing.Point(3, 162);
            this.groupUnconvertibleOptions.Name = "groupUnconvertibleOptions";
            this.groupUnconvertibleOptions.Size = new System.Drawing.Size(410, 67);
            this.groupUnconvertibleOptions.TabIndex = 3;
            this.groupUnconvertibleOptions.TabStop = false;
            this.groupUnconvertibleOptions.Text = "Unconvertible file handling";
            this.groupUnconvertibleOptions.Visible = false;
            // 
            // helpStoreLocation
            // 
            this.helpStoreLocation.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.helpStoreLocation.Image = global::DocuRouter.Administration.Properties.Resources.help;
            this.helpStoreLocation.Location = new System.Drawing.Point(381, 25);
            this.helpStoreLocation.Name = "helpStoreLocation";
            this.helpStoreLocation.Size = new System.Drawing.Size(16, 16);
            this.helpStoreLocation.TabIndex = 4;
            this.helpStoreLocation.TabStop = false;
            this.toolTip.SetToolTip(this.helpStoreLocation, resources.GetString("helpStoreLocation.ToolTip"));
            // 
            // btnShowPathEditor
            // 
            this.btnShowPathEditor.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnShowPathEditor.Image = global::DocuRouter.Administration.Properties.Resources.folder_edit;
            this.btnShowPathEditor.Location = new System.Drawing.Point(341, 23);
            this.btnShowPathEditor.Name = "btnShowPathEditor";
            this.btnShowPathEditor.Size = new System.Drawing.Size(29, 22);
            this.btnShowPathEditor.TabIndex = 1;
            this.btnShowPathEditor.UseVisualStyleBackColor = true;
            this.btnShowPathEditor.Click += new System.EventHandler(this.btnShowPathEditor_Click);
            // 
            // txtStoreLocation
            // 
            this.txtStoreLocation.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtStoreLocation.Location = new System.Drawing.Point(85, 25);
            this.txtStoreLocation.Name = "txtStoreLocation";
            this.txtStoreLocation.Size = new System.Drawing.Size(248, 20);
            this.txtStoreLocation.TabIndex = 0;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(6, 28);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(72, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "Store location";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(3, 19);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(77, 13);
            this.label3.TabIndex = 1;
            this.label3.Text = "Incrementation";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(12, 270);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(94, 13);
            this.label2.TabIndex = 1;
            this.label2.Text = "Unconvertible files";
            // 
            // chkAttachIgnoredFiles
            // 
            this.chkAttachIgnoredFiles.AutoSize = true;
            this.chkAttachIgnoredFiles.Location = new System.Drawing.Point(12, 294);
            this.chkAttachIgnoredFiles.Name = "chkAttachIgnoredFiles";
            this.chkAttachIgnoredFiles.Size = new System.Drawing.Size(160, 17);
            this.chkAttachIgnoredFiles.TabIndex = 2;
            this.chkAttachIgnoredFiles.Text = "Attach ignored files to emails";
            this.chkAttachIgnoredFiles.UseVisualStyleBackColor = true;
            this.chkAttachIgnoredFiles.CheckedChanged += new System.EventHandler(this.chkAttachIgnoredFiles_CheckedChanged);
            // 
            // chkCreatePdfAFiles
            // 
            this.chkCreatePdfAFiles.AutoSize = true;
            this.chkCreatePdfAFiles.Location = new System.Drawing.Point(12, 244);
            this.chkCreatePdfAFiles.Name = "chkCreatePdfAFiles";
            this.chkCreatePdfAFiles.Size = new System.Drawing.Size(157, 17);
            this.chkCreatePdfAFiles.TabIndex = 0;
            this.chkCreatePdfAFiles.Text = "Create files in PDF/A format";
            this.chkCreatePdfAFiles.UseVisualStyleBackColor = true;
            this.chkCreatePdfAFiles.CheckedChanged += new System.EventHandler(this.Control_Changed);
            // 
            // checkMergeAttachments
            // 
            this.checkMergeAttachments.AutoSize = true;
            this.checkMergeAttachments.Location = new System.Drawing.Point(6, 147);
            this.checkMergeAttachments.Name = "checkMergeAttachments";
            this.checkMergeAttachments.Size = new System.Drawing.Size(118, 17);
            this.checkMergeAttachments.TabIndex = 7;
            this.checkMergeAttachments.Text = "Merge Attachments";
            this.checkMergeAttachments.UseVisualStyleBackColor = true;
            this.checkMergeAttachments.CheckedChanged += new System.EventHandler(this.checkMergeAttachments_CheckedChanged);
            // 
            // SettingsPdfConversion
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "SettingsPdfConversion";
            this.Size = new System.Drawing.Size(425, 401);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.panelHeadline.ResumeLayout(false);
            this.panelHeadline.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderIcon)).EndInit();
            this.panelContent.ResumeLayout(false);
            this.panelContent.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.helpIncrementation)).EndInit();
            this.groupUnconvertibleOptions.ResumeLayout(false);
            this.groupUnconvertibleOptions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.helpStoreLocation)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Panel panelHeadline;
        private System.Windows.Forms.Label labelHeadlineText;
        private System.Windows.Forms.PictureBox picHeaderIcon;
        private System.Windows.Forms.Panel panelContent;
        private System.Windows.Forms.CheckBox chkCreatePdfAFiles;
        private System.Windows.Forms.TextBox txtStoreLocation;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox comboUnconvertibleOption;
        private System.Windows.Forms.GroupBox groupUnconvertibleOptions;
        private System.Windows.Forms.Button btnShowPathEditor;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.PictureBox helpStoreLocation;
        private System.Windows.Forms.ComboBox comboFileIncrementation;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.CheckBox chkAttachIgnoredFiles;
        private System.Windows.Forms.PictureBox helpIncrementation;
        private System.Windows.Forms.ToolTip toolTip;
        private System.Windows.Forms.CheckBox checkSendAttachmentAsOriginal;
        private System.Windows.Forms.CheckBox checkSendAsOriginal;
        private System.Windows.Forms.CheckBox checkExportWithAnnotations;
        private System.Windows.Forms.CheckBox checkExportAppendixWithAnnotations;
        private System.Windows.Forms.CheckBox checkMergeAttachments;
    }
}
