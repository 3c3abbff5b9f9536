/*
 * Provides a configuration tab page with two actions: sending a 40-character unlock keyword to the
 * splicer, and sending eight configuration buffers held by FsmParam. The unlock runs synchronously
 * on the UI thread. The configuration send runs on a BackgroundWorker that sends the buffers in a
 * fixed order and stops at the first failed response. It reports progress through delegates
 * supplied by the parent, which must implement IProgressBar. A shared IsTransferring flag marks
 * either transfer as busy, and button states follow USB attach events and FsmParam's configuration
 * check.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using System.ComponentModel;

namespace DATACONNECTION
{
    /// <summary>
    /// Tab page whose pnlMain is exposed through ITabPanel so a host can move it elsewhere; the
    /// constructor requires the parent to be castable to IProgressBar.
    /// </summary>
    class TabpageConfig: TabPage, ITabPanel
    {
        private readonly BackgroundWorker backGroundConfig = new BackgroundWorker();
        public DelStartProgress progressStart = null;
        public DelReportProgress progressUpdate = null;
        public DelEndProgress progressEnd = null;

        private TabPage tabPage_;
        private Panel pnlMain;
        private Label label1;
        private Button btnUnlock;
        private TextBox txtBoxPW;
        public Button btnConfig;

        public delegate void CompleatedThread(bool flag);
        public event CompleatedThread DownloadCompleated = null;
        public event CompleatedThread UploadCompleated = null;

        public TabpageConfig(TabFormParameter parent)
        {
            InitializeComponent();
            btnUnlock.Click += new EventHandler(btnUnlock_Click);
            btnConfig.Click += new EventHandler(btnConfig_Click);

            //バックグラウンド処理用意
            backGroundConfig.DoWork += new DoWorkEventHandler(backGroundConfig_DoWork);
            backGroundConfig.ProgressChanged += new ProgressChangedEventHandler(backGroundConfig_ProgressChanged);
            backGroundConfig.RunWorkerCompleted += new RunWorkerCompletedEventHandler(backGroundConfig_RunWorkerCompleted);

            //位置調整
            this.Resize += new EventHandler(TabpageConfig_Resize);
            // Called once by hand so the panel fits the page before any Resize event arrives.
            TabpageConfig_Resize(null, null);

            //USB通信状態を受取る
            FsmUSBComm.AttachUsbOnNormalMode += new DelUsbAttach(attachOnNormalMode);
            // Both attach events reach the same handler, so any attach or detach resets the
            // buttons: unlock follows the attach state and config is disabled.
            FsmUSBComm.AttachUsbFirst += new DelUsbAttach(attachOnNormalMode);

            //コールバックを受取る
            progressStart += new DelStartProgress(((IProgressBar)parent).ProgressBarStart);
            progressUpdate += new DelReportProgress(((IProgressBar)parent).ProgressBarUpdate);
            progressEnd += new DelEndProgress(((IProgressBar)parent).ProgressBarEnd);
        }

        //共通パネルのサイズ調整
        void TabpageConfig_Resize(object sender, EventArgs e)
        {
            Size newSize = this.Size;
            newSize.Width -= 2;
            // Panel is the page size minus 2 in width and 38 in height; a 689x156 page gives a
            // 687x118 panel.
            newSize.Height -= 38;
            pnlMain.Size = newSize;
        }

        // 共通エリアへのアクセス
        public Panel mainPanel { get { return pnlMain; } }
        public TabPage tabPage { set { tabPage_ = value; } }

        /// <summary>
        /// 1 means a transfer is running and 0 means idle; it is kept as a long so it can go
        /// through Interlocked.
        /// </summary>
        private long _TransferStatusValue = 0;
        public bool IsTransferring
        {
            get
            {
                // Interlocked gives the worker and UI threads an atomic read and exchange of the
                // flag; any value other than 1 counts as not transferring.
                if (Interlocked.Read(ref _TransferStatusValue) != 1)
                {
                    return false;
                }
                return true;
            }
            set
            {
                long status = (value == true) ? 1 : 0;
                Interlocked.Exchange(ref _TransferStatusValue, status);
            }
        }

        //USB通信状態を受取る
        void attachOnNormalMode(bool isAttached)
        {
            btnUnlock.Enabled = isAttached;
            btnConfig.Enabled = false;
        }

        //通信状態によってボタンを使用可能か判定する
        public void ButtonEnable(bool enable)
        {
            btnUnlock.Enabled = enable && FsmUSBComm.isAttached;
            // The config button also needs FsmParam.ConfigCheck to pass, so with USB attached it
            // can still stay disabled.
            btnConfig.Enabled = enable && FsmParam.ConfigCheck();
        }

        //アンロックコードを送信
        void btnUnlock_Click(object sender, EventArgs e)
        {
            string keyword = txtBoxPW.Text;
            // Exactly 40 characters is required; shorter or longer input refocuses the text box,
            // shows an input error and sends nothing.
            if (keyword.Length != 40)
            {
                txtBoxPW.Focus();
                FsmText.ShowErrorMessage(FsmText.ERROR_INPUT, "Data Connection");
                return;
            }

            //処理中を宣言する
            IsTransferring = true;

            string command = "!BPSLC|" + keyword;
            // The send blocks the UI thread for up to 1000 ms; a true return is treated as failure
            // and shows the not-ready message.
            if (FsmUSBComm.SendTextAndReceiveResponse(command, 1000))
            {
                MessageBox.Show(FsmText.ERROR_SPLICER_NOT_READY);
            }

            //処理終了を宣言する
            IsTransferring = false;
        }

        //コンフィグレーションコードを送信
        void btnConfig_Click(object sender, EventArgs e)
        {
            // All eight buffers must be present before anything is sent; if any is null the button
            // is disabled and it stays that way until ButtonEnable or an attach event resets it.
            if (FsmParam.SecretBytBuf == null ||
                 FsmParam.FluidBytBuf == null ||
                 FsmParam.LensCompXMBytBuf == null ||
                 FsmParam.LensCompXLBytBuf == null ||
                 FsmParam.LensCompXHBytBuf == null ||
                 FsmParam.LensCompYMBytBuf == null ||
                 FsmParam.LensCompYLBytBuf == null ||
                 FsmParam.LensCompYHBytBuf == null)
            {
                FsmText.ShowErrorMessage(FsmText.ERROR_READ_CONFIG, "Data Connection");
                btnConfig.Enabled = false;
                return;
            }

            //処理中を宣言する
            IsTransferring = true;
            // Both buttons are disabled here and re-enabled only in RunWorkerCompleted, which
            // keeps a second click from starting the worker again while it is busy.
            ButtonEnable(false);

            Invoke(progressStart, new object[] { 0, ConstantValue.PERCENT_100, "[ Config ] " + FsmText.STATUS_SENDING });
            backGroundConfig.RunWorkerAsync();
        }

        //バックグラウンド処理をする
        void backGroundConfig_DoWork(object sender, DoWorkEventArgs e)
        {
            // Must be true before ReportProgress is called at the end, which would otherwise throw
            // InvalidOperationException.
            backGroundConfig.WorkerReportsProgress = true;
            int sentCount = 0;
            // Integer division: if PERCENT_100 is 100, the step is 12, so after seven successful
            // sends the bar stands at 84 and the last success sets it straight to 100.
            int progressStep = ConstantValue.PERCENT_100 / 8;
            // Result defaults to false, meaning success; any send that returns true sets it to
            // true and returns at once, so the later buffers are not sent.
            e.Result = false;

            // Checked again on the worker thread; if any buffer is null now, nothing is sent and
            // Result stays false.
            if (FsmParam.SecretBytBuf != null &&
                 FsmParam.FluidBytBuf != null &&
                 FsmParam.LensCompXMBytBuf != null &&
                 FsmParam.LensCompXLBytBuf != null &&
                 FsmParam.LensCompXHBytBuf != null &&
                 FsmParam.LensCompYMBytBuf != null &&
                 FsmParam.LensCompYLBytBuf != null &&
                 FsmParam.LensCompYHBytBuf != null)
            {
                const string prefixOffsetComp = "?SETOFFSETCOMP";
                //secret 送信
                if (FsmUSBComm.SendTextAndBinaryAndReceiveResponse("?SETCONFIGSECRET",
                                                                    FsmParam.SecretBytBuf,
                                                                    10000))
                {
                    e.Result = true;
                    return;
                }
                // Control.Invoke runs the parent's update on the UI thread and blocks the worker
                // until it returns.
                Invoke(progressUpdate, new object[] { ++sentCount * progressStep });

                //fluid 送信
                if (FsmUSBComm.SendTextAndBinaryAndReceiveResponse("?SETCONFIGFLUID",
                                                                    FsmParam.FluidBytBuf,
                                                                    10000))
                {
                    e.Result = true;
                    return;
                }
                Invoke(progressUpdate, new object[] { ++sentCount * progressStep });

                //offsetcomp送信
                if (FsmUSBComm.SendTextAndBinaryAndReceiveResponse(prefixOffsetComp + "|X|0",
                                                                    FsmParam.LensCompXMBytBuf,
                                                                    10000))
                {
                    e.Result = true;
                    return;
                }
                Invoke(progressUpdate, new object[] { ++sentCount * progressStep });

                if (FsmUSBComm.SendTextAndBinaryAndReceiveResponse(prefixOffsetComp + "|X|1",
                                                                    FsmParam.LensCompXLBytBuf,
                                                                    10000))
                {
                    e.Result = true;
                    return;
                }
                Invoke(progressUpdate, new object[] { ++sentCount * progressStep });

                if (FsmUSBComm.SendTextAndBinaryAndReceiveResponse(prefixOffsetComp + "|X|2",
                                                                   FsmParam.LensCompXHBytBuf,
                                                                   10000))
                {
                    e.Result = true;
                    return;
                }
                Invoke(progressUpdate, new object[] { ++sentCount * progressStep });

                if (FsmUSBComm.SendTextAndBinaryAndReceiveResponse(prefixOffsetComp + "|Y|0",
                                                                   FsmParam.LensCompYMBytBuf,
                                                                   10000))
                {
                    e.Result = true;
                    return;
                }
                Invoke(progressUpdate, new object[] { ++sentCount * progressStep });

                if (FsmUSBComm.SendTextAndBinaryAndReceiveResponse(prefixOffsetComp + "|Y|1",
                                                                    FsmParam.LensCompYLBytBuf,
                                                                    10000))
                {
                    e.Result = true;
                    return;
                }
                Invoke(progressUpdate, new object[] { ++sentCount * progressStep });

                if (FsmUSBComm.SendTextAndBinaryAndReceiveResponse(prefixOffsetComp + "|Y|2",
                                                                    FsmParam.LensCompYHBytBuf,
                                                                    10000))
                {
                    e.Result = true;
                    return;
                }
                Invoke(progressUpdate, new object[] { ConstantValue.PERCENT_100 });
            }
            backGroundConfig.ReportProgress(ConstantValue.PERCENT_100);
        }

        //処理状況をフォームに反映する
        void backGroundConfig_ProgressChanged(object sender, ProgressChangedEventArgs e) { }

        //バックグラウンド処理の終了処理をする
        void backGroundConfig_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // The Error check must come first: if the worker threw, reading Result throws instead,
            // and the short-circuit avoids that.
            if (e.Error != null || (bool)e.Result)
            {
                IsTransferring = false;
                // On failure the loaded configuration is reset in FsmParam, so ConfigCheck decides
                // whether the config button comes back.
                FsmParam.ResetConfig();
                ButtonEnable(true);
                progressEnd();
                FsmText.ShowErrorMessage(FsmText.ERROR_SPLICER_NOT_READY, "Data Connection");
            }
            else
            {
                IsTransferring = false;
                ButtonEnable(true);
                // On success only the busy flag, buttons and progress bar are reset; no message is
                // shown.
                progressEnd();
            }
        }

        private void InitializeComponent()
        {
            this.pnlMain = new Panel();
            this.label1 = new Label();
            this.btnUnlock = new Button();
            this.txtBoxPW = new TextBox();
            this.btnConfig = new Button();
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.label1);
            this.pnlMain.Controls.Add(this.btnUnlock);
            this.pnlMain.Controls.Add(this.txtBoxPW);
            this.pnlMain.Controls.Add(this.btnConfig);
            this.pnlMain.Location = new Point(12, 12);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new Size(665, 132);
            this.pnlMain.TabIndex = 5;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new Font("Arial", 12F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new Point(196, 18);
            this.label1.Name = "label1";
            this.label1.Size = new Size(78, 19);
            this.label1.TabIndex = 3;
            this.label1.Text = "Keyword";
            // 
            // btnUnlock
            // 
            this.btnUnlock.Enabled = false;
            this.btnUnlock.Location = new Point(3, 14);
            this.btnUnlock.Name = "btnUnlock";
            this.btnUnlock.Size = new Size(187, 31);
            this.btnUnlock.TabIndex = 0;
            this.btnUnlock.Text = "Unlock Password";
            this.btnUnlock.UseVisualStyleBackColor = true;
            // 
            // txtBoxPW
            // 
            this.txtBoxPW.Font = new Font("Arial", 12F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.txtBoxPW.Location = new Point(280, 15);
            this.txtBoxPW.Name = "txtBoxPW";
            this.txtBoxPW.Size = new Size(450, 26);
            this.txtBoxPW.TabIndex = 2;
            // 
            // btnConfig
            // 
            this.btnConfig.Enabled = false;
            this.btnConfig.Location = new Point(3, 51);
            this.btnConfig.Name = "btnConfig";
            this.btnConfig.Size = new Size(187, 31);
            this.btnConfig.TabIndex = 1;
            this.btnConfig.Text = "Send Configuration Code";
            this.btnConfig.UseVisualStyleBackColor = true;
            // 
            // TabpageConfig
            // 
            this.ClientSize = new Size(689, 156);
            this.Controls.Add(this.pnlMain);
            this.Name = "TabFormConfiguration";
            this.Text = "Configuration Code";
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            this.ResumeLayout(false);
        }

    }
}
