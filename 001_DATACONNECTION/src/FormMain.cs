/*
 * Hosts the application's main window: it prepares settings and parameter definitions, builds a
 * fixed-size tab strip from four tab forms, and shows the splicer connection state in a status
 * bar. Connection changes come in through three FsmUSBComm events. An attach starts a one-second
 * timer that polls FsmParam.GetInformation until the splicer answers or the retry budget runs out.
 * Only then does it set FsmUSBComm.isReady and raise the attach event again with true. A detach
 * stops the timer, clears the cached splicer information and resets the status text. Handlers that
 * may run off the UI thread wrap their control updates in Invoke.
 */
using System;
using Microsoft.Win32;
using System.Windows;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;



namespace DATACONNECTION
{
    /// <summary>
    /// Main window; KeyPreview is set in InitializeComponent so the Alt+Shift+P shortcut reaches
    /// FormMain_KeyDown even when a child control has focus.
    /// </summary>
    public class FormMain : Form
    {
        //アプリケーション: 引数定数
        private const string STARTUP_ARGUMENT = "StartupCheck";
        //Timer属性: リトライ回数上限
        private const int USB_MAX_RETRY_COUNT = 30;
        //Timer属性: タイマー間隔
        private const int USB_RETRY_TIMER_INTERVAL = 1000;
        private TabControl tabControl_;
        private Timer attachTimer_;
        /// <summary>
        /// Remaining polls for the current attach; counts down in attachTimer_Tick and goes
        /// negative once the budget is spent.
        /// </summary>
        private int usbRetryCount_;
        /// <summary>
        /// These static delegates are invoked without a null check, so each must be assigned before
        /// its use or the call throws NullReferenceException.
        /// </summary>
        public static DelSetStartup SetStartup;
        public static DelShowSecret ShowSecret;

        private System.ComponentModel.IContainer components = null;
        private StatusStrip statusStrip1;
        private ToolStripStatusLabel lblConnectionStatus;
        private ToolStripStatusLabel lblSplicerInformation;

        //アプリケーション初期化
        private void InitializeApplication()
        {
            // Every start resets the user type to the normal user; the Alt+Shift+P password dialog
            // is the only path shown that leads on to ShowSecret.
            CurrentConfig.userType_ = CurrentConfig.EnUserType.USER_NORMAL;
            FileIO.CreateDirectory();
            IniFile.Create();
            FsmParam.DefineAllParametersFromFile();
        }

        //コンストラクタ
        public FormMain()
        {
            // Runs before InitializeComponent and before the language override below, so the
            // settings file already exists when IniFile.language.value is read.
            InitializeApplication();
             
            InitializeComponent();
            FsmText.OverrideLanguageConfiguration(IniFile.language.value);
            // Wiring as written: the normal-mode event goes to detachOnNormalMode, which acts only
            // on false, while the first-attach event goes to attachOnNormalMode, which starts the
            // polling timer on true.
            FsmUSBComm.AttachUsbOnNormalMode += new DelUsbAttach(detachOnNormalMode);
            FsmUSBComm.AttachUsbFirst += new DelUsbAttach(attachOnNormalMode);
            FsmUSBComm.AttachUsbOnPcugMode += new DelUsbAttach(attachOnUpgradeMode);
            this.Text = FsmText.APPLICATION_NAME_WITH_VERSION;
            this.Resize += new EventHandler(FormMain_Resize);
            this.KeyDown += new KeyEventHandler(FormMain_KeyDown);
            FormClosing += new FormClosingEventHandler(FormMain_FormClosing);
           
            //検出ステータス表示初期化
            lblConnectionStatus.Font = FsmText.FONT_LABEL_DEFAULT;

            //タブ
            tabControl_ = new TabControl();
            tabControl_.SizeMode = TabSizeMode.Fixed;
            tabControl_.Font = FsmText.FONT_TAB_CAPTION;
            // Any tab change clears the live-video flag, so leaving the video tab ends streaming.
            tabControl_.SelectedIndexChanged += new EventHandler(StopLiveVideo);
            Controls.Add(tabControl_);

            //USB接続リトライ
            attachTimer_ = new Timer();
            attachTimer_.Interval = USB_RETRY_TIMER_INTERVAL;
            attachTimer_.Tick += new EventHandler(attachTimer_Tick);

            //タブ表示の追加
            AddMainPanelToTabPage(new TabFormMemory());
            AddMainPanelToTabPage(new TabFormParameter());
            AddMainPanelToTabPage(new TabFormLiveVideo());
            AddMainPanelToTabPage(new TabFormUpgrade(new DelSelectTab(this.SelectTab), new DelCloseMainForm(this.CloseForm)));

            // Element 0 of GetCommandLineArgs is the program path, so the startup marker has to be
            // the first real argument; launched with it, the window starts minimized and
            // SetStartup is called.
            string[] startUpParameters = Environment.GetCommandLineArgs();
            if (startUpParameters.Length >= 2 && startUpParameters[1].Equals(STARTUP_ARGUMENT))
            {
                this.WindowState = FormWindowState.Minimized;
                SetStartup();
            }
            
        }

