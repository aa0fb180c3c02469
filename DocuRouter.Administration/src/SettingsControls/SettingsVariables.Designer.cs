using Telmevio.Controls.Telmevio.Controls;

namespace DocuRouter.Administration.SettingsControls
{
    partial class SettingsVariables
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SettingsVariables));
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.panelHeadline = new System.Windows.Forms.Panel();
            this.labelHeadlineText = new System.Windows.Forms.Label();
            this.picHeaderIcon = new System.Windows.Forms.PictureBox();
            this.panelContent = new System.Windows.Forms.Panel();
            this.btnAddNewVariable = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.gridVariables = new Telmevio.Controls.Telmevio.Controls.PropertyGridEx();
            this.txtNewVariableName = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.contextGridVariables = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmiDeleteVariable = new System.Windows.Forms.ToolStripMenuItem();
            this.tableLayoutPanel1.SuspendLayout();
            this.panelHeadline.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderIcon)).BeginInit();
            this.panelContent.SuspendLayout();
            this.panel1.SuspendLayout();
            this.contextGridVariables.SuspendLayout();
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
            this.tableLayoutPanel1.Size = new System.Drawing.Size(642, 601);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // panelHeadline
            // 
            this.panelHeadline.Controls.Add(this.labelHeadlineText);
            this.panelHeadline.Controls.Add(this.picHeaderIcon);
            this.panelHeadline.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelHeadline.Location = new System.Drawing.Point(3, 3);
            this.panelHeadline.Name = "panelHeadline";
            this.panelHeadline.Size = new System.Drawing.Size(636, 39);
            this.panelHeadline.TabIndex = 0;
            // 
            // labelHeadlineText
            // 
            this.labelHeadlineText.AutoSize = true;
            this.labelHeadlineText.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelHeadlineText.Location = new System.Drawing.Point(38, 8);
            this.labelHeadlineText.Name = "labelHeadlineText";
            this.labelHeadlineText.Size = new System.Drawing.Size(174, 20);
            this.labelHeadlineText.TabIndex = 1;
            this.labelHeadlineText.Text = "Variables Configuration";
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
            this.panelContent.Controls.Add(this.btnAddNewVariable);
            this.panelContent.Controls.Add(this.panel1);
            this.panelContent.Controls.Add(this.txtNewVariableName);
            this.panelContent.Controls.Add(this.label1);
            this.panelContent.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelContent.Location = new System.Drawing.Point(3, 48);
            this.panelContent.Name = "panelContent";
            this.panelContent.Size = new System.Drawing.Size(636, 550);
            this.panelContent.TabIndex = 1;
            // 
            // btnAddNewVariable
            // 
            this.btnAddNewVariable.Image = global::DocuRouter.Administration.Properties.Resources.add;
            this.btnAddNewVariable.Location = new System.Drawing.Point(336, 14);
            this.btnAddNewVariable.Name = "btnAddNewVariable";
            this.btnAddNewVariable.Size = new System.Drawing.Size(26, 23);
            this.btnAddNewVariable.TabIndex = 1;
            this.btnAddNewVariable.UseVisualStyleBackColor = true;
            this.btnAddNewVariable.Click += new System.EventHandler(this.btnAddNewVariable_Click);
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.Controls.Add(this.gridVariables);
            this.panel1.Location = new System.Drawing.Point(6, 43);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(627, 504);
            this.panel1.TabIndex = 3;
            // 
            // gridVariables
            // 
            this.gridVariables.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gridVariables.DocCommentDescription.AutoEllipsis = true;
            this.gridVariables.DocCommentDescription.Cursor = System.Windows.Forms.Cursors.Default;
            this.gridVariables.DocCommentDescription.Location = new System.Drawing.Point(3, 18);
            this.gridVariables.DocCommentDescription.Name = "";
            this.gridVariables.DocCommentDescription.Size = new System.Drawing.Size(615, 37);
            this.gridVariables.DocCommentDescription.TabIndex = 1;
            this.gridVariables.DocCommentImage = null;
            this.gridVariables.DocCommentTitle.Cursor = System.Windows.Forms.Cursors.Default;
            this.gridVariables.DocCommentTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.gridVariables.DocCommentTitle.Location = new System.Drawing.Point(3, 3);
            this.gridVariables.DocCommentTitle.Name = "";
            this.gridVariables.DocCommentTitle.Size = new System.Drawing.Size(615, 15);
            this.gridVariables.DocCommentTitle.TabIndex = 0;
            this.gridVariables.DocCommentTitle.UseMnemonic = false;
            this.gridVariables.Location = new System.Drawing.Point(3, 3);
            this.gridVariables.Name = "gridVariables";
            this.gridVariables.Size = new System.Drawing.Size(621, 498);
            this.gridVariables.TabIndex = 0;
            this.gridVariables.ToolStrip.AccessibleName = "ToolBar";
            this.gridVariables.ToolStrip.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar;
            this.gridVariables.ToolStrip.AllowMerge = false;
            this.gridVariables.ToolStrip.AutoSize = false;
            this.gridVariables.ToolStrip.CanOverflow = false;
            this.gridVariables.ToolStrip.Dock = System.Windows.Forms.DockStyle.None;
            this.gridVariables.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.gridVariables.ToolStrip.Location = new System.Drawing.Point(0, 1);
            this.gridVariables.ToolStrip.Name = "";
            this.gridVariables.ToolStrip.Padding = new System.Windows.Forms.Padding(2, 0, 1, 0);
            this.gridVariables.ToolStrip.Size = new System.Drawing.Size(621, 25);
            this.gridVariables.ToolStrip.TabIndex = 1;
            this.gridVariables.ToolStrip.TabStop = true;
            this.gridVariables.ToolStrip.Text = "PropertyGridToolBar";
            this.gridVariables.MouseClick += new System.Windows.Forms.MouseEventHandler(this.gridVariables_MouseClick);
            // 
            // txtNewVariableName
            // 
            this.txtNewVariableName.Location = new System.Drawing.Point(82, 16);
            this.txtNewVariableName.Name = "txtNewVariableName";
            this.txtNewVariableName.Size = new System.Drawing.Size(248, 20);
            this.txtNewVariableName.TabIndex = 0;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(3, 19);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(69, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "New variable";
            // 
            // contextGridVariables
            // 
            this.contextGridVariables.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiDeleteVariable});
            this.contextGridVariables.Name = "contextGridVariables";
            this.contextGridVariables.Size = new System.Drawing.Size(153, 48);
            // 
            // tsmiDeleteVariable
            // 
            this.tsmiDeleteVariable.Image = global::DocuRouter.Administration.Properties.Resources.delete;
            this.tsmiDeleteVariable.Name = "tsmiDeleteVariable";
            this.tsmiDeleteVariable.Size = new System.Drawing.Size(152, 22);
            this.tsmiDeleteVariable.Text = "Delete Variable";
            this.tsmiDeleteVariable.Click += new System.EventHandler(this.tsmiDeleteVariable_Click);
            // 
            // SettingsVariables
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "SettingsVariables";
            this.Size = new System.Drawing.Size(642, 601);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.panelHeadline.ResumeLayout(false);
            this.panelHeadline.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picHeaderIcon)).EndInit();
            this.panelContent.ResumeLayout(false);
            this.panelContent.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.contextGridVariables.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Panel panelHeadline;
        private System.Windows.Forms.Label labelHeadlineText;
        private System.Windows.Forms.PictureBox picHeaderIcon;
        private System.Windows.Forms.Panel panelContent;
        private System.Windows.Forms.TextBox txtNewVariableName;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Panel panel1;
        private PropertyGridEx gridVariables;
        private System.Windows.Forms.Button btnAddNewVariable;
        private System.Windows.Forms.ContextMenuStrip contextGridVariables;
        private System.Windows.Forms.ToolStripMenuItem tsmiDeleteVariable;

    }
}
