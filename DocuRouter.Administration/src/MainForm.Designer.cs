namespace DocuRouter.Administration
{
    partial class MainForm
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.toolMain = new System.Windows.Forms.ToolStrip();
            this.labelConfiguration = new System.Windows.Forms.ToolStripLabel();
            this.comboConfiguration = new System.Windows.Forms.ToolStripComboBox();
            this.btnSave = new System.Windows.Forms.ToolStripButton();
            this.btnSchedule = new System.Windows.Forms.ToolStripButton();
            this.treePages = new System.Windows.Forms.TreeView();
            this.panelContent = new System.Windows.Forms.Panel();
            this.statusMain = new System.Windows.Forms.StatusStrip();
            this.labelStatus = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolMain.SuspendLayout();
            this.statusMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolMain
            // 
            this.toolMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.labelConfiguration,
            this.comboConfiguration,
            this.btnSave,
            this.btnSchedule});
            this.toolMain.Name = "toolMain";
            // 
            // labelConfiguration
            // 
            this.labelConfiguration.Name = "labelConfiguration";
            this.labelConfiguration.Text = "Configuration:";
            // 
            // comboConfiguration
            // 
            this.comboConfiguration.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboConfiguration.Name = "comboConfiguration";
            this.comboConfiguration.Size = new System.Drawing.Size(180, 25);
            this.comboConfiguration.DropDown += new System.EventHandler(this.comboConfiguration_DropDown);
            this.comboConfiguration.SelectedIndexChanged += new System.EventHandler(this.comboConfiguration_SelectedIndexChanged);
            // 
            // btnSave
            // 
            this.btnSave.Name = "btnSave";
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // btnSchedule
            // 
            this.btnSchedule.Name = "btnSchedule";
            this.btnSchedule.Text = "Schedule...";
            this.btnSchedule.Click += new System.EventHandler(this.btnSchedule_Click);
            // 
            // treePages
            // 
            this.treePages.Dock = System.Windows.Forms.DockStyle.Left;
            this.treePages.HideSelection = false;
            this.treePages.Name = "treePages";
            this.treePages.Size = new System.Drawing.Size(170, 601);
            this.treePages.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treePages_AfterSelect);
            // 
            // panelContent
            // 
            this.panelContent.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelContent.Name = "panelContent";
            // 
            // statusMain
            // 
            this.statusMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.labelStatus});
            this.statusMain.Name = "statusMain";
            // 
            // labelStatus
            // 
            this.labelStatus.Name = "labelStatus";
            this.labelStatus.Spring = true;
            this.labelStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // MainForm
            // 
            this.ClientSize = new System.Drawing.Size(940, 740);
            this.Controls.Add(this.panelContent);
            this.Controls.Add(this.treePages);
            this.Controls.Add(this.statusMain);
            this.Controls.Add(this.toolMain);
            this.Name = "MainForm";
            this.Text = "DocuRouter Administration";
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.MainForm_FormClosed);
            this.toolMain.ResumeLayout(false);
            this.toolMain.PerformLayout();
            this.statusMain.ResumeLayout(false);
            this.statusMain.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.ToolStrip toolMain;
        private System.Windows.Forms.ToolStripLabel labelConfiguration;
        private System.Windows.Forms.ToolStripComboBox comboConfiguration;
        private System.Windows.Forms.ToolStripButton btnSave;
        private System.Windows.Forms.ToolStripButton btnSchedule;
        private System.Windows.Forms.TreeView treePages;
        private System.Windows.Forms.Panel panelContent;
        private System.Windows.Forms.StatusStrip statusMain;
        private System.Windows.Forms.ToolStripStatusLabel labelStatus;
    }
}