        //フォーム読み込み
        private void FormMain_Load(object sender, EventArgs e)
        {
            // USB setup needs the window handle, which exists by the time Load runs, so it cannot
            // be done in the constructor.
            FsmUSBComm.Initialize(this.Handle);
            // Called once directly so the tab control is sized before the first user resize; the
            // handler ignores its arguments, so nulls are fine.
            FormMain_Resize(null, null);
            RenewStatus(FsmText.LABEL_DESCONNECT, Color.Gray);
            CleanAfterUpdate();
             
        }

        //SplicerUSB更新後に、更新ファイルを削除する
        private void CleanAfterUpdate()
        {
            const string applicationFolder = @"C:\Elnozo\12Series\DataConnection\";

            try
            {
                // GetFiles returns full paths, so the first test matches any path containing the
                // executable name, while Downloader.exe must match exactly within this folder.
                foreach (var file in System.IO.Directory.GetFiles(applicationFolder))
                {
                    //Downloader,DataConnectionを削除する
                    if (file.IndexOf("DataConnection12.exe") >= 0 || file == applicationFolder + "Downloader.exe")
                    {
                        System.IO.File.Delete(file);
                    }
                }
            }
            catch
            {

            }

            IniFileForUpdate.Create();
            IniFileForUpdate.DeleteAll();
        }

        //スプライサーが接続された時の処理
        private void attachOnNormalMode(bool isAttached)
        {
            // Any timer still running from an earlier attach is stopped first, so two polling
            // sequences never overlap.
            attachTimer_.Stop();
            if (isAttached)
            {
                RenewStatus(FsmText.LABEL_GETTING_INFORMATION, Color.Blue);
                // Retry budget and interval are both reloaded, so every attach gets a fresh
                // 31-attempt window.
                usbRetryCount_ = USB_MAX_RETRY_COUNT;
                attachTimer_.Interval = USB_RETRY_TIMER_INTERVAL;
                attachTimer_.Start();
            }
            else
            {

                FsmUSBComm.isReady = false;
                VersionManager.SetCurrentFirmwareVersion("");

                this.Invoke(new DelTouchControl(() =>
                {
                    RenewStatus(FsmText.LABEL_DESCONNECT , Color.Gray);
                    lblSplicerInformation.Text =  "";
                    Application.DoEvents();
                }));
            }

        }

        //スプライサーが切断された時の処理
        private void detachOnNormalMode(bool isAttached)
        {

            // Only a detach is handled here; an attach on this event is left to the timer path.
            if (isAttached)    return;
           
            attachTimer_.Stop();
            // Cached splicer information is cleared so nothing from the removed device stays
            // displayed or in use.
            FsmParam.ClearInformation();

            FsmUSBComm.isReady = false;
            VersionManager.SetCurrentFirmwareVersion("");

            this.Invoke(new DelTouchControl(() =>
            {
                RenewStatus(FsmText.LABEL_DESCONNECT ,Color.Gray);
                lblSplicerInformation.Text = "";
                Application.DoEvents();
            }));

        }

