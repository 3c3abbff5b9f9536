namespace DATACONNECTION
{
	partial class TabFormUpgrade
	{
		/// <summary>
		/// 必要なデザイナ変数です。
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// 使用中のリソースをすべてクリーンアップします。
		/// </summary>
		/// <param name="disposing">マネージ リソースが破棄される場合 true、破棄されない場合は false です。</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows フォーム デザイナで生成されたコード

		/// <summary>
		/// デザイナ サポートに必要なメソッドです。
		/// </summary>
		private void InitializeComponent()
		{
			this.pnlDownloadAndUpgrade = new System.Windows.Forms.Panel();
			this.lblFirmwareInformation = new System.Windows.Forms.Label();
			this.pnlCheckUpdate = new System.Windows.Forms.Panel();
			this.cbxStartupCheck = new System.Windows.Forms.CheckBox();
			this.btnCheckUpdate = new System.Windows.Forms.Button();
			this.pnlFirmwareInformation = new System.Windows.Forms.Panel();
			this.lblSize = new System.Windows.Forms.Label();
			this.lblDate = new System.Windows.Forms.Label();
			this.lblVersion = new System.Windows.Forms.Label();
			this.lblFirmwareSize = new System.Windows.Forms.Label();
			this.lblFirmwareDate = new System.Windows.Forms.Label();
			this.lblFirmwareVersion = new System.Windows.Forms.Label();
			this.btnDownloadAndUpgrade = new System.Windows.Forms.Button();
			this.lblUpgradeOverInternet = new System.Windows.Forms.Label();
			this.pnlMain = new System.Windows.Forms.Panel();
			this.statusStrip1 = new System.Windows.Forms.StatusStrip();
			this.progressBar = new System.Windows.Forms.ToolStripProgressBar();
			this.lblStatus = new System.Windows.Forms.ToolStripStatusLabel();
			this.lblDebugState = new System.Windows.Forms.ToolStripStatusLabel();
			this.pnlUpgradeFromFile = new System.Windows.Forms.Panel();
			this.btnUpgradeFromFile = new System.Windows.Forms.Button();
			this.lblNoticeUpgrade = new System.Windows.Forms.Label();
			this.lblUpdateFromFile = new System.Windows.Forms.Label();
			this.pnlDownloadAndUpgrade.SuspendLayout();
			this.pnlCheckUpdate.SuspendLayout();
			this.pnlFirmwareInformation.SuspendLayout();
			this.pnlMain.SuspendLayout();
			this.statusStrip1.SuspendLayout();
			this.pnlUpgradeFromFile.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlDownloadAndUpgrade
			// 
			this.pnlDownloadAndUpgrade.AutoSize = true;
			this.pnlDownloadAndUpgrade.BackColor = System.Drawing.SystemColors.Control;
			this.pnlDownloadAndUpgrade.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.pnlDownloadAndUpgrade.Controls.Add(this.lblFirmwareInformation);
			this.pnlDownloadAndUpgrade.Controls.Add(this.pnlCheckUpdate);
			this.pnlDownloadAndUpgrade.Controls.Add(this.pnlFirmwareInformation);
			this.pnlDownloadAndUpgrade.Controls.Add(this.btnDownloadAndUpgrade);
			this.pnlDownloadAndUpgrade.Controls.Add(this.lblUpgradeOverInternet);
			this.pnlDownloadAndUpgrade.Location = new System.Drawing.Point(12, 12);
			this.pnlDownloadAndUpgrade.Name = "pnlDownloadAndUpgrade";
			this.pnlDownloadAndUpgrade.Size = new System.Drawing.Size(768, 338);
			this.pnlDownloadAndUpgrade.TabIndex = 6;
			// 
			// lblFirmwareInformation
			// 
			this.lblFirmwareInformation.AutoSize = true;
			this.lblFirmwareInformation.Font = new System.Drawing.Font("Arial", 18F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblFirmwareInformation.Location = new System.Drawing.Point(231, 58);
			this.lblFirmwareInformation.Name = "lblFirmwareInformation";
			this.lblFirmwareInformation.Size = new System.Drawing.Size(259, 29);
			this.lblFirmwareInformation.TabIndex = 12;
			this.lblFirmwareInformation.Text = "Firmware information";
			this.lblFirmwareInformation.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// pnlCheckUpdate
			// 
			this.pnlCheckUpdate.Controls.Add(this.cbxStartupCheck);
			this.pnlCheckUpdate.Controls.Add(this.btnCheckUpdate);
			this.pnlCheckUpdate.Location = new System.Drawing.Point(41, 154);
			this.pnlCheckUpdate.Name = "pnlCheckUpdate";
			this.pnlCheckUpdate.Size = new System.Drawing.Size(634, 39);
			this.pnlCheckUpdate.TabIndex = 11;
			// 
			// cbxStartupCheck
			// 
			this.cbxStartupCheck.AutoSize = true;
			this.cbxStartupCheck.Checked = true;
			this.cbxStartupCheck.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbxStartupCheck.Font = new System.Drawing.Font("Arial", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cbxStartupCheck.Location = new System.Drawing.Point(0, 1);
			this.cbxStartupCheck.Name = "cbxStartupCheck";
			this.cbxStartupCheck.Size = new System.Drawing.Size(266, 23);
			this.cbxStartupCheck.TabIndex = 9;
			this.cbxStartupCheck.Text = "Check the firmware information";
			this.cbxStartupCheck.UseVisualStyleBackColor = true;
			// 
			// btnCheckUpdate
			// 
			this.btnCheckUpdate.Font = new System.Drawing.Font("MS UI Gothic", 11.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.btnCheckUpdate.Location = new System.Drawing.Point(394, 1);
			this.btnCheckUpdate.Name = "btnCheckUpdate";
			this.btnCheckUpdate.Size = new System.Drawing.Size(240, 32);
			this.btnCheckUpdate.TabIndex = 8;
			this.btnCheckUpdate.Text = "Search for a new firmware update";
			this.btnCheckUpdate.UseVisualStyleBackColor = true;
			// 
			// pnlFirmwareInformation
			// 
			this.pnlFirmwareInformation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.pnlFirmwareInformation.Controls.Add(this.lblSize);
			this.pnlFirmwareInformation.Controls.Add(this.lblDate);
			this.pnlFirmwareInformation.Controls.Add(this.lblVersion);
			this.pnlFirmwareInformation.Controls.Add(this.lblFirmwareSize);
			this.pnlFirmwareInformation.Controls.Add(this.lblFirmwareDate);
			this.pnlFirmwareInformation.Controls.Add(this.lblFirmwareVersion);
			this.pnlFirmwareInformation.Location = new System.Drawing.Point(41, 72);
			this.pnlFirmwareInformation.Name = "pnlFirmwareInformation";
			this.pnlFirmwareInformation.Size = new System.Drawing.Size(634, 77);
			this.pnlFirmwareInformation.TabIndex = 10;
			// 
			// lblSize
			// 
			this.lblSize.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.lblSize.BackColor = System.Drawing.Color.White;
			this.lblSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblSize.Font = new System.Drawing.Font("Arial", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblSize.Location = new System.Drawing.Point(412, 40);
			this.lblSize.Name = "lblSize";
			this.lblSize.Size = new System.Drawing.Size(180, 20);
			this.lblSize.TabIndex = 11;
			this.lblSize.Text = "-";
			this.lblSize.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblDate
			// 
			this.lblDate.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.lblDate.BackColor = System.Drawing.Color.White;
			this.lblDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblDate.Font = new System.Drawing.Font("Arial", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblDate.Location = new System.Drawing.Point(226, 40);
			this.lblDate.Name = "lblDate";
			this.lblDate.Size = new System.Drawing.Size(180, 20);
			this.lblDate.TabIndex = 10;
			this.lblDate.Text = "-";
			this.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblVersion
			// 
			this.lblVersion.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.lblVersion.BackColor = System.Drawing.Color.White;
			this.lblVersion.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblVersion.Font = new System.Drawing.Font("Arial", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblVersion.Location = new System.Drawing.Point(40, 40);
			this.lblVersion.Name = "lblVersion";
			this.lblVersion.Size = new System.Drawing.Size(180, 20);
			this.lblVersion.TabIndex = 9;
			this.lblVersion.Text = "-";
			this.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblFirmwareSize
			// 
			this.lblFirmwareSize.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.lblFirmwareSize.BackColor = System.Drawing.Color.LightSteelBlue;
			this.lblFirmwareSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblFirmwareSize.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblFirmwareSize.Location = new System.Drawing.Point(412, 17);
			this.lblFirmwareSize.Name = "lblFirmwareSize";
			this.lblFirmwareSize.Size = new System.Drawing.Size(180, 24);
			this.lblFirmwareSize.TabIndex = 8;
			this.lblFirmwareSize.Text = "Size";
			this.lblFirmwareSize.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblFirmwareDate
			// 
			this.lblFirmwareDate.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.lblFirmwareDate.BackColor = System.Drawing.Color.LightSteelBlue;
			this.lblFirmwareDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblFirmwareDate.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblFirmwareDate.Location = new System.Drawing.Point(226, 17);
			this.lblFirmwareDate.Name = "lblFirmwareDate";
			this.lblFirmwareDate.Size = new System.Drawing.Size(180, 24);
			this.lblFirmwareDate.TabIndex = 7;
			this.lblFirmwareDate.Text = "Date";
			this.lblFirmwareDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblFirmwareVersion
			// 
			this.lblFirmwareVersion.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.lblFirmwareVersion.BackColor = System.Drawing.Color.LightSteelBlue;
			this.lblFirmwareVersion.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblFirmwareVersion.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblFirmwareVersion.Location = new System.Drawing.Point(40, 17);
			this.lblFirmwareVersion.Name = "lblFirmwareVersion";
			this.lblFirmwareVersion.Size = new System.Drawing.Size(180, 24);
			this.lblFirmwareVersion.TabIndex = 6;
			this.lblFirmwareVersion.Text = "Version";
			this.lblFirmwareVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// btnDownloadAndUpgrade
			// 
			this.btnDownloadAndUpgrade.Font = new System.Drawing.Font("MS UI Gothic", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.btnDownloadAndUpgrade.Location = new System.Drawing.Point(41, 216);
			this.btnDownloadAndUpgrade.Name = "btnDownloadAndUpgrade";
			this.btnDownloadAndUpgrade.Size = new System.Drawing.Size(634, 40);
			this.btnDownloadAndUpgrade.TabIndex = 8;
			this.btnDownloadAndUpgrade.Text = "Download and Upgrade";
			this.btnDownloadAndUpgrade.UseVisualStyleBackColor = true;
			// 
			// lblUpgradeOverInternet
			// 
			this.lblUpgradeOverInternet.AutoSize = true;
			this.lblUpgradeOverInternet.Font = new System.Drawing.Font("Arial", 18F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblUpgradeOverInternet.Location = new System.Drawing.Point(36, 11);
			this.lblUpgradeOverInternet.Name = "lblUpgradeOverInternet";
			this.lblUpgradeOverInternet.Size = new System.Drawing.Size(664, 29);
			this.lblUpgradeOverInternet.TabIndex = 9;
			this.lblUpgradeOverInternet.Text = "Installing the latest firmware released on the Internet site";
			this.lblUpgradeOverInternet.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// pnlMain
			// 
			this.pnlMain.BackColor = System.Drawing.SystemColors.Control;
			this.pnlMain.Controls.Add(this.statusStrip1);
			this.pnlMain.Controls.Add(this.pnlDownloadAndUpgrade);
			this.pnlMain.Controls.Add(this.pnlUpgradeFromFile);
			this.pnlMain.Location = new System.Drawing.Point(0, 0);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(792, 573);
			this.pnlMain.TabIndex = 7;
			// 
			// statusStrip1
			// 
			this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.progressBar,
			this.lblStatus,
			this.lblDebugState});
			this.statusStrip1.Location = new System.Drawing.Point(0, 551);
			this.statusStrip1.Name = "statusStrip1";
			this.statusStrip1.Size = new System.Drawing.Size(792, 22);
			this.statusStrip1.TabIndex = 7;
			this.statusStrip1.Text = "statusStrip1";
			// 
			// progressBar
			// 
			this.progressBar.Name = "progressBar";
			this.progressBar.Size = new System.Drawing.Size(200, 16);
			// 
			// lblStatus
			// 
			this.lblStatus.Name = "lblStatus";
			this.lblStatus.Size = new System.Drawing.Size(0, 17);
			// 
			// lblDebugState
			// 
			this.lblDebugState.Font = new System.Drawing.Font("MS UI Gothic", 9.75F, ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic))), System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.lblDebugState.ForeColor = System.Drawing.Color.Red;
			this.lblDebugState.Name = "lblDebugState";
			this.lblDebugState.Size = new System.Drawing.Size(575, 17);
			this.lblDebugState.Spring = true;
			this.lblDebugState.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.lblDebugState.Visible = false;
			// 
			// pnlUpgradeFromFile
			// 
			this.pnlUpgradeFromFile.AutoSize = true;
			this.pnlUpgradeFromFile.BackColor = System.Drawing.SystemColors.Control;
			this.pnlUpgradeFromFile.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.pnlUpgradeFromFile.Controls.Add(this.btnUpgradeFromFile);
			this.pnlUpgradeFromFile.Controls.Add(this.lblNoticeUpgrade);
			this.pnlUpgradeFromFile.Controls.Add(this.lblUpdateFromFile);
			this.pnlUpgradeFromFile.Location = new System.Drawing.Point(12, 356);
			this.pnlUpgradeFromFile.Name = "pnlUpgradeFromFile";
			this.pnlUpgradeFromFile.Size = new System.Drawing.Size(763, 217);
			this.pnlUpgradeFromFile.TabIndex = 8;
			// 
			// btnUpgradeFromFile
			// 
			this.btnUpgradeFromFile.Font = new System.Drawing.Font("MS UI Gothic", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
			this.btnUpgradeFromFile.Location = new System.Drawing.Point(41, 62);
			this.btnUpgradeFromFile.Name = "btnUpgradeFromFile";
			this.btnUpgradeFromFile.Size = new System.Drawing.Size(634, 40);
			this.btnUpgradeFromFile.TabIndex = 9;
			this.btnUpgradeFromFile.Text = "Upgrade from File";
			this.btnUpgradeFromFile.UseVisualStyleBackColor = true;
			// 
			// lblNoticeUpgrade
			// 
			this.lblNoticeUpgrade.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblNoticeUpgrade.Font = new System.Drawing.Font("Arial", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblNoticeUpgrade.Location = new System.Drawing.Point(41, 122);
			this.lblNoticeUpgrade.Name = "lblNoticeUpgrade";
			this.lblNoticeUpgrade.Size = new System.Drawing.Size(634, 80);
			this.lblNoticeUpgrade.TabIndex = 2;
			this.lblNoticeUpgrade.Text = "Use this function if the PC cannot access to the internet site.\r\nThe latest firmware update file is necessary.\r\nPlease receive it from the distributor before using this function.";
			this.lblNoticeUpgrade.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblUpdateFromFile
			// 
			this.lblUpdateFromFile.AutoSize = true;
			this.lblUpdateFromFile.Font = new System.Drawing.Font("Arial", 18F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblUpdateFromFile.Location = new System.Drawing.Point(145, 11);
			this.lblUpdateFromFile.Name = "lblUpdateFromFile";
			this.lblUpdateFromFile.Size = new System.Drawing.Size(461, 29);
			this.lblUpdateFromFile.TabIndex = 1;
			this.lblUpdateFromFile.Text = "Installing firmware using an update file";
			this.lblUpdateFromFile.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// TabFormUpgrade
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(792, 573);
			this.Controls.Add(this.pnlMain);
			this.Name = "TabFormUpgrade";
			this.Text = "PCUG";
			this.Load += new System.EventHandler(this.TabFormUpdate_Load);
			this.pnlDownloadAndUpgrade.ResumeLayout(false);
			this.pnlDownloadAndUpgrade.PerformLayout();
			this.pnlCheckUpdate.ResumeLayout(false);
			this.pnlCheckUpdate.PerformLayout();
			this.pnlFirmwareInformation.ResumeLayout(false);
			this.pnlMain.ResumeLayout(false);
			this.pnlMain.PerformLayout();
			this.statusStrip1.ResumeLayout(false);
			this.statusStrip1.PerformLayout();
			this.pnlUpgradeFromFile.ResumeLayout(false);
			this.pnlUpgradeFromFile.PerformLayout();
			this.ResumeLayout(false);

		}

		#endregion

		private System.Windows.Forms.Panel pnlDownloadAndUpgrade;
		private System.Windows.Forms.Panel pnlMain;
		private System.Windows.Forms.Button btnDownloadAndUpgrade;
		private System.Windows.Forms.Panel pnlUpgradeFromFile;
		private System.Windows.Forms.Button btnUpgradeFromFile;
		private System.Windows.Forms.Label lblNoticeUpgrade;
		private System.Windows.Forms.Label lblUpdateFromFile;
		internal System.Windows.Forms.ToolStripProgressBar progressBar;
		internal System.Windows.Forms.ToolStripStatusLabel lblStatus;
		internal System.Windows.Forms.StatusStrip statusStrip1;
		private System.Windows.Forms.Label lblUpgradeOverInternet;
		private System.Windows.Forms.Panel pnlFirmwareInformation;
		private System.Windows.Forms.Label lblSize;
		private System.Windows.Forms.Label lblDate;
		private System.Windows.Forms.Label lblVersion;
		private System.Windows.Forms.Label lblFirmwareSize;
		private System.Windows.Forms.Label lblFirmwareDate;
		private System.Windows.Forms.Label lblFirmwareVersion;
		private System.Windows.Forms.Panel pnlCheckUpdate;
		private System.Windows.Forms.CheckBox cbxStartupCheck;
		private System.Windows.Forms.Button btnCheckUpdate;
		private System.Windows.Forms.ToolStripStatusLabel lblDebugState;
		private System.Windows.Forms.Label lblFirmwareInformation;
	}
}
