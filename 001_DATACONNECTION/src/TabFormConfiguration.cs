/*
 * Form whose panel is lent to a tab page through ITabPanel. It lets the user send a 40-character
 * keyword to the splicer over USB and push two stored binary buffers to it. The unlock runs on the
 * UI thread as a StartTransfer, send, EndTransfer sequence. The configuration send opens the
 * transfer on the UI thread, does both binary sends in a BackgroundWorker and closes the transfer
 * in RunWorkerCompleted. The FsmUSBComm send calls return true on failure, and each caller here
 * turns that into an error box; a close by the user hides the form instead of disposing it.
 */
using System;
using System.Windows.Forms;

namespace DATACONNECTION
{
    public class TabFormConfiguration : Form, ITabPanel
    {
        private System.ComponentModel.IContainer components;
        private Panel pnlMain;
        private Button btnLoad;
        private Label label1;
        private Button btnUnlock;
        private TextBox txtBoxPW;
        private Button btnConfig;
	    private System.ComponentModel.BackgroundWorker backGroundConfig;
        private String fileName;
        private String _SettingFileFolder;
        private TabPage tabPage_;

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
            pnlMain = new System.Windows.Forms.Panel();
            btnLoad = new System.Windows.Forms.Button();
            label1 = new System.Windows.Forms.Label();
            btnUnlock = new System.Windows.Forms.Button();
            txtBoxPW = new System.Windows.Forms.TextBox();
            btnConfig = new System.Windows.Forms.Button();
            pnlMain.SuspendLayout();
            SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.btnLoad);
            this.pnlMain.Controls.Add(this.label1);
            this.pnlMain.Controls.Add(this.btnUnlock);
            this.pnlMain.Controls.Add(this.txtBoxPW);
            this.pnlMain.Controls.Add(this.btnConfig);
            this.pnlMain.Location = new System.Drawing.Point(12, 12);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(891, 132);
            this.pnlMain.TabIndex = 5;
            // 
            // btnLoad
            // 
            this.btnLoad.Location = new System.Drawing.Point(3, 88);
            this.btnLoad.Name = "btnLoad";
            this.btnLoad.Size = new System.Drawing.Size(187, 31);
            this.btnLoad.TabIndex = 4;
            this.btnLoad.Text = "Load Configuration Code";
            this.btnLoad.UseVisualStyleBackColor = true;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Arial", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(196, 18);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(78, 19);
            this.label1.TabIndex = 3;
            this.label1.Text = "Keyword";
            // 
            // btnUnlock
            // 
            this.btnUnlock.Enabled = false;
            this.btnUnlock.Location = new System.Drawing.Point(3, 14);
            this.btnUnlock.Name = "btnUnlock";
            this.btnUnlock.Size = new System.Drawing.Size(187, 31);
            this.btnUnlock.TabIndex = 0;
            this.btnUnlock.Text = "Unlock Password";
            this.btnUnlock.UseVisualStyleBackColor = true;
            // 
            // txtBoxPW
            // 
            this.txtBoxPW.Font = new System.Drawing.Font("Arial", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtBoxPW.Location = new System.Drawing.Point(280, 15);
            this.txtBoxPW.Name = "txtBoxPW";
            this.txtBoxPW.Size = new System.Drawing.Size(608, 26);
            this.txtBoxPW.TabIndex = 2;
            // 
            // btnConfig
            // 
            this.btnConfig.Enabled = false;
            this.btnConfig.Location = new System.Drawing.Point(3, 51);
            this.btnConfig.Name = "btnConfig";
            this.btnConfig.Size = new System.Drawing.Size(187, 31);
            this.btnConfig.TabIndex = 1;
            this.btnConfig.Text = "Send Configuration Code";
            this.btnConfig.UseVisualStyleBackColor = true;
            // 
            // TabFormConfiguration
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(915, 156);
            this.Controls.Add(this.pnlMain);
            this.Name = "TabFormConfiguration";
            this.Text = "Configuration Code";
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            this.ResumeLayout(false);
        }

        public String SettingFileFolder
        {
            set { _SettingFileFolder = value; }
        }

        public TabFormConfiguration()
        {
            //Component Initialize
            InitializeComponent();

            FormClosing += new System.Windows.Forms.FormClosingEventHandler(FormConfiguration_FormClosing);
            btnUnlock.Click += new EventHandler(btnUnlock_Click);
            btnConfig.Click += new EventHandler(btnConfig_Click);

            //Background Worker Create
            backGroundConfig = new System.ComponentModel.BackgroundWorker();
            backGroundConfig.DoWork += new System.ComponentModel.DoWorkEventHandler(backGroundConfig_DoWork);
            backGroundConfig.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(backGroundConfig_ProgressChanged);
            backGroundConfig.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(backGroundConfig_RunWorkerCompleted);
            Resize += new System.EventHandler(FormConfiguration_Resize);
            Load += new System.EventHandler(FormConfiguration_Load);
        }