        //スプライサー接続後情報を取得できなかった時のリトライ処理
        private void attachTimer_Tick(object sender, EventArgs e)
        {
            attachTimer_.Stop();
            // Post-decrement check: with the counter at 0 the test passes and it becomes -1; the
            // next tick sees -1 and reports the connection error without restarting the timer.
            if (usbRetryCount_-- < 0)
            {
                FsmUSBComm.ResetConnection();
                RenewStatus(FsmText.LABEL_ERROR_CONNECTION, Color.Red);
                return;
            }

            // A true result is handled as "not ready yet": the connection is reset and the timer
            // restarted for another poll one interval later.
            if (FsmParam.GetInformation())
            {
                FsmUSBComm.ResetConnection();
                attachTimer_.Start();
                return;
            }

            VersionManager.SetModelName(FsmParam.modelName);
            VersionManager.SetCurrentFirmwareVersion(FsmParam.firmVersion);
            // When CheckNewDefinition returns true for this model and firmware, the initial
            // parameter values are refreshed from the splicer before the form reports it as
            // connected.
            if (FsmParam.CheckNewDefinition(VersionManager.modelName, VersionManager.currentFirmwareVersion))
            {
                FsmParam.UpdateInitialValuesFromSplicer(VersionManager.modelName);
            }
            
            this.Invoke(new DelTouchControl(() =>
            {
                string splicerStatus = FsmText.FormatSplicerInforomation(FsmParam.modelName, FsmParam.firmVersion, FsmParam.serialNum);
                RenewStatus(FsmText.LABEL_CONNECT + "      " + splicerStatus, Color.Blue);
                Application.DoEvents();
            }));

            // isReady is set before the event is raised, so handlers of the attach event already
            // see the flag as true.
            FsmUSBComm.isReady = true;
            FsmUSBComm.RaiseAttachAndDetachEvent(true);
        }

        //アップグレードモードに接続した時の処理
        private void attachOnUpgradeMode(bool isAttached)
        {
            this.Invoke(new DelTouchControl(() =>
            {
                if (isAttached)
                {
                    RenewStatus(FsmText.LABEL_CONNECT_UPGRADE_MODE, Color.Blue);

                }
                else
                {
                    RenewStatus(FsmText.LABEL_DESCONNECT, Color.Gray);
                }    
            }));
            // In upgrade mode there is no polling; readiness simply follows the attach state.
            FsmUSBComm.isReady = isAttached;     
            Application.DoEvents();
        }

        //フォームサイズ変更時
        public void FormMain_Resize(object sender, EventArgs e)
        {
            tabControl_.Location = new System.Drawing.Point(2, 2);
            // Leaves a margin for the window border and status strip; for example a width of 1032
            // gives a 1020-wide tab control, and with four tabs each header is (1020 - 4) / 4 =
            // 254 pixels wide.
            tabControl_.Size = this.Size + new System.Drawing.Size(-12, -54);
            // Guards the division when no tab page has been added yet.
            if (tabControl_.TabCount != 0)
            {
                tabControl_.ItemSize = new System.Drawing.Size((tabControl_.Width - 4) / tabControl_.TabCount, 28);
            }
        }

        //タブを選択させる
        private void SelectTab(TabPage tabpage)
        {
            this.Invoke(new DelTouchControl(() =>
            {
                tabControl_.SelectedTab = tabpage;
            }));
        }

        //アプリケーションを終了させる
        private void CloseForm()
        {
            this.Invoke(new DelTouchControl(() =>
            {
                Close();
            }));
        }

        //タブの選択を制限する
        private void LockTabSelect(bool islocked)
        {
            tabControl_.Enabled = !islocked;
        }

        //Alt+Shift+Pが押された時の処理
        private void FormMain_KeyDown(object sender, KeyEventArgs e)
        {

            if (!e.Alt || !e.Shift ||  !e.KeyCode.Equals(Keys.P))
            {
                return;
            }

            //すでにログインしている場合は、パスワードnチェックはしない
            if (CurrentConfig.userType_.Equals(CurrentConfig.EnUserType.USER_AGENT))
            {
                return;
            }

            ShowPasswordForm();
        }

        //（販売用）構成情報初期化、整定値表示可能パネルの呼出（パスワードチェックあり）
        private void ShowPasswordForm()
        {
            FormPassword form = new FormPassword();
            if (form.ShowDialog().Equals(DialogResult.OK))
            {
                ShowSecret();
            }                      

        }

        //ライブ映像開始中は、タブ切り替えができないようにする
        private void StopLiveVideo(object sender, EventArgs e)
        {
            FsmUSBComm.isVideoOn = false;
        }

