/*
 * Hosts the splice, heater and utility parameter pages, plus a config page added on request, above
 * five buttons that act on all pages at once. Download All and Upload All advance one page per
 * completion callback, with chainStep as the shared position; Download All ends with a worker that
 * reads eight config blocks over USB into FsmParam buffers. Save All joins the identity header,
 * each complete page's text and the hex config blocks into NUL-tagged ASCII, GZip-compresses it
 * and writes a file, and Load All splits such a file back by tag. Button states are recomputed
 * after every operation, and a user close only hides the form.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Collections;

namespace DATACONNECTION
{
    public partial class TabFormParameter : Form, ITabPanel, IProgressBar
    {
        /// <summary>
        /// Filter for the Load All dialog when no model name is known from the splicer. Both
        /// patterns sit in one string separated by a semicolon, so the dialog shows either kind of
        /// file.
        /// </summary>
        private const string EXTENTION_FOR_ALL = "*.12s;*.12r";

        /// <summary>
        /// Created in code rather than by the designer. Its position, size and fixed tab item size
        /// are all set in panelMain_Resize.
        /// </summary>
        private System.Windows.Forms.TabControl TabWindow;

        // Window Construction
        private TabPageParameter FrmSpliceMode;
        /// <summary>
        /// Each of the three parameter pages is linked through AddTabPage, so their completion
        /// events drive the Download All and Upload All chains.
        /// </summary>
        private TabPageParameter FrmHeaterMode;        
        private TabPageParameter FrmUtility;
        /// <summary>
        /// Built in the constructor but placed in the tab control only when ShowConfigTab runs.
        /// ButtonEnable still reaches it, and the config workers enable or disable its btnConfig,
        /// even while it is not shown.
        /// </summary>
        private TabpageConfig FrmConfig;
        /// <summary>
        /// Save, Load and config-download workers all report into Background_ProgressChanged. The
        /// config worker is started both by the last step of Download All and by btnConfig.
        /// </summary>
        private System.ComponentModel.BackgroundWorker BackgroundSave;
        private System.ComponentModel.BackgroundWorker BackgroundLoad;
        private System.ComponentModel.BackgroundWorker BackgroundConfigDown;

        /// <summary>
        /// Firmver, Model_, Serial and Locale_ form the identity written into the information
        /// header of a saved file. They are refreshed from the splicer by the config download and
        /// overwritten from the header by Load All.
        /// </summary>
        private string Firmver;
        private string Model_;
        private string Serial;
        private string Locale_;
        /// <summary>
        /// Set true by the save worker only after e.Result holds the encoded text. The completion
        /// handler relies on it because the worker's early returns leave no Result.
        /// </summary>
        private bool isCompleted;
        /// <summary>
        /// Order matters for panelDownloadUpload_Resize, which lines the buttons up from index 0 at
        /// the left to index 4 at the right.
        /// </summary>
        private Button[] buttons_;
        
        /// <summary>
        /// Read-only view of Locale_. It is set through SetLocale, the config download or a loaded
        /// file.
        /// </summary>
        public string Locale
        {
            get { return Locale_; }
        }

        public void SetLocale(string locale)
        {
            Locale_ = locale;
        }

        public void SetModel(string model)
        {
            Model_ = model;
        }

        private System.Windows.Forms.TabPage tabPage_;
        /// <summary>
        /// Position in the Download All or Upload All chain. Both chains share it, so they reset it
        /// to 0 when they start and when they finish.
        /// </summary>
        private int chainStep = 0;
        private int childrenIndex;
        /// <summary>
        /// Chosen by a file dialog on the UI thread before a worker starts. The save and load
        /// workers and their completion handlers read it later.
        /// </summary>
        private string saveloadFileName;
        /// <summary>
        /// Holds every page registered through CreateLinkForFormParameters or
        /// CreateLinkForFormConfig. ButtonEnableOfParent scans it for page data, and MyChildren
        /// exposes it.
        /// </summary>
        private ArrayList _MyChildren = new ArrayList();

        public TabFormParameter()
        {            
            // Must run first, because the designer creates the panels and buttons that the rest of
            // the constructor configures.
            InitializeComponent();

            //Caption
            this.Text = FsmText.TAB_CAPTION_SETTING;

            // main control TabControl
            Load += new EventHandler(TabFormParameter_Load);
            // Added to panelMain after the designer's controls. Its layout waits for the first
            // panelMain_Resize call.
            TabWindow = new TabControl();
            TabWindow.SizeMode = TabSizeMode.Fixed;
            // Changing tabs re-runs the layout so the tab control and button row are placed again.
            TabWindow.SelectedIndexChanged += new EventHandler(TabWindow_SelectedIndexChanged);
            panelMain.Controls.Add(TabWindow);

            // Download, Upload Button
            btnDownloadAll.Text = FsmText.BUTTON_DOWNLOAD_ALL;
            btnUploadAll.Text = FsmText.BUTTON_UPLOAD_ALL;
            btnSaveAll.Text = FsmText.BUTTON_SAVE_ALL;
            btnLoadAll.Text = FsmText.BUTTON_OPEN_ALL;            
            btnExcelAll.Text = FsmText.BUTTON_EXCEL;

            // These five buttons are the ones ButtonEnableOfParent switches together and
            // panelDownloadUpload_Resize lays out.
            buttons_ = new Button[5];
            buttons_[0] = btnUploadAll;
            buttons_[1] = btnDownloadAll;
            buttons_[2] = btnLoadAll;
            buttons_[3] = btnSaveAll;            
            buttons_[4] = btnExcelAll;

            // Set the button font
            foreach (Button b in buttons_)
            {
                // Replaces the font the designer set, so every button in the row uses the common
                // default button font.
                b.Font = FsmText.FONT_BUTTON_DEFAULT;
            }

            // Panel Resize event
            panelMain.Resize += new EventHandler(panelMain_Resize);
            // Fires when panelMain_Resize changes this panel's size, so the buttons follow each
            // relayout of the main panel.
            panelDownloadUpload.Resize += new EventHandler(panelDownloadUpload_Resize);

            // Download, Upload Click Event
            btnDownloadAll.Click += new EventHandler(buttonDownloadAll_Click);
            btnUploadAll.Click += new EventHandler(buttonUploadAll_Click);
            btnSaveAll.Click += new EventHandler(buttonSave_Click);
            btnLoadAll.Click += new EventHandler(buttonLoad_Click);
            btnExcelAll.Click += new EventHandler(btnExcelAll_Click);

            // btnConfig is created hidden and disabled by the designer. Its click handler
            // alternates between a config download and a save.
            btnConfig.Click += new EventHandler(btnConfig_Click);

            // Auth Event 
            FsmUSBComm.AttachUsbOnNormalMode += new DelUsbAttach(AttachOnNormalMode);

            // Splice TabPage            
            FrmSpliceMode = new TabPageParameter(FsmText.TAB_CAPTION_SPLICE_MODE, "SPL", this);
            // A page can request a state for the parent's five buttons through this event, which
            // ButtonEnableOfParent handles with its usual rules.
            FrmSpliceMode.enableParentButtons += new DelEnableButtons(ButtonEnableOfParent);            
            // Links the completion events before adding, so each page can call back into the chain
            // handlers as soon as it is shown.
            AddTabPage(FrmSpliceMode);

            // Heater TabPage
            FrmHeaterMode = new TabPageParameter(FsmText.TAB_CAPTION_HEAT_MODE, "HEAT", this);
            FrmHeaterMode.enableParentButtons += new DelEnableButtons(ButtonEnableOfParent);            
            AddTabPage(FrmHeaterMode);

            // Utility TabPage
            FrmUtility = new TabPageParameter(FsmText.TAB_CAPTION_UTILITY, "UTY", this);
            FrmUtility.enableParentButtons += new DelEnableButtons(ButtonEnableOfParent);
            AddTabPage(FrmUtility);

            // Config Tab
            FrmConfig = new TabpageConfig(this);
            // The config page stays out of the tab control until FormMain raises ShowSecret, which
            // makes ShowConfigTab add it.
            FormMain.ShowSecret += new DelShowSecret(ShowConfigTab);

            // Background for Save
            BackgroundSave = new System.ComponentModel.BackgroundWorker();
            // DoWork runs on a pool thread. ProgressChanged and RunWorkerCompleted come back to
            // the UI thread, because the worker is created here on that thread.
            BackgroundSave.DoWork += new System.ComponentModel.DoWorkEventHandler(BackgroundSave_DoWork);
            BackgroundSave.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(Background_ProgressChanged);
            BackgroundSave.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(BackgroundSave_RunWorkerCompleted);

            // Background Event for Load
            BackgroundLoad = new System.ComponentModel.BackgroundWorker();
            BackgroundLoad.DoWork += new System.ComponentModel.DoWorkEventHandler(BackgroundLoad_DoWork);
            BackgroundLoad.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(Background_ProgressChanged);
            BackgroundLoad.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(BackgroundLoad_RunWorkerCompleted);

            // Background Event for ConfigDown
            BackgroundConfigDown = new System.ComponentModel.BackgroundWorker();
            BackgroundConfigDown.DoWork += new System.ComponentModel.DoWorkEventHandler(BackgroundConfigDown_DoWork);
            BackgroundConfigDown.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(Background_ProgressChanged);
            BackgroundConfigDown.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(BackgroundConfigDown_RunWorkerCompleted);
            
            // Default range is 0 to 100, matching the percentages the workers report.
            // ProgressBarStart may replace this range.
            toolStripProgressBar1.Minimum = 0;
            toolStripProgressBar1.Maximum = ConstantValue.PERCENT_100;
        }

        /// <summary>
        /// Re-runs the layout after the tab selection changes, as the comment on TabWindow
        /// describes.
        /// </summary>
        private void TabWindow_SelectedIndexChanged(object sender, EventArgs e)
        {
            panelMain_Resize(null, null);
        }

        /// <summary>
        /// This is the Load handler hooked in the constructor. It performs the first layout once
        /// the form has been sized.
        /// </summary>
        private void TabFormParameter_Load(object sender, EventArgs e)
        {
            panelMain_Resize(null, null);
        }

        /// <summary>
        /// Registers the page as a child and hooks its completion events, then shows it.
        /// _MyChildren therefore follows the order of the tabs.
        /// </summary>
        private void AddTabPage(TabPageParameter tabPage)
        {
            CreateLinkForFormParameters(tabPage);
            TabWindow.TabPages.Add(tabPage);
        }

        /// <summary>
        /// The config page gets a caption and a place in _MyChildren, but no chain handler of this
        /// form is attached to it. Download All reaches the config data through
        /// BackgroundConfigDown instead.
        /// </summary>
        private void AddConfigTabPage(TabpageConfig configTab)
        {
            CreateLinkForFormConfig(configTab, FsmText.TAB_CAPTION_CONFIG_CODE);
            TabWindow.TabPages.Add(configTab);
        }

        /// <summary>
        /// Adds the config page and lays out again so the new tab is sized with the others.
        /// </summary>
        public void ShowConfigTab()
        {
            AddConfigTabPage(FrmConfig);
            panelMain_Resize(null, null);
        }

        /// <summary>
        /// 폼 리포지션
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void panelMain_Resize(object sender, EventArgs e)
        {
            // Starts 28 pixels down and is 100 pixels shorter than the panel. With the designer's
            // 814 by 444 panel, the tab control becomes 814 by 344 at (0, 28), so its bottom edge
            // lies at 372.
            TabWindow.Location = new Point(0, 28);
            TabWindow.Size = panelMain.Size + new Size(0, -100);

            panelDownloadUpload.Visible = true;
            // Places the button row 6 pixels below the tab control and 4 pixels further left. For
            // the example above, the row sits at (-4, 378).
            panelDownloadUpload.Location = new Point(TabWindow.Left - 4, TabWindow.Bottom + 6);
            // Setting a new size raises panelDownloadUpload.Resize when the size actually changes,
            // and that handler lays out the five buttons.
            panelDownloadUpload.Size = new Size(TabWindow.Width, 36);
            // With TabSizeMode.Fixed every tab header gets this size, whatever its caption length.
            TabWindow.ItemSize = new Size(200, 28);
        }

        /// <summary>
        /// 폼 리포지션
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void panelDownloadUpload_Resize(object sender, EventArgs e)
        {
            // Every button is 180 pixels wide and 2 pixels shorter than the row. A 36-pixel row
            // therefore gives 180 by 34 buttons.
            Size size = new Size(180, panelDownloadUpload.Height);

            for (int k = 0; k < buttons_.Length; k++)
            {
                buttons_[k].Size =  size + new Size(0, -2);
                // Buttons are right-aligned on a 184-pixel pitch, which is a 180-pixel width plus
                // a 4-pixel gap. With the row's Right at 810, index 4 starts at 626 and index 3 at
                // 442.
                buttons_[k].Location = new Point(panelDownloadUpload.Right - (size.Width + 4) * (buttons_.Length - k), 1);
            }
        }
        /// <summary>
        /// The Tag selects the action, not the Text: only the exact tag "Configuration" starts a
        /// config download; any other tag saves to file. The two alternate click by click.
        /// </summary>
        private void btnConfig_Click(object sender, EventArgs e)
        {
            if ((string)btnConfig.Tag == "Configuration")
            {
                btnConfig.Text = "Save";
                btnConfig.Tag = "Save";
                BackgroundConfigDown.RunWorkerAsync();
            }
            else
            {
                btnConfig.Text = "Configuration";
                btnConfig.Tag = "Configuration";
                buttonSave_Click(null, null);
            }
        }
        #region "ITabPanel Members"

        /// <summary>
        /// Part of ITabPanel. It is only stored here for callers to set and read.
        /// </summary>
        public bool IsShown { get; set; }

        public Panel mainPanel
        {            
            get { return panelMain; }
        }

        public TabPage tabPage
        {
            set { tabPage_ = value; }
        }

        public Control[] MyChildren
        {
            // Builds a new array on each call, while its elements are the live page controls.
            get { return (Control[])_MyChildren.ToArray(typeof(Control)); }
        }

        #endregion

        #region IProgressBar 멤버

        /// <summary>
        /// Sets Minimum and Maximum before Value, because a Value outside the current range throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        public void ProgressBarStart(int startValue, int endValue, string state)
        {
            toolStripProgressBar1.Minimum = startValue;
            toolStripProgressBar1.Maximum = endValue;
            toolStripProgressBar1.Enabled = true;
            toolStripProgressBar1.Value = startValue;
            toolStripStatusLabel1.Text = state;
        }        

        /// <summary>
        /// Refresh repaints the form at once, so progress shows even when the UI thread is busy in
        /// a long synchronous step.
        /// </summary>
        public int ProgressBarValue
        {
            get { return toolStripProgressBar1.Value; }
            set 
            { 
                toolStripProgressBar1.Value = value;
                this.Refresh();
            }
        }

        /// <summary>
        /// Same effect as the ProgressBarValue setter. The value must lie within the range set by
        /// ProgressBarStart.
        /// </summary>
        public void ProgressBarUpdate(int value)
        {            
            toolStripProgressBar1.Value = value;
            this.Refresh();
        }

        /// <summary>
        /// Enabled is cleared first. If ProgressBarStart set a positive Minimum, setting Value to 0
        /// throws, the status label is then left unchanged, and the exception is swallowed.
        /// </summary>
        public void ProgressBarEnd()
        {
            try
            {
                toolStripProgressBar1.Enabled = false;
                toolStripProgressBar1.Value = 0;
                toolStripStatusLabel1.Text = " " + FsmText.STATUS_COMPLETE;
            }
            catch { }
        }

        #endregion
        

        /// <summary>
        /// Disabling or enabling the pages and the config page comes first. The parent's own
        /// buttons follow last, so their data, config and USB rules decide the final state of the
        /// row.
        /// </summary>
        public void ButtonEnable(bool enable)
        {
            if (enable)
            {
                FrmSpliceMode.enableButtonsFromParent();
                FrmHeaterMode.enableButtonsFromParent();
                FrmUtility.enableButtonsFromParent();
            }
            else
            {
                FrmSpliceMode.disableButtonsFromParent();
                FrmHeaterMode.disableButtonsFromParent();
                FrmUtility.disableButtonsFromParent();
            }

            FrmConfig.ButtonEnable(enable);
            ButtonEnableOfParent(enable);
        }

        /// <summary>
        /// Disabling switches off all five buttons with no further checks. Enabling switches them
        /// on and then takes back those the current state does not allow.
        /// </summary>
        public void ButtonEnableOfParent(bool enable)
        {
            foreach (Button b in buttons_)
            {
                b.Enabled = enable;
            }            

            if (enable)
            {
                // Enabling traces: with no page complete, Save, Excel and Upload go off; with data
                // but no valid config, a non-agent user loses Save and Excel; with no USB
                // attachment, Download and Upload go off. Load All stays on in every case.
                bool isDataCompleted = false;

                foreach (Control control in _MyChildren)
                {
                    // An exact type comparison, so only TabPageParameter instances count. The
                    // config page never counts.
                    if (control.GetType() == typeof(TabPageParameter))
                    {
                        // An OR across the pages, so one complete page is enough to count as
                        // having data.
                        isDataCompleted = (isDataCompleted || ((TabPageParameter)control).DataCompleted);
                    }
                }

                if (!isDataCompleted)
                {
                    btnSaveAll.Enabled = false;
                    btnExcelAll.Enabled = false;
                    btnUploadAll.Enabled = false;
                }
                else if (CurrentConfig.userType_ != CurrentConfig.EnUserType.USER_AGENT)
                {
                    if (!FsmParam.ConfigCheck())
                    {
                        btnSaveAll.Enabled = false;
                        btnExcelAll.Enabled = false;
                    }
                }

                if (!FsmUSBComm.isAttached)
                {
                    btnDownloadAll.Enabled = false;
                    btnUploadAll.Enabled = false;
                }
            }
        }

        /// <summary>
        /// Ignores its argument and recomputes the whole row with enable set true. The attached
        /// state is read from FsmUSBComm.isAttached.
        /// </summary>
        public void AttachOnNormalMode(bool isAttached)
        {
            ButtonEnableOfParent(true);
        }

        void CreateLinkForFormParameters(TabPageParameter tabPage)
        {
            // Both events feed the chain handlers below. The page passes false to request the next
            // step and true to end the chain.
            tabPage.DownloadCompleated += new TabPageParameter.CompleatedThread(frm_DownloadCompleated);
            tabPage.UploadCompleated += new TabPageParameter.CompleatedThread(frm_UploadCompleated);
            _MyChildren.Add(tabPage);
        }

        void CreateLinkForFormConfig(TabpageConfig tabPage, string title)
        {
            tabPage.Text = title;
            tabPage.DownloadCompleated += null;
            tabPage.UploadCompleated += null;            
            _MyChildren.Add(tabPage);
        }       

        /// <summary>
        /// Empty designer-hooked Load handler. The layout on load is done by TabFormParameter_Load.
        /// </summary>
        private void TabFormParameterSetting_Load(object sender, EventArgs e)
        {            

        }

        private void Background_ProgressChanged(object sender, System.ComponentModel.ProgressChangedEventArgs e)
        {
            // The reported percentage must fall within the current Minimum and Maximum, or setting
            // Value throws.
            toolStripProgressBar1.Value = e.ProgressPercentage;
        }

        // Get All Parameter
        private void buttonDownloadAll_Click(object sender, EventArgs e)
        {
            // Opens the USB transfer before the chain starts. The last step's completion handler,
            // or a finishing callback, closes it again.
            FsmUSBComm.StartTransfer();
            ButtonEnable(false);
            chainStep = 0;
            // Starts the chain by calling the callback directly with false, which triggers step 0.
            frm_DownloadCompleated(false);
        }

        /// <summary>
        /// Trace with steps starting at 0: step 0 downloads the splice page, then each false
        /// callback moves on to heater, utility and finally the config worker, with chainStep
        /// ending at 4. The config worker's completion handler closes the transfer and restores the
        /// buttons; this method is not called again for that step.
        /// </summary>
        void frm_DownloadCompleated(bool finished)
        {
            if (finished)//Compleated
            {
                chainStep = 0;
                FsmUSBComm.EndTransfer();
                ButtonEnable(true);
                ProgressBarEnd();
            }
            else
            {
                ButtonEnable(false);
                switch (chainStep)
                {
                    case 0: FrmSpliceMode.ClickDownload(true); break;
                    case 1: FrmHeaterMode.ClickDownload(true); break;
                    case 2: FrmUtility.ClickDownload(true); break;
                    case 3: BackgroundConfigDown.RunWorkerAsync(); break;
                }
                chainStep++;
            }
        }

        // Set All Parameter
        private void buttonUploadAll_Click(object sender, EventArgs e)
        {
            // The model reported by the splicer must equal the model of the data held in this
            // form, whether it was downloaded or loaded from a file. A mismatch stops the upload
            // before anything is sent.
            if (FsmParam.modelName != Model_)
            {
                FsmText.ShowErrorMessage(FsmText.ERROR_DIFFERENT_MODEL, "Data Connection");
                return;
            }

            // The user must confirm that the splicer's settings will be overwritten. Declining
            // leaves the transfer unopened.
            if (!FsmText.ShowQuestionMessage(FsmText.MESSAGE_OVERWRITE_SPLICER_SETTINGS, "Data Connection"))
            {
                return;
            }

            // The buttons are not disabled here; the first call to frm_UploadCompleated does that.
            FsmUSBComm.StartTransfer();
            chainStep = 0;
            frm_UploadCompleated(false);
        }

        /// <summary>
        /// Drives Upload All one step per callback: the three tabs in turn, then step 3 ends the
        /// transfer. Config blocks are not uploaded. A true argument (a tab failed) goes straight to
        /// step 3.
        /// </summary>
        void frm_UploadCompleated(bool finished)
        {
            if (finished)
                chainStep = 3;
            ButtonEnable(false);
            // Post-increment, so each case runs with the old value of chainStep while the next
            // callback already sees the following step.
            switch (chainStep++)
            {                
                case 0: FrmSpliceMode.ClickUpload(true); break;
                case 1: FrmHeaterMode.ClickUpload(true); break;
                case 2: FrmUtility.ClickUpload(true); break;                
                // Resets chainStep for the next chain before the transfer is closed and the
                // buttons are restored.
                case 3: chainStep = 0;                        
                        FsmUSBComm.EndTransfer(); 
                        ButtonEnable(true);
                        //Set Splice data... splice, Herter ... done.    
                        break;
            }
        }

        private void BackgroundConfigDown_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            int i = 0;
            // Integer division across the configured block counts. If the sum were 8, each block
            // would add 12 and the bar would reach 96; the final ReportProgress then sets it to
            // 100.
            int progressStep = ConstantValue.PERCENT_100 / (StateConfig.SECRET + StateConfig.FLUID + StateConfig.LENS_COMP_XM + StateConfig.LENS_COMP_XL + StateConfig.LENS_COMP_XH + StateConfig.LENS_COMP_YM + StateConfig.LENS_COMP_YL + StateConfig.LENS_COMP_YH);
            BackgroundConfigDown.WorkerReportsProgress = true;
            // Progress controls belong to the UI thread, so this worker thread updates them
            // through Invoke.
            this.Invoke(new Action<int, int, string>(ProgressBarStart), 0, ConstantValue.PERCENT_100, "Configuration");

            // Specification
            if (FsmParam.GetInformation())
            {
                // Any non-null Result counts as failure in
                // BackgroundConfigDown_RunWorkerCompleted. The success path leaves Result unset.
                e.Result = true;
                return;
            }

            // The identity is taken from the splicer before any block is fetched, so a later Save
            // All writes these values even if a block fails.
            Model_ = FsmParam.modelName;
            Firmver = FsmParam.firmVersion;
            Serial = FsmParam.serialNum;
            Locale_ = FsmParam.locale;

            // Called here before the fetch, and again by SetBytBuf whenever a block fails.
            FsmParam.ResetConfig();

            // Blocks come in a fixed order: secret, fluid, then lens compensation X at levels M, L
            // and H, and Y at the same three levels. The first failure ends the worker.
            if (!SetBytBuf(FsmCommand.GET_CONFIG_SECRET, ref FsmParam.SecretBytBuf, FsmConst.DATA_SIZE_SECRET))
            {
                e.Result = true;
                return;
            }
            this.Invoke(new Action<int>(ProgressBarUpdate), (++i) * progressStep);

            if (!SetBytBuf(FsmCommand.GET_CONFIG_FLUID, ref FsmParam.FluidBytBuf, FsmConst.DATA_SIZE_FLUID))
            {
                e.Result = true;
                return;
            }
            this.Invoke(new Action<int>(ProgressBarUpdate), (++i) * progressStep);

            // 렌즈얼라이먼트
            string w = FsmCommand.GET_OFFSETCOMP;
            // Each command is GET_OFFSETCOMP, an axis and a level joined by "|". The same pattern
            // repeats for all six combinations.
            if (!SetBytBuf(w + "|" + FsmParam.X + "|" + FsmParam.LensCompM, ref FsmParam.LensCompXMBytBuf, FsmConst.DATA_SIZE_LENS_COMP))
            {
                e.Result = true;
                return;
            }
            this.Invoke(new Action<int>(ProgressBarUpdate), (++i) * progressStep);
                        
            if (!SetBytBuf(w + "|" + FsmParam.X + "|" + FsmParam.LensCompL, ref FsmParam.LensCompXLBytBuf, FsmConst.DATA_SIZE_LENS_COMP))
            {
                e.Result = true;
                return;
            }
            this.Invoke(new Action<int>(ProgressBarUpdate), (++i) * progressStep);
                        
            if (!SetBytBuf(w + "|" + FsmParam.X + "|" + FsmParam.LensCompH, ref FsmParam.LensCompXHBytBuf, FsmConst.DATA_SIZE_LENS_COMP))
            {
                e.Result = true;
                return;
            }
            this.Invoke(new Action<int>(ProgressBarUpdate), (++i) * progressStep);
                        
            if (!SetBytBuf(w + "|" + FsmParam.Y + "|" + FsmParam.LensCompM, ref FsmParam.LensCompYMBytBuf, FsmConst.DATA_SIZE_LENS_COMP))
            {
                e.Result = true;
                return;
            }
            this.Invoke(new Action<int>(ProgressBarUpdate), (++i) * progressStep);
                        
            if (!SetBytBuf(w + "|" + FsmParam.Y + "|" + FsmParam.LensCompL, ref FsmParam.LensCompYLBytBuf, FsmConst.DATA_SIZE_LENS_COMP))
            {
                e.Result = true;
                return;
            }
            this.Invoke(new Action<int>(ProgressBarUpdate), (++i) * progressStep);
                        
            if (!SetBytBuf(w + "|" + FsmParam.Y + "|" + FsmParam.LensCompH, ref FsmParam.LensCompYHBytBuf, FsmConst.DATA_SIZE_LENS_COMP))
            {
                e.Result = true;
                return;
            }
            this.Invoke(new Action<int>(ProgressBarUpdate), (++i) * progressStep);
                        
            // ReportProgress is allowed only because WorkerReportsProgress was set true at the
            // start; otherwise it throws InvalidOperationException.
            BackgroundConfigDown.ReportProgress(ConstantValue.PERCENT_100);
        }        

        private bool SetBytBuf(string cmd, ref byte[] buffer, int size)
        {
            // Waits for a reply with a timeout argument of 5000 and accepts one reply of any
            // length.
            byte[] receive_buffer = FsmUSBComm.SendTextAndReceiveFlexibleBinary(cmd, 5000);

            // A missing reply, or a reply of any length other than the expected size, fails the
            // block. One byte too many or too few is enough.
            if (receive_buffer == null
                || receive_buffer.Length != size)
            {
                FsmParam.ResetConfig();
                // This runs on the worker thread, so the config page's button is disabled through
                // Invoke.
                this.Invoke(new DelTouchControl(() => { FrmConfig.btnConfig.Enabled = false; }));
                return false;
            }

            // Stores a fresh array through the ref parameter, which replaces the FsmParam buffer
            // the caller passed.
            buffer = new byte[size];
            System.Array.Copy(receive_buffer, buffer, size);
            return true;        
        }

        private void DelConfigDownProgressChanged(int i)
        {
            BackgroundConfigDown.ReportProgress(i);
        }

        private void BackgroundConfigDown_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            // Both a thrown exception and a set Result count as failure. Only the success path
            // enables the config page's button.
            if(e.Error != null || e.Result != null)
            {
                FsmText.ShowErrorMessage(FsmText.ERROR_SPLICER_NOT_READY, "Data Connection");
                FsmUSBComm.EndTransfer();
                ButtonEnable(true);
                ProgressBarEnd();
            }
            else
            {
                FrmConfig.btnConfig.Enabled = true;
                FsmUSBComm.EndTransfer();
                ButtonEnable(true);
                ProgressBarEnd();
            }
        }


        /// <summary>
        /// Called from the Save All button and from btnConfig with null arguments. It builds the
        /// dialog filter from Model_, so a model of "ABC" gives "*.abc".
        /// </summary>
        public void buttonSave_Click(object sender, EventArgs e)
        {
            // Get file name
            saveloadFileName = FileIO.SaveFile("*." + Model_.ToLower(), SavedConfiguration.DirectorySetting);
            // A null file name ends the click with nothing saved.
            if (saveloadFileName == null)
            {
                return;
            }
            // Remembers the folder before the overwrite question, so the folder is kept even if
            // the user cancels.
            SavedConfiguration.DirectorySetting = System.IO.Path.GetDirectoryName(saveloadFileName);

            if (System.IO.File.Exists(saveloadFileName))
            {
                // Only Cancel aborts here; any other dialog result goes on to overwrite the file.
                if (FsmText.ShowOverwriteDialog("\"" + saveloadFileName + "\"") == DialogResult.Cancel)
                {
                    return;
                }
            }

            // 저장 시킨다.
            BackgroundSave.RunWorkerAsync();
        }

        private void BackgroundSave_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {            
            string setting_text = "";
            string config_string;
            string util_Version = Application.ProductVersion;

            isCompleted = false;            
            // With an empty model, firmware or serial the worker returns with isCompleted false,
            // so no file is written and a failure is shown.
            if (Model_ == "" || Firmver == "" || Serial == "")
            {
                return;
            }

            // Agents may save only with valid config. Other users save without the config blocks
            // when the check fails.
            if (CurrentConfig.userType_ == CurrentConfig.EnUserType.USER_AGENT)
            {
                if (!FsmParam.ConfigCheck())
                {
                    return;
                }
            }

            // The header is "\0Information" + "Model=…|FirmVer=…|Serial=…|UtilVer=…|Locale=…" +
            // "\0Information". Load reads these fields by position (0, 1, 2 and 4), so their order
            // must stay as written.
            setting_text += "\0Information";
            setting_text += "Model=" + Model_ + "|FirmVer=" + Firmver + "|Serial=" + Serial + "|UtilVer=" + util_Version + "|Locale=" + Locale_;
            setting_text += "\0Information";

            BackgroundSave.WorkerReportsProgress = true;
            // Only complete pages are written, and a page left out is cleared on load. roundIndex
            // runs for the splice and heater pages before conversion, but not for the utility
            // page.
            if (FrmSpliceMode.DataCompleted)
            {
                FrmSpliceMode.roundIndex();
                setting_text += FrmSpliceMode.ConvertValuesToString();

            }
            if (FrmHeaterMode.DataCompleted)
            {
                FrmHeaterMode.roundIndex();
                setting_text += FrmHeaterMode.ConvertValuesToString();
            }            
            if (FrmUtility.DataCompleted)
            {
                setting_text += FrmUtility.ConvertValuesToString();
            }

            if (FsmParam.ConfigCheck())
            {
                // BitConverter.ToString gives "0A-FF"; removing the dashes leaves "0AFF", two hex
                // characters per byte, which is what ConfigDataSet reads back.
                config_string = BitConverter.ToString(FsmParam.SecretBytBuf);
                config_string = config_string.Replace("-", "");

                // Each block is "\0Tag\0Info\0Info\0Value<hex>\0Value\0Tag" with an empty info
                // part. Load needs each tag to appear exactly twice in the whole text.
                setting_text += "\0Secret\0Info\0Info";
                setting_text += "\0Value";
                setting_text += config_string;
                setting_text += "\0Value";
                setting_text += "\0Secret";

                config_string = BitConverter.ToString(FsmParam.FluidBytBuf);
                config_string = config_string.Replace("-", "");

                setting_text += "\0Fluid\0Info\0Info";
                setting_text += "\0Value";
                setting_text += config_string;
                setting_text += "\0Value";
                setting_text += "\0Fluid";

                config_string = BitConverter.ToString(FsmParam.LensCompXMBytBuf);
                config_string = config_string.Replace("-", "");

                setting_text += "\0AngleXM\0Info\0Info";
                setting_text += "\0Value";
                setting_text += config_string;
                setting_text += "\0Value";
                setting_text += "\0AngleXM";

                config_string = BitConverter.ToString(FsmParam.LensCompXLBytBuf);
                config_string = config_string.Replace("-", "");

                setting_text += "\0AngleXL\0Info\0Info";
                setting_text += "\0Value";
                setting_text += config_string;
                setting_text += "\0Value";
                setting_text += "\0AngleXL";

                config_string = BitConverter.ToString(FsmParam.LensCompXHBytBuf);
                config_string = config_string.Replace("-", "");

                setting_text += "\0AngleXH\0Info\0Info";
                setting_text += "\0Value";
                setting_text += config_string;
                setting_text += "\0Value";
                setting_text += "\0AngleXH";

                config_string = BitConverter.ToString(FsmParam.LensCompYMBytBuf);
                config_string = config_string.Replace("-", "");

                setting_text += "\0AngleYM\0Info\0Info";
                setting_text += "\0Value";
                setting_text += config_string;
                setting_text += "\0Value";
                setting_text += "\0AngleYM";

                config_string = BitConverter.ToString(FsmParam.LensCompYLBytBuf);
                config_string = config_string.Replace("-", "");

                setting_text += "\0AngleYL\0Info\0Info";
                setting_text += "\0Value";
                setting_text += config_string;
                setting_text += "\0Value";
                setting_text += "\0AngleYL";

                config_string = BitConverter.ToString(FsmParam.LensCompYHBytBuf);
                config_string = config_string.Replace("-", "");

                setting_text += "\0AngleYH\0Info\0Info";
                setting_text += "\0Value";
                setting_text += config_string;
                setting_text += "\0Value";
                setting_text += "\0AngleYH";
            }

            // Encoded as ASCII, so any non-ASCII character in page text is written as '?'.
            e.Result = System.Text.Encoding.ASCII.GetBytes(setting_text);
            BackgroundSave.ReportProgress(ConstantValue.PERCENT_100); 

            // Set last, so a Result without this flag is never used.
            isCompleted = true;
        }

        private void DelSaveProgressChanged(int i)
        {
            BackgroundSave.ReportProgress(i);
        }

        private void BackgroundSave_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            // isCompleted is used instead of Result because the early returns in DoWork leave
            // Result unset. A true return of the compression is a failure too: nothing is written
            // and the failure is shown.
            byte[] compressedData = new byte[0];
            // GZipCompress fills compressedData through its ref parameter.
            if (!isCompleted || Compress.GZipCompress((byte[])e.Result, ref compressedData))
            {                
                FsmText.ShowErrorMessage(FsmText.MESSAGE_FAILURE, "Data Connection");
                ButtonEnable(true);                
                FsmUSBComm.EndTransfer();
                ProgressBarEnd();
                return;
            }

            Compress.WriteFileStream(saveloadFileName, compressedData);

            ButtonEnable(true);            
            FsmUSBComm.EndTransfer();
            ProgressBarEnd();
            FsmText.ShowInformationMessage(FsmText.MESSAGE_SUCCESS, "Data Connection");
        }

        /// <summary>
        /// Runs entirely on the UI thread. Each complete page writes into the same chosen file,
        /// with its tab caption passed as the second argument.
        /// </summary>
        private void btnExcelAll_Click(object sender, EventArgs e)
        {                   
            // Get file name
            saveloadFileName = FileIO.SaveFile("*.xls", SavedConfiguration.DirectorySetting);
            if (saveloadFileName == null)
            {
                return;
            }

            if (System.IO.File.Exists(saveloadFileName))
            {
                // Unlike Save All, only OK goes on, and the existing file is deleted before the
                // pages write to it.
                if (FsmText.ShowOverwriteDialog(saveloadFileName) == DialogResult.OK)
                {
                    System.IO.File.Delete(saveloadFileName);
                }
                else
                {
                    return;
                }
            }

            // The folder is remembered only after the overwrite question has been accepted.
            SavedConfiguration.DirectorySetting = System.IO.Path.GetDirectoryName(saveloadFileName);

            // The buttons stay disabled for the synchronous export and are restored once all pages
            // have written.
            ButtonEnable(false);

            if (FrmSpliceMode.DataCompleted)
            {
                FrmSpliceMode.SaveDataToExcel(saveloadFileName, FsmText.TAB_CAPTION_SPLICE_MODE);
            }
            if (FrmHeaterMode.DataCompleted)
            {
                FrmHeaterMode.SaveDataToExcel(saveloadFileName, FsmText.TAB_CAPTION_HEAT_MODE);
            }            
            if (FrmUtility.DataCompleted)
            {
                FrmUtility.SaveDataToExcel(saveloadFileName, FsmText.TAB_CAPTION_UTILITY);
            }
            
            ButtonEnable(true);            
            ProgressBarEnd();
        }
        /// <summary>
        /// ButtonOSetting
        /// </summary>
        private void buttonLoad_Click(object sender, EventArgs e)
        {
            // When the splicer has reported no model (null or empty), both file types are offered;
            // otherwise only "*." plus the lower-cased model name.
            string extension = FsmParam.modelName == null || FsmParam.modelName == "" ? EXTENTION_FOR_ALL : "*." + FsmParam.modelName.ToLower();
            saveloadFileName = FileIO.OpenFile(extension, SavedConfiguration.DirectorySetting);
            if (saveloadFileName == null)
            {
                return;
            }

            SavedConfiguration.DirectorySetting = System.IO.Path.GetDirectoryName(saveloadFileName);
            // Hands off to the load worker. The completion handler restores the buttons and closes
            // the transfer.
            BackgroundLoad.RunWorkerAsync();
        }


        private void BackgroundLoad_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            String content = "";
            string info_, settingSpliceMode, settingHeaterMode, settingUtility;
            string ConfigSecret, ConfigFluid, LensCompXM, LensCompXL, LensCompXH, LensCompYM, LensCompYL, LensCompYH;
            DelTouchControl del_spl = null;
            DelTouchControl del_heat = null;
            DelTouchControl del_util = null;

            content = "";
            BackgroundLoad.WorkerReportsProgress = true;

            // Defaults to 1, so every early return reports a file-open error unless a later step
            // sets 0 or -1.
            e.Result = 1;
            byte[] compressedData = Compress.ReadFileStream(saveloadFileName);
            // A fixed 10,240,000-byte buffer is passed by ref for GZipDecompress to fill. A true
            // return is treated as failure and leaves Result at 1.
            byte[] decompressedData = new byte[10240000];
            if (Compress.GZipDecompress(compressedData, ref decompressedData))
            {
                return;
            }


            content = System.Text.Encoding.ASCII.GetString(decompressedData);
            info_ = null;
            settingSpliceMode = null;
            settingHeaterMode = null;
            settingUtility = null;
            ConfigSecret = null;
            ConfigFluid = null;
            LensCompXM = null;
            LensCompXL = null;
            LensCompXH = null;
            LensCompYM = null;
            LensCompYL = null;
            LensCompYH = null;
            try
            {
                // Splitting on a tag that occurs exactly twice gives three parts, with the section
                // in the middle. For "\0InformationModel=A|…\0Information…" the parts are "",
                // "Model=A|…" and the rest.
                string[] parts = content.Split(new string[] { "\0Information" }, StringSplitOptions.None);
                if (parts.Length == 3)
                {
                    info_ = parts[1];
                }                
                // When no header section is found, info_ is null, this Split throws, and the catch
                // returns with Result still 1.
                string[] valuesInfo = info_.Split('|');       
                // Fields are read by position and stripped of their key. UtilVer at index 3 is
                // skipped, and fewer than five fields throws into the catch. The identity fields
                // are overwritten even if a later step fails.
                Model_ = valuesInfo[0].Replace("Model=", "");
                Firmver = valuesInfo[1].Replace("FirmVer=", "");
                Serial = valuesInfo[2].Replace("Serial=", "");
                Locale_ = valuesInfo[4].Replace("Locale=", "");

                
                // Splice mode
                parts = content.Split(new string[] { "\0" + FrmSpliceMode.identifier_ }, StringSplitOptions.None);
                if (parts.Length == 3)
                {
                    settingSpliceMode = parts[1];
                }

                // Heater mode
                parts = content.Split(new string[] { "\0" + FrmHeaterMode.identifier_ }, StringSplitOptions.None);
                if (parts.Length == 3)
                {
                    settingHeaterMode = parts[1];
                }
               
                // Utility
                parts = content.Split(new string[] { "\0" + FrmUtility.identifier_ }, StringSplitOptions.None);
                if (parts.Length == 3)
                {
                    settingUtility = parts[1];
                }

                parts = content.Split(new string[] { "\0Secret" }, StringSplitOptions.None);
                if (parts.Length == 3)
                {
                    ConfigSecret = parts[1];
                }

                parts = content.Split(new string[] { "\0Fluid" }, StringSplitOptions.None);
                if (parts.Length == 3)
                {
                    ConfigFluid = parts[1];
                }

                parts = content.Split(new string[] { "\0AngleXM" }, StringSplitOptions.None);
                if (parts.Length == 3)
                {
                    LensCompXM = parts[1];
                }

                parts = content.Split(new string[] { "\0AngleXL" }, StringSplitOptions.None);
                if (parts.Length == 3)
                {
                    LensCompXL = parts[1];
                }

                parts = content.Split(new string[] { "\0AngleXH" }, StringSplitOptions.None);
                if (parts.Length == 3)
                {
                    LensCompXH = parts[1];
                }

                parts = content.Split(new string[] { "\0AngleYM" }, StringSplitOptions.None);
                if (parts.Length == 3)
                {
                    LensCompYM = parts[1];
                }

                parts = content.Split(new string[] { "\0AngleYL" }, StringSplitOptions.None);
                if (parts.Length == 3)
                {
                    LensCompYL = parts[1];
                }

                parts = content.Split(new string[] { "\0AngleYH" }, StringSplitOptions.None);
                if (parts.Length == 3)
                {
                    LensCompYH = parts[1];
                }

            }
            catch
            {
                return;
            }
            // SetStringSetting runs on this worker thread, and a true return is treated as failure
            // with Result 1. A page section missing from the file clears that page's grid on the
            // UI thread instead.
            if (settingSpliceMode != null)
            {
                if (FrmSpliceMode.SetStringSetting(settingSpliceMode))
                    return;
            }
            else
            {
                if (del_spl == null)
                {
                    del_spl = delegate()
                    {
                        FrmSpliceMode.ClearGrid();
                    };
                }

                this.Invoke(del_spl);
            }

            if (settingHeaterMode != null)
            {
                if (FrmHeaterMode.SetStringSetting(settingHeaterMode))
                    return;
            }
            else
            {
                if (del_heat == null)
                {
                    del_heat = delegate()
                    {
                        FrmHeaterMode.ClearGrid();
                    };
                }

                this.Invoke(del_heat);
            }

            if (settingUtility != null)
            {
                if (FrmUtility.SetStringSetting(settingUtility))
                    return;
            }
            else
            {
                if (del_util == null)
                {
                    del_util = delegate()
                    {
                        FrmUtility.ClearGrid();
                    };
                }

                this.Invoke(del_util);
            }


            if (info_ == null)
            {
                return;
            }

            // The config is reset before the identity check and before any block is parsed, so a
            // file without all eight blocks loads no config.
            FsmParam.ResetConfig();
            if (CurrentConfig.userType_ == CurrentConfig.EnUserType.USER_AGENT)
            {
                // For agents the file's Model and Serial must match the connected splicer;
                // InfoCheck returns true on a mismatch, which leaves Result at 1.
                if (InfoCheck(info_))
                {
                    return;
                }
            }

            //Configuration - Secret
            if(ConfigSecret != null
                && ConfigFluid != null
                && LensCompXM != null
                && LensCompXL != null
                && LensCompXH != null
                && LensCompYM != null
                && LensCompYL != null
                && LensCompYH != null)
            {
                // All eight blocks must be present for any to be parsed. A malformed hex string
                // makes ConfigDataSet throw out of the worker, which the completion handler sees
                // as an Error.
                if (!ConfigDataSet(ConfigSecret, ref FsmParam.SecretBytBuf, FsmConst.DATA_SIZE_SECRET))
                {
                    e.Result = -1;
                    return;
                }                

                //Configuration - Fluid
                if (!ConfigDataSet(ConfigFluid, ref FsmParam.FluidBytBuf, FsmConst.DATA_SIZE_FLUID))
                {
                    e.Result = -1;
                    return;
                }

                if (!ConfigDataSet(LensCompXM, ref FsmParam.LensCompXMBytBuf, FsmConst.DATA_SIZE_LENS_COMP))
                {
                    e.Result = -1;
                    return;
                }

                if (!ConfigDataSet(LensCompXL, ref FsmParam.LensCompXLBytBuf, FsmConst.DATA_SIZE_LENS_COMP))
                {
                    e.Result = -1;
                    return;
                }

                if (!ConfigDataSet(LensCompXH, ref FsmParam.LensCompXHBytBuf, FsmConst.DATA_SIZE_LENS_COMP))
                {
                    e.Result = -1;
                    return;
                }

                if (!ConfigDataSet(LensCompYM, ref FsmParam.LensCompYMBytBuf, FsmConst.DATA_SIZE_LENS_COMP))
                {
                    e.Result = -1;
                    return;
                }

                if (!ConfigDataSet(LensCompYL, ref FsmParam.LensCompYLBytBuf, FsmConst.DATA_SIZE_LENS_COMP))
                {
                    e.Result = -1;
                    return;
                }

                if (!ConfigDataSet(LensCompYH, ref FsmParam.LensCompYHBytBuf, FsmConst.DATA_SIZE_LENS_COMP))
                {
                    e.Result = -1;
                    return;
                }
            }

            // Result 0 is the only success code; the final ReportProgress fills the bar.
            e.Result = 0;
            BackgroundLoad.ReportProgress(ConstantValue.PERCENT_100);
        }

        private void BackgroundLoad_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            // Result codes: 0 success, 1 unreadable file, missing information or identity
            // mismatch, -1 a config block rejected; a damaged block that throws in the worker
            // leaves no Result and is reported as -1. Agents always get the file-open message.
            if (e.Error != null || (int)e.Result != 0)
            {
                ButtonEnable(true);
                FsmUSBComm.EndTransfer();
                ProgressBarEnd();
                FsmParam.ResetConfig();
                if (CurrentConfig.userType_ == CurrentConfig.EnUserType.USER_AGENT)
                {
                    FsmText.ShowErrorMessage(FsmText.ERROR_FILE_OPEN, "Data Connection");
                    return;
                }

                if (e.Error == null && (int)e.Result == 1)
                {
                    FsmText.ShowErrorMessage(FsmText.ERROR_FILE_OPEN, "Data Connection");
                }
                else
                {
                    FsmText.ShowErrorMessage(FsmText.MESSAGE_FAILURE, "Data Connection");
                }
            }
            else
            {
                FsmText.ShowInformationMessage(FsmText.MESSAGE_SUCCESS, "Data Connection");
                if (FsmParam.ConfigCheck())
                {
                    FrmConfig.btnConfig.Enabled = true;
                }
                ButtonEnable(true);
                FsmUSBComm.EndTransfer();
                ProgressBarEnd();
            }
        }

        /// <summary>
        /// Returns true when the check fails. With a splicer of model A1 and serial 123, the header
        /// "Model=A1|FirmVer=…|Serial=123|…" passes. A model of "UNKNOWN" or a blank serial skips
        /// its comparison. Matching is by substring, so serial 12 is also found in "Serial=123".
        /// </summary>
        private bool InfoCheck(string info)
        {
            // A true return from GetInformation is treated as failure here, as it is in the config
            // worker.
            if (FsmParam.GetInformation())
            {
                return true;
            }

            string modelName = FsmParam.modelName;
            string serialNum = FsmParam.serialNum;

            if (serialNum == null || modelName == null)
            {
                return true;
            }

            if ((info.IndexOf("Model=" + modelName) < 0) && (modelName != "UNKNOWN"))
            {
                return true;
            }

            // Removing spaces lets a serial made only of spaces count as blank, which skips the
            // serial comparison.
            if ((info.IndexOf("Serial=" + serialNum) < 0) && (!serialNum.Replace(" ", "").Equals("")))
            {
                return true;
            }

            return false;
        }
        ///////////////////////////// 
        private bool CheckSpace(string s)
        {
            for (int i = 0; i < s.Length; i++)
            {
                if (s.Substring(i, 1) != " ")
                {
                    return false;
                }
            }

            return true;
        }
        /// <summary>
        /// 설정파일에서 자료를 얻는다.
        /// </summary>
        /// <param name="strData"></param>
        /// <param name="buffer"></param>
        /// <param name="size"></param>
        /// <returns></returns>
        private bool ConfigDataSet(String strData, ref byte[] buffer, int size)
        {
            // strData is the text between two block tags, for example
            // "\0Info\0Info\0Value0AFF\0Value". Splitting on "\0Value" gives "\0Info\0Info",
            // "0AFF" and "", so hexText is "0AFF".
            byte[] bytes = new byte[size]; 
            string[] valuesInfo = strData.Split(new string[] { "\0Info" }, StringSplitOptions.None);
            string valueInfo = valuesInfo[1];
            string[] valuesValue = strData.Split(new string[] { "\0Value" }, StringSplitOptions.None);
            string hexText = valuesValue[1];

            for (int i = 0; i < bytes.Length; i++)
            {
                // Reads exactly size pairs: with size 2, "0AFF" gives 0x0A and 0xFF. Shorter hex
                // throws ArgumentOutOfRangeException, non-hex throws FormatException, and any
                // extra characters are ignored.
                bytes[i] = Convert.ToByte(hexText.Substring(i * 2, 2), 16);
            }

            // Stores a new array through the ref parameter, which replaces the FsmParam buffer the
            // caller passed.
            buffer = new byte[size];
            System.Array.Copy(bytes, buffer, size);

            return true;            
        }

        /// <summary>
        /// Returns true, after resetting the config, only when every byte is zero. {0,0,1} breaks
        /// at index 2 and returns false; an empty array returns false because the loop never runs.
        /// </summary>
        private bool ZeroCheck(byte[] b)
        {
            for (int i = 0; i < b.Length; i++)
            {
                if (b[i] != 0x00)
                {
                    break;
                }

                if (i == b.Length - 1)
                {
                    FsmParam.ResetConfig();
                    return true;
                }
            }

            return false;
        }

        private void TabFormParameterSetting_FormClosing(object sender, FormClosingEventArgs e)
        {
            // A user close is cancelled and the form is hidden, so the instance and its page data
            // survive to be shown again. Other close reasons, such as application exit, close it
            // normally.
            if (e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                this.Hide();
            }
        }
    }
}
