namespace DATACONNECTION
{
    partial class TabFormParameter
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.Panel panelMain;

        private System.Windows.Forms.StatusStrip statusStrip1;
        internal System.Windows.Forms.ToolStripProgressBar toolStripProgressBar1;
        internal System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel1;        
        
        private System.Windows.Forms.Panel panelDownloadUpload;
        internal System.Windows.Forms.Button btnLoadAll;
        internal System.Windows.Forms.Button btnUploadAll;
        internal System.Windows.Forms.Button btnSaveAll;
        internal System.Windows.Forms.Button btnDownloadAll;
        internal System.Windows.Forms.Button btnConfig;
        internal System.Windows.Forms.Button btnExcelAll;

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
            panelMain = new System.Windows.Forms.Panel();
            btnConfig = new System.Windows.Forms.Button();
            statusStrip1 = new System.Windows.Forms.StatusStrip();
            toolStripProgressBar1 = new System.Windows.Forms.ToolStripProgressBar();
            toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
            panelDownloadUpload = new System.Windows.Forms.Panel();
            btnLoadAll = new System.Windows.Forms.Button();
            btnUploadAll = new System.Windows.Forms.Button();
            btnSaveAll = new System.Windows.Forms.Button();
            btnDownloadAll = new System.Windows.Forms.Button();
            btnExcelAll = new System.Windows.Forms.Button();
            panelMain.SuspendLayout();
            statusStrip1.SuspendLayout();
            panelDownloadUpload.SuspendLayout();
            this.SuspendLayout();
            // 
            // mainpanel
            // 
            panelMain.Controls.Add(this.btnConfig);
            panelMain.Controls.Add(this.statusStrip1);
            panelMain.Controls.Add(this.panelDownloadUpload);
            
            panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
            panelMain.Location = new System.Drawing.Point(0, 0);
            panelMain.Name = "panelMain";
            panelMain.Size = new System.Drawing.Size(814, 444);
            panelMain.TabIndex = 12;
            // 
            // btnConfig
            // 
            btnConfig.Enabled = false;
            btnConfig.Font = new System.Drawing.Font("Arial Unicode MS", 9F);
            btnConfig.Location = new System.Drawing.Point(702, 10);
            btnConfig.Name = "btnConfig";
            btnConfig.Size = new System.Drawing.Size(100, 31);
            btnConfig.TabIndex = 13;
            btnConfig.Tag = "Configuration";
            btnConfig.Text = "Configuration";
            btnConfig.UseVisualStyleBackColor = true;
            btnConfig.Visible = false;
            // 
            // statusStrip1
            // 
            statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripProgressBar1,
            this.toolStripStatusLabel1});
            statusStrip1.Location = new System.Drawing.Point(0, 422);
            statusStrip1.Name = "statusStrip1";
            statusStrip1.Size = new System.Drawing.Size(814, 22);
            statusStrip1.TabIndex = 12;
            statusStrip1.Text = "statusStrip1";
            // 
            // toolStripProgressBar1
            // 
            toolStripProgressBar1.Name = "toolStripProgressBar1";
            toolStripProgressBar1.Size = new System.Drawing.Size(100, 16);
            // 
            // toolStripStatusLabel1
            // 
            toolStripStatusLabel1.Name = "toolStripStatusLabel1";
            toolStripStatusLabel1.Size = new System.Drawing.Size(0, 17);
            // 
            // panelDownloadUpload
            // 
            panelDownloadUpload.Controls.Add(this.btnExcelAll);
            panelDownloadUpload.Controls.Add(this.btnLoadAll);
            panelDownloadUpload.Controls.Add(this.btnUploadAll);
            panelDownloadUpload.Controls.Add(this.btnSaveAll);
            panelDownloadUpload.Controls.Add(this.btnDownloadAll);
            panelDownloadUpload.Location = new System.Drawing.Point(12, 6);
            panelDownloadUpload.Name = "panelDownloadUpload";
            panelDownloadUpload.Size = new System.Drawing.Size(661, 75);
            panelDownloadUpload.TabIndex = 10;
            // 
            // btnLoadAll
            // 
            btnLoadAll.Font = new System.Drawing.Font("Arial Unicode MS", 9F);
            btnLoadAll.Location = new System.Drawing.Point(396, 3);
            btnLoadAll.Name = "btnLoadAll";
            btnLoadAll.Size = new System.Drawing.Size(85, 31);
            btnLoadAll.TabIndex = 11;
            btnLoadAll.Text = "Load All";
            btnLoadAll.UseVisualStyleBackColor = true;            
            // 
            // btnUploadAll
            // 
            btnUploadAll.Enabled = false;
            btnUploadAll.Font = new System.Drawing.Font("Arial Unicode MS", 9F);
            btnUploadAll.Location = new System.Drawing.Point(145, 3);
            btnUploadAll.Name = "btnUploadAll";
            btnUploadAll.Size = new System.Drawing.Size(121, 32);
            btnUploadAll.TabIndex = 4;
            btnUploadAll.Text = "Upload All";
            btnUploadAll.UseVisualStyleBackColor = true;
            // 
            // btnSaveAll
            // 
            btnSaveAll.Enabled = false;
            btnSaveAll.Font = new System.Drawing.Font("Arial Unicode MS", 9F);
            btnSaveAll.Location = new System.Drawing.Point(303, 3);
            btnSaveAll.Name = "btnSaveAll";
            btnSaveAll.Size = new System.Drawing.Size(87, 31);
            btnSaveAll.TabIndex = 11;
            btnSaveAll.Text = "Save All";
            btnSaveAll.UseVisualStyleBackColor = true;
            // 
            // btnDownloadAll
            // 
            btnDownloadAll.Enabled = false;
            btnDownloadAll.Font = new System.Drawing.Font("Arial Unicode MS", 9F);
            btnDownloadAll.Location = new System.Drawing.Point(3, 3);
            btnDownloadAll.Name = "btnDownloadAll";
            btnDownloadAll.Size = new System.Drawing.Size(124, 32);
            btnDownloadAll.TabIndex = 3;
            btnDownloadAll.Text = "Download All";
            btnDownloadAll.UseVisualStyleBackColor = true;
            // 
            // btnExcelAll
            // 
            btnExcelAll.Enabled = false;
            btnExcelAll.Font = new System.Drawing.Font("Arial Unicode MS", 9F);
            btnExcelAll.Location = new System.Drawing.Point(502, 6);
            btnExcelAll.Name = "btnExcel";
            btnExcelAll.Size = new System.Drawing.Size(87, 31);
            btnExcelAll.TabIndex = 12;
            btnExcelAll.Text = "Save Excel";
            btnExcelAll.UseVisualStyleBackColor = true;
            //
            // TabFormParameterSetting
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(814, 444);
            this.Controls.Add(panelMain);
            this.Name = "TabFormParameter";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Settings";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(TabFormParameterSetting_FormClosing);
            this.Load += new System.EventHandler(this.TabFormParameterSetting_Load);
            panelMain.ResumeLayout(false);
            panelMain.PerformLayout();
            statusStrip1.ResumeLayout(false);
            statusStrip1.PerformLayout();
            panelDownloadUpload.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion
    }
}
