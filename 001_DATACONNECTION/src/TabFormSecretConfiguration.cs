/*
 * Tab form that sends a 40-character unlock keyword to the splicer, with both of its buttons
 * enabled or disabled by USB attach notifications from FsmUSBComm. The outer panelMain, which
 * mainPanel returns, wraps pnlMain, and both are docked to fill, so all of the content moves to a
 * tab page as one unit.
 */
using System;
using System.Drawing;
using System.Windows.Forms;


namespace DATACONNECTION
{
    public class TabFormSecretConfiguration : Form, ITabPanel
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel panelMain;
        private System.Windows.Forms.Panel pnlMain;
        private System.Windows.Forms.StatusStrip statusStrip2;
        private System.Windows.Forms.ToolStripProgressBar progressBar;
        private System.Windows.Forms.ToolStripStatusLabel tsslabl;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button btnUnlock;
        private System.Windows.Forms.TextBox tbxKeyword;
        private System.Windows.Forms.Button btnConfig;
        private System.Windows.Forms.TabPage tabPage_;

        private byte[] bufferSecret;
        private byte[] bufferFluid;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.panelMain = new System.Windows.Forms.Panel();
            this.pnlMain = new System.Windows.Forms.Panel();
            this.statusStrip2 = new System.Windows.Forms.StatusStrip();
            this.progressBar = new System.Windows.Forms.ToolStripProgressBar();
            this.tsslabl = new System.Windows.Forms.ToolStripStatusLabel();
            this.label1 = new System.Windows.Forms.Label();
            this.btnUnlock = new System.Windows.Forms.Button();
            this.tbxKeyword = new System.Windows.Forms.TextBox();
            this.btnConfig = new System.Windows.Forms.Button();
            this.panelMain.SuspendLayout();
            this.pnlMain.SuspendLayout();
            this.statusStrip2.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelMain
            // 
            this.panelMain.Controls.Add(this.pnlMain);
            this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelMain.Location = new System.Drawing.Point(0, 0);
            this.panelMain.Name = "panelMain";
            this.panelMain.Size = new System.Drawing.Size(810, 170);
            this.panelMain.TabIndex = 0;
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.statusStrip2);
            this.pnlMain.Controls.Add(this.label1);
            this.pnlMain.Controls.Add(this.btnUnlock);
            this.pnlMain.Controls.Add(this.tbxKeyword);
            this.pnlMain.Controls.Add(this.btnConfig);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(810, 170);
            this.pnlMain.TabIndex = 5;
            // 
            // statusStrip2
            // 
            this.statusStrip2.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.progressBar,
            this.tsslabl});
            this.statusStrip2.Location = new System.Drawing.Point(0, 148);
            this.statusStrip2.Name = "statusStrip2";
            this.statusStrip2.Size = new System.Drawing.Size(810, 22);
            this.statusStrip2.TabIndex = 4;
            this.statusStrip2.Text = "statusStrip2";
            // 
            // progressBar
            // 
            this.progressBar.Name = "tsPrgBar";
            this.progressBar.Size = new System.Drawing.Size(100, 16);
            // 
            // tsslabl
            // 
            this.tsslabl.Name = "tsslabl";
            this.tsslabl.Size = new System.Drawing.Size(0, 17);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Arial", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(202, 17);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(78, 19);
            this.label1.TabIndex = 3;
            this.label1.Text = "Keyword";
            // 
            // btnUnlock
            // 
            this.btnUnlock.Enabled = false;
            this.btnUnlock.Location = new System.Drawing.Point(9, 13);
            this.btnUnlock.Name = "btnUnlock";
            this.btnUnlock.Size = new System.Drawing.Size(187, 31);
            this.btnUnlock.TabIndex = 0;
            this.btnUnlock.Text = "Unlock Password";
            this.btnUnlock.UseVisualStyleBackColor = true;
            this.btnUnlock.Click += new System.EventHandler(this.btnUnlock_Click);
            // 
            // tbxKeyword
            // 
            this.tbxKeyword.Font = new System.Drawing.Font("Arial", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tbxKeyword.Location = new System.Drawing.Point(286, 14);
            this.tbxKeyword.Name = "tbxKeyword";
            this.tbxKeyword.Size = new System.Drawing.Size(482, 26);
            this.tbxKeyword.TabIndex = 2;
            // 
            // btnConfig
            // 
            this.btnConfig.Enabled = false;
            this.btnConfig.Location = new System.Drawing.Point(9, 60);
            this.btnConfig.Name = "btnConfig";
            this.btnConfig.Size = new System.Drawing.Size(187, 31);
            this.btnConfig.TabIndex = 1;
            this.btnConfig.Text = "Send Configuration Code";
            this.btnConfig.UseVisualStyleBackColor = true;
            this.btnConfig.Click += new System.EventHandler(this.btnConfig_Click);
            // 
            // TabFormSecretConfiguration
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(810, 170);
            this.Controls.Add(this.panelMain);
            this.Name = "TabFormSecretConfiguration";
            this.Text = "FormConfiguration";
            this.panelMain.ResumeLayout(false);
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            this.statusStrip2.ResumeLayout(false);
            this.statusStrip2.PerformLayout();
            this.ResumeLayout(false);

        }

        public Panel mainPanel { get { return panelMain; } }
        public TabPage tabPage { set { tabPage_ = value; } }

        public TabFormSecretConfiguration()
        {
            InitializeComponent();

            this.Text = FsmText.TAB_CAPTION_SECRET_CONFIGURATION;

            mainPanel.Dock = DockStyle.Fill;

            // Both buttons start disabled in InitializeComponent and stay disabled until this
            // event reports an attached device.
            FsmUSBComm.AttachUsbOnNormalMode += attachUSB;
         }


        private void attachUSB(bool isAttached)
        {
            btnConfig.Enabled = isAttached;
            btnUnlock.Enabled = isAttached;
        }

        private void btnUnlock_Click(object sender, EventArgs e)
        {

            string keyword = tbxKeyword.Text;
            // Only the length of 40 is checked before sending.
            if (keyword.Length != 40)
            {
                tbxKeyword.Focus();
                MessageBox.Show("Keyword Error !!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // Input is OK

            if (FsmUSBComm.SendTextAndReceiveResponse("!BPSLC" + keyword, 1000))
            {
                // Reached when the send reports failure by returning true; unlike
                // TabFormConfiguration, no StartTransfer or EndTransfer wraps this send.
                MessageBox.Show(FsmText.ERROR_SPLICER_NOT_READY);
            }
         }

        private void btnConfig_Click(object sender, EventArgs e)
        {

        }

    }
}