        private void FormConfiguration_Load(object sender, EventArgs e)
        {
            // Sizes the panel once at load, before any resize by the user.
            FormConfiguration_Resize(null, null);
        }
      
        private void FormConfiguration_Resize(object sender, EventArgs e)
        {
            // Once pnlMain has been moved to a tab page it is no longer in this form's Controls,
            // so later resizes of the form leave it alone.
            if (Controls.Contains(pnlMain))
            {
                System.Drawing.Size sizeForm = Size;
                // Panel size is the form's outer Size less 2 by 38: a 917x194 form gives a 915x156
                // panel.
                sizeForm.Width -= 2;
                sizeForm.Height -= 38;
                pnlMain.Size = sizeForm;
            }
        }
        public Panel mainPanel { get { return pnlMain; } }
        public TabPage tabPage { set { tabPage_ = value; } }

        private void btnUnlock_Click(object sender, EventArgs e)
        {
            string keyword = txtBoxPW.Text;
            // Exactly 40 characters are required; only the length is checked, not the content.
            if (keyword.Length != 40)
            {
                txtBoxPW.Focus();
                MessageBox.Show("Input Error", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // Input is OK

            FsmUSBComm.StartTransfer();

            // The keyword is appended to the !BPSLC command, and a true return means failure,
            // which is reported as the splicer not being ready.
            if (FsmUSBComm.SendTextAndReceiveResponse("!BPSLC" + keyword, 1000))
            {
                MessageBox.Show(FsmText.ERROR_SPLICER_NOT_READY);
            }
            // Runs whether the send succeeded or failed, so the transfer opened above is closed
            // unless an exception escapes.
            FsmUSBComm.EndTransfer();
        }

        private void btnConfig_Click(object sender, EventArgs e)
        {

            // Both buffers must already be filled in FsmParam; if either is null, nothing is sent
            // and the transfer is never opened.
            if (FsmParam.SecretBytBuf == null || FsmParam.FluidBytBuf == null)
            {
                MessageBox.Show("Read Error of Configuration Code", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // The transfer stays open for the whole worker run, and the button stays disabled, so
            // no second send starts on the busy worker. Both are undone in RunWorkerCompleted.
            btnConfig.Enabled = false;
            FsmUSBComm.StartTransfer();

            backGroundConfig.RunWorkerAsync();
        }

        private void backGroundConfig_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            // Must be set before the first ReportProgress call, which would otherwise throw
            // InvalidOperationException.
            backGroundConfig.WorkerReportsProgress = true;

            // The secret buffer goes first with ?MRP. On failure (true), the fluid buffer is not
            // sent and e.Result marks the run as failed.
            if (FsmUSBComm.SendTextAndSendBinary("?MRP", FsmParam.SecretBytBuf, 5000))
            {
                e.Result = true;
                return;
            }

            backGroundConfig.ReportProgress(20);

            // Reached only after the secret send succeeded.
            if (FsmUSBComm.SendTextAndSendBinary("?MRF", FsmParam.FluidBytBuf, 5000))
            {
                e.Result = true;
                return;
            }

            backGroundConfig.ReportProgress(40);

            backGroundConfig.ReportProgress(100);
        }

        private void backGroundConfig_ProgressChanged(object sender, System.ComponentModel.ProgressChangedEventArgs e)
        {

        }

        private void backGroundConfig_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {

			// e.Error carries any exception thrown in DoWork. A successful run leaves e.Result
			// null, so the is-bool test keeps the cast from failing.
			if (e.Error != null || (e.Result is bool && (bool)e.Result))
            {
				MessageBox.Show(FsmText.ERROR_SPLICER_NOT_READY, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}

        	// Runs on the UI thread in every outcome and pairs with StartTransfer in
        	// btnConfig_Click.
        	FsmUSBComm.EndTransfer();
        	btnConfig.Enabled = true;
		}

        private void FormConfiguration_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            if (e.CloseReason == CloseReason.UserClosing)
            {
                // Only closes by the user are intercepted, so application exit and other close
                // reasons still close the form; cancelling keeps it alive so it can be shown
                // again.
                e.Cancel = true;

                ((System.Windows.Forms.ToolStripMenuItem)(((System.Windows.Forms.Form)(sender)).Tag)).Checked = false;
                // The cast on the previous line needs Tag to hold the ToolStripMenuItem that
                // toggles this form; unchecking it keeps the menu in step with the hidden window.
                Hide();
            }
        }
    }
}