        public void AddMainPanelToTabPage(Form form)
        {
            // The cast throws InvalidCastException if the form does not implement ITabPanel; every
            // form passed in must supply its mainPanel.
            TabPageForTabWindow newTabPage = new TabPageForTabWindow(form.Text, ((ITabPanel)form).mainPanel);

            // The panel reference is the identity key: adding a form whose panel is already hosted
            // is silently ignored.
            foreach (TabPageForTabWindow tabPage in tabControl_.TabPages)
            {
                if (newTabPage.mainPanel == tabPage.mainPanel)
                {
                    return;
                }
            }

            // Showing the form once, minimized, fires its Load before it is hidden; its panel is
            // then moved into the tab page, so the form itself stays invisible while its controls
            // live in the tab.
            form.WindowState = FormWindowState.Minimized;
            form.Show();
            form.Visible = false;
            newTabPage.BorderStyle = BorderStyle.None;
            form.Controls.Remove(newTabPage.mainPanel);
            newTabPage.mainPanel.Dock = DockStyle.Fill;
            newTabPage.Controls.Add(newTabPage.mainPanel);
            ((ITabPanel)form).tabPage = newTabPage;
            tabControl_.TabPages.Add(newTabPage);

        }

        //フォーム終了時の処理
        void FormMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            // While an upgrade runs, closing is refused with a message.
            if (CurrentConfig.isDoingUpgrade)
            {
                FsmText.ShowInformationMessage(FsmText.MESSAGE_UPGRADING, "Data Connection");
                e.Cancel = true;
            }

            // Any cancel, from this handler or another, also skips USB shutdown, so the connection
            // stays alive while the form stays open.
            if (e.Cancel) return;

            FsmUSBComm.Uninitialize();
        }

        //ステータスステータス更新
        private void RenewStatus( string statusLabel, object labelColor = null)
        {
            lblConnectionStatus.Text = statusLabel;

            // Only a boxed Color changes the text color; null or any other type keeps the current
            // color.
            if ((labelColor != null) && (labelColor.GetType() == typeof(Color)))
            {
                lblConnectionStatus.ForeColor = (Color)labelColor;
            }

            return;
        }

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMain));
            this.statusStrip1 = new StatusStrip();
            this.lblConnectionStatus = new ToolStripStatusLabel();
            this.lblSplicerInformation = new ToolStripStatusLabel();
            this.statusStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new ToolStripItem[] {
            this.lblConnectionStatus,
            this.lblSplicerInformation});
            this.statusStrip1.Location = new System.Drawing.Point(0, 671);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Padding = new Padding(1, 0, 16, 0);
            this.statusStrip1.Size = new System.Drawing.Size(1016, 22);
            this.statusStrip1.TabIndex = 3;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // lblConnectionStatus
            // 
            this.lblConnectionStatus.Font = new Font("Arial", 9.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.lblConnectionStatus.Name = "lblConnectionStatus";
            this.lblConnectionStatus.Size = new System.Drawing.Size(109, 17);
            this.lblConnectionStatus.Text = "DISCONNECTED";
            this.lblConnectionStatus.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblSplicerInformation
            // 
            this.lblSplicerInformation.Font = new Font("Arial", 9.75F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblSplicerInformation.ForeColor = Color.Blue;
            this.lblSplicerInformation.Name = "lblSplicerInformation";
            this.lblSplicerInformation.Size = new System.Drawing.Size(0, 17);
            this.lblSplicerInformation.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // FormMain
            // 
            this.AutoScaleDimensions = new SizeF(7F, 15F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.BackColor = SystemColors.ControlLight;
            this.ClientSize = new System.Drawing.Size(1016, 693);
            this.Controls.Add(this.statusStrip1);
            this.Font = new Font("Arial", 9F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.IsMdiContainer = true;
            this.KeyPreview = true;
            this.Margin = new Padding(3, 4, 3, 4);
            this.Name = "FormMain";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Data Connection";
            this.Load += new EventHandler(this.FormMain_Load);
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Tab page that remembers the panel it hosts, so AddMainPanelToTabPage can spot duplicates
        /// by panel reference.
        /// </summary>
        private class TabPageForTabWindow : TabPage
        {
            private Panel mainPanel_;
            public Panel mainPanel { get { return mainPanel_; } }

            public TabPageForTabWindow(string title, Panel _mainPanel)
                : base(title)
            {
                mainPanel_ = _mainPanel;
            }
        }
    }
}
