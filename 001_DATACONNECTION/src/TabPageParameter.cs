/*
 * Shows one parameter set (splice modes, heater modes, utility settings or splice memory records,
 * chosen by the ID string) in a DataGridView and moves it between that grid, a splicer over USB,
 * gzip files and Excel workbooks. Each button handler first runs its checks, then starts a
 * transfer, disables the inputs, starts the parent's progress bar and launches one of five
 * BackgroundWorkers. The worker fills or reads tmpDataStrings_, which holds one reply string per
 * mode or record number, offset from the index panel's start number. Its completion handler
 * rebuilds the grid, ends the transfer and turns the inputs back on. The index panel's start and
 * end numbers drive every loop, and startOfData/endOfData record which range the grid currently
 * holds. On standard pages a mode-select row (fiber type for SPL, sleeve type for HEAT) decides,
 * per column, which other rows are visible, editable and what their defaults are.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using C1.Win.C1FlexGrid;
using System.Text.RegularExpressions;

namespace DATACONNECTION
{
    public class TabPageParameter : TabPage, ITabPanel
    {
        #region constant
        /// <summary>
        /// Load-dialog filter used when no model is known, so files of either model extension can
        /// be picked.
        /// </summary>
        private const string EXTENTION_FOR_ALL = "*.12s;*.12r";
        /// <summary>
        /// Prefix of the "No.n" column and row headers; code that needs the number back strips it
        /// with Replace and parses the rest, so "No.12" gives 12.
        /// </summary>
        private const string NUMBERING = "No.";
        #endregion

        /// <summary>
        /// Win32 SendMessage import, with the redraw message id and the 0/1 values it takes as
        /// wParam.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        public static extern IntPtr SendMessage(IntPtr hWnd, int msg, int wParam, int lParam);
        public const int WM_SETREDRAW = 0x000B;
        public const int Win32False = 0;
        public const int Win32True = 1;

        #region model dependence
        /// <summary>
        /// Parameter identifiers that act as mode-select rows: fiber type on SPL pages and sleeve
        /// type on HEAT pages (see SetDataGridStd).
        /// </summary>
        private const string ID_FIBERTYPE = "FIBERTYPE";
        private const string ID_SLEEVETYPE = "SLEEVETYPE";
        /// <summary>
        /// Grid columns per exported workbook; the Excel export splits wider grids, so 600 columns
        /// make files of 255, 255 and 90 columns.
        /// </summary>
        private const int EXCEL_MAX = 255;
        /// <summary>
        /// Raw sleeve codes, indexed by the position of the chosen item in a sleeve-type combo that
        /// still lists "BLANK" first; ComboBox_DropDownClosed shifts the index by one for lists
        /// that lack it.
        /// </summary>
        private readonly string[] SLEEVE_LIST = { "BLANK", "60MM", "40MMS", "40MMR", "15MMB", "20MMC", "60MMD", "28MMF", "45MMF" };
        #endregion

        /// <summary>
        /// Copy of the downloaded memory record strings, made when the memory grid is built and
        /// read back by ConvertValuesToStringMem, indexed from the panel's start number.
        /// </summary>
        private string[] MemoryBuffer;

        #region Thread
        /// <summary>
        /// Completion callback for parent-driven runs; every early exit and failure reports true,
        /// while a finished download or upload reports false.
        /// </summary>
        public delegate void CompleatedThread(bool flag);
        /// <summary>
        /// The three progress delegates are bound to the parent's IProgressBar methods in the
        /// constructor and are called without null checks.
        /// </summary>
        public DelStartProgress progressStart;
        public DelReportProgress progressUpdate;
        public DelEndProgress progressEnd;
        public CompleatedThread DownloadCompleated;
        public CompleatedThread UploadCompleated;
        /// <summary>
        /// Called by enableInputItems on non-memory pages, so the owning form can enable or disable
        /// its own buttons along with this page.
        /// </summary>
        public DelEnableButtons enableParentButtons;
        #endregion

        #region composite component
        private Panel pnlMain;
        private ButtonPanel pnlButtons;
        private IndexPanel pnlIndex;
        private DataGridView DGridViewSettings;
        private BackgroundWorker BackgroundWorkerDownload;
        private BackgroundWorker BackgroundWorkerUpload;
        private BackgroundWorker BackgroundWorkerSave;
        private BackgroundWorker BackgroundWorkerLoad;
        private BackgroundWorker BackgroundWorkerExcel;
        #endregion

        public Panel mainPanel { get { return pnlMain; } }

        #region parameter
        /// <summary>
        /// True for the memory page, which lays the grid out one row per record, hides the upload
        /// button and skips all edit handling.
        /// </summary>
        private bool IsMemoryData { get { return identifier == "MEM"; } }
        /// <summary>
        /// Set by ClickDownload/ClickUpload; while true, completion callbacks are raised, the
        /// overwrite question is skipped and a download covers the whole index range. A click from
        /// the button itself (non-null sender) clears it.
        /// </summary>
        private bool isParent_;
        public string identifier_;
        /// <summary>
        /// Model the grid data belongs to: taken from FsmParam.modelName on download and from the
        /// file on load; an upload is refused while it differs from the current FsmParam.modelName.
        /// </summary>
        private string modelName_;
        private TabPage tabPage_;
        /// <summary>
        /// Row index of the mode-select row, or -1 when this page has none; every grid builder
        /// resets it.
        /// </summary>
        private int rowOfModeSelect_;
        /// <summary>
        /// Mode-select value of the column being built or last clicked; definitions use it to
        /// decide visibility, editability, defaults and value lists.
        /// </summary>
        private string selectedMode;
        /// <summary>
        /// Owner object; it must implement IProgressBar, and on non-memory pages it is also cast to
        /// TabFormParameter for model, locale and language list.
        /// </summary>
        private object parent_;
        /// <summary>
        /// Path chosen in the last save, load or Excel dialog, read later by the matching worker.
        /// </summary>
        private string saveloadFileName;
        /// <summary>
        /// Mode numbers of the first and last columns now in the grid, recorded after a download or
        /// load; btnUpload_Click rejects any range outside them because the upload worker maps mode
        /// numbers to columns.
        /// </summary>
        private int startOfData;
        private int endOfData;

        /// <summary>
        /// Replies or file records, slot i holding number StartNumber + i; the save worker reuses
        /// slot 0 for the whole file text.
        /// </summary>
        private string[] tmpDataStrings_;
        /// <summary>
        /// Set by the workers when their loop finishes and read by the completion handlers to tell
        /// success from an early stop.
        /// </summary>
        private bool completed;
        #endregion

        #region property
        public TabPage tabPage { set { tabPage_ = value; } }
        private string identifier { get { return identifier_; } }
        public string modelName { get { return modelName_; } }
        public bool IsMassSplicer() { return modelName_ == "12R"; }
        /// <summary>
        /// Picks the collection for this page's ID from the 12R table when the model is "12R" and
        /// from the 12S table for any other model name.
        /// </summary>
        private ParameterCollection parameterCollection
        {
            get
            {
                if (modelName_ == "12R")
                    return (ParameterCollection)FsmParam.parametersTable12R[identifier];
                else
                    return (ParameterCollection)FsmParam.parametersTable12S[identifier];
            }
        }
        /// <summary>
        /// True once the grid has at least one row and one column; it gates button enabling and
        /// uploads.
        /// </summary>
        public bool DataCompleted { get { return (DGridViewSettings.ColumnCount > 0 && DGridViewSettings.RowCount > 0); } }
        #endregion

        #region downloadAndUpload
        /// <summary>
        /// Raises the callback only for runs started through ClickDownload(true) and only when a
        /// handler is attached.
        /// </summary>
        private void OnDownloadCompleated(bool finishFlag)
        {
            if (isParent_ && DownloadCompleated != null)
                DownloadCompleated(finishFlag);
        }
        private void OnUploadCompleated(bool finishFlag)
        {
            if (isParent_ && UploadCompleated != null)
                UploadCompleated(finishFlag);
        }

        public void ResetParentMode() { isParent_ = false; }
        public void Attached(bool sw) { }
        #endregion

        /// <summary>
        /// Shows or hides the index panel and sets its allowed bounds; MEM and UTY pages hide it
        /// because they address no mode number.
        /// </summary>
        public void SetIndexRange(bool enable, int minStartNum, int maxEndNum)
        {
            pnlIndex.Visible = enable;
            pnlIndex.Initialize(minStartNum, maxEndNum);
        }

        #region initial setting
        /// <summary>
        /// Builds the grid inside the main panel; the fixed positions and sizes here are replaced
        /// by TabPageParameter_Resize once the page lays itself out.
        /// </summary>
        private void InitializeComponent()
        {
            DGridViewSettings = new DataGridView();
            pnlMain = new Panel();
            pnlMain.SuspendLayout();
            SuspendLayout();
            ((ISupportInitialize)DGridViewSettings).BeginInit();

            DGridViewSettings.BorderStyle = BorderStyle.Fixed3D;
            DGridViewSettings.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            DGridViewSettings.Location = new Point(12, 56);
            DGridViewSettings.Name = "DGridViewSettings";
            DGridViewSettings.RowTemplate.Height = 21;
            DGridViewSettings.ShowEditingIcon = false;
            DGridViewSettings.Size = new Size(738, 232);
            DGridViewSettings.TabIndex = 4;

            pnlMain.Controls.Add(DGridViewSettings);
            pnlMain.Location = new Point(12, 12);
            pnlMain.Name = "panelMain";
            pnlMain.Size = new Size(760, 321);
            pnlMain.TabIndex = 8;

            Controls.Add(pnlMain);
            ((ISupportInitialize)DGridViewSettings).EndInit();
            pnlMain.ResumeLayout(false);
            ResumeLayout(false);
        }

        /// <summary>
        /// Raw sleeve code per grid column on HEAT pages, sized for the largest heat mode count;
        /// written by SetDataGridStd and ComboBox_DropDownClosed and read by ResetColumn, the
        /// upload worker and ConvertValuesToStringStd.
        /// </summary>
        private string[] sleevetypes = new string[FsmConst.MAX_HEAT_MODE_COUNT];

        /// <summary>
        /// The order matters: the grid must exist before anything refers to it, the index panel is
        /// placed before the buttons that are positioned from it, and the final resize call lays
        /// everything out once.
        /// </summary>
        public TabPageParameter(string title, string ID, object parent)
        {
            InitializeComponent();

            #region parent settings
            parent_ = parent;
            Text = title;
            identifier_ = ID;
            #endregion

            #region index panel
            pnlIndex = new IndexPanel(0, 0);
            // IDs other than these four leave the index panel in the state IndexPanel(0, 0) gives
            // it.
            switch (identifier)
            {
                case "MEM":
                    SetIndexRange(false, 0, 0);
                    break;
                case "SPL":
                    SetIndexRange(true, 1, FsmConst.MAX_SPLICE_MODE_COUNT);
                    break;
                case "HEAT":
                    SetIndexRange(true, 1, FsmConst.MAX_HEAT_MODE_COUNT);
                    break;
                case "UTY":
                    SetIndexRange(false, 0, 0);
                    break;
            }
            Controls.Add(pnlIndex);
            pnlIndex.Location = DCVisual.IndexPanel.PANEL_LOCATION;
            pnlIndex.Size = DCVisual.IndexPanel.PANEL_SIZE;
            pnlIndex.BringToFront();
            #endregion

            #region button panels
            // The flags pair by position with the handlers added below (upload, download, load,
            // save, excel): memory pages get all but upload, other pages only upload and download.
            pnlButtons = new ButtonPanel(new bool[] { !IsMemoryData, true, IsMemoryData, IsMemoryData, IsMemoryData });
            if (IsMemoryData)
                pnlButtons.ChangeLabel(new string[] { "", FsmText.BUTTON_DOWNLOAD_ALL_MEMORY, "", "", "" });
            pnlButtons.buttonWidth = IsMemoryData ? 180 : 100;
            Controls.Add(pnlButtons);
            pnlButtons.AddEventHandler(new EventHandler[] { btnUpload_Click, btnDownload_Click, btnLoad_Click, btnSave_Click, btnExcel_Click });
            pnlButtons.Location = new Point(pnlIndex.Right, pnlIndex.Top);
            pnlButtons.Size = new Size(600,36);
            pnlButtons.BringToFront();
            #endregion

            DGridViewSettings.AllowUserToAddRows = false;
            DGridViewSettings.AllowUserToDeleteRows = false;
            DGridViewSettings.AllowUserToResizeRows = false;
            DGridViewSettings.AllowUserToResizeColumns = false;
            // A binding context of its own from the start: Mono makes the window's on the first list
            // edit and, rebinding the grid, ends that edit.
            DGridViewSettings.BindingContext = new BindingContext();
            SetBackgroundWorker();
            Resize += TabPageParameter_Resize;
            DGridViewSettings.MouseDown += DGridViewSettings_MouseDown;
            DGridViewSettings.MouseUp += DGridViewSettings_MouseUp;
            DGridViewSettings.CellEnter += DGridViewSettings_CellEnter;
            DGridViewSettings.CellValidating += DGridViewSettings_CellValidating;
            DGridViewSettings.EditingControlShowing += DGridViewSettings_EditingControlShowing;
            // Static USB events keep this page's buttons and index panel in step with device
            // attach and with transfers started anywhere in the program.
            FsmUSBComm.AttachUsbOnNormalMode += EnableItemsOnAttach;
            FsmUSBComm.transferUSB += DisableItemsOnTransfer;

            // The cast throws InvalidCastException in the constructor if the parent does not
            // implement IProgressBar.
            progressStart += ((IProgressBar)parent).ProgressBarStart;
            progressUpdate += ((IProgressBar)parent).ProgressBarUpdate;
            progressEnd += ((IProgressBar)parent).ProgressBarEnd;

            // (-1, -1) means no cell has been pressed yet.
            DownCell.SetPosition(-1, -1);

            TabPageParameter_Resize(null, null);
        }
        /// <summary>
        /// Remembers the text of the cell being entered so CellValidating can restore it; an empty
        /// cell leaves the previous remembered value in place.
        /// </summary>
        void DGridViewSettings_CellEnter(Object sender, DataGridViewCellEventArgs e)
        {
            int c = e.ColumnIndex;
            int r = e.RowIndex;
            if (DGridViewSettings[c, r].Value != null)
                preValue_ = DGridViewSettings[c, r].Value.ToString();
        }
        String preValue_;
        /// <summary>
        /// Grid position of the cell where the left button went down; (-1, -1) means none. MouseUp
        /// only acts when the release falls on the same cell, and the combo handlers write into the
        /// cell stored here.
        /// </summary>
        private struct CellPosition
        {
            private int Column_;
            private int Row_;
            public int Column { get { return Column_; } }
            public int Row { get { return Row_; } }

            public void ResetPosition() { SetPosition(-1, -1); }
            public void SetPosition(int column, int row)
            {
                Column_ = column;
                Row_ = row;
            }
            public bool IsSelected { get { return (Column_ >= 0 && Row_ >= 0); } }
            public bool IsEqual(int column,int row)
            {
                return (column == Column_ && row == Row_);
            }
        }
        CellPosition DownCell;
        /// <summary>
        /// Set while CellValidating commits the edit, so the nested validation it triggers returns
        /// at once.
        /// </summary>
        bool validating_;
        /// <summary>
        /// Limits the length of title, comment and password texts; memory pages are read-only and
        /// skip the check.
        /// </summary>
        void DGridViewSettings_CellValidating(Object sender, DataGridViewCellValidatingEventArgs e)
        {
            if (IsMemoryData || validating_)
                return;

            int r = e.RowIndex;
            int c = e.ColumnIndex;

            // In the standard layout grid row r shows item r of parameterCollection, so the row
            // index selects the definition directly.
            ParameterDefinition definition = parameterCollection[r].definition;

            // EndEdit commits the typed text so the cell value below is the new one; a value that
            // is too long is replaced by the value saved on CellEnter. Mono's EndEdit raises this
            // event again, which returns at once.
            validating_ = true;
            DGridViewSettings.EndEdit();
            validating_ = false;
            if (DGridViewSettings[c,r].Value == null)
                return;
            string t = (string)DGridViewSettings[c, r].Value;

            // Zero means no limit. Example: on an SPL page a 12-character MODETITLE1 exceeds 11,
            // so the error is shown and the text from CellEnter comes back.
            int maxlen = 0;
            switch (definition.identifier)
            {
                case "MODETITLE1":
                    if(identifier == "SPL")
                        maxlen = 11;
                    else if (identifier == "HEAT")
                        maxlen = 7;
                    break;
                case "MODETITLE2":
                case "SPLICEMEMORYCOMMENT":
                case "OPENTITLE1":
                case "OPENTITLE2":
                    maxlen = 15;
                    break;
                case "PASSWORD":
                    maxlen = 9;
                    break;
            }
            if (maxlen > 0 && t.Length > maxlen)
            {
                FsmText.ShowErrorMessage(FsmText.ERROR_STRING_LENGTH(maxlen), "Data Connection");
                DGridViewSettings[c, r].Value = preValue_;
                // Mono commits the typed text after this event unless it is cancelled.
                e.Cancel = true;
            }
        }
        /// <summary>
        /// Lays the page out: the main panel fills the page, the buttons sit 4 pixels in from the
        /// grid's right edge and the panel's bottom, the index panel sits just left of them, and
        /// the grid takes the rest less the button height and 8 pixels.
        /// </summary>
        void TabPageParameter_Resize(Object sender, EventArgs e)
        {
            pnlMain.Location = new Point(0, 0);
            pnlMain.Size = Size;

            // Memory pages get a wider strip because their buttons are 180 pixels wide instead of
            // 100.
            pnlButtons.Width = (IsMemoryData) ? 800 : 210;
            pnlButtons.Location = new Point(DGridViewSettings.Right - pnlButtons.Width - 4,
                pnlMain.Bottom - pnlButtons.Height - 4);
            pnlIndex.Location = new Point(pnlButtons.Left - pnlIndex.Width,pnlButtons.Top);
            DGridViewSettings.Location = new Point(0, 0);
            DGridViewSettings.Size = pnlMain.Size + new Size(-2, -pnlButtons.Height - 8);
        }

        /// <summary>
        /// Empties the grid, which makes DataCompleted false, and forgets the pressed cell so later
        /// mouse and combo handlers do not index cells that no longer exist.
        /// </summary>
        public void ClearGrid()
        {
            DGridViewSettings.Rows.Clear();
            DGridViewSettings.Columns.Clear();
            DGridViewSettings.RowHeadersVisible = false;
            DGridViewSettings.ColumnHeadersVisible = false;
            DownCell.ResetPosition();
        }
        #endregion

        #region control protect
        /// <summary>
        /// Marshals onto the control's thread with Invoke before touching the panels.
        /// </summary>
        private void EnableItemsOnAttach(bool isAttached)
        {
            this.Invoke(new DelTouchControl(() =>
            {
                pnlButtons.EnableButtons(DataCompleted);
                pnlIndex.Enabled = true;
                pnlIndex.Enabled = isAttached;
            }));
        }
        /// <summary>
        /// While a transfer runs everything is disabled; afterwards buttons come back only as far
        /// as the grid holds data.
        /// </summary>
        private void DisableItemsOnTransfer(bool isTransferring)
        {
            if (isTransferring)
                pnlButtons.DisableButtons();
            else
                pnlButtons.EnableButtons(DataCompleted);
            pnlIndex.Enabled = !isTransferring;
        }
        #endregion

        #region button event
        /// <summary>
        /// Entry point for parent-driven downloads; isParent true also makes the download cover the
        /// full index range.
        /// </summary>
        internal void ClickDownload(bool isParent = false)
        {
            isParent_ = isParent;
            btnDownload_Click(null, null);
        }
        /// <summary>
        /// With an empty grid nothing is sent and UploadCompleated is called at once with false,
        /// directly and without the isParent_ check, so it has to be assigned by the caller.
        /// </summary>
        internal void ClickUpload(bool isParent = false)
        {
            isParent_ = isParent;
            if (DataCompleted)
            {
                btnUpload_Click(null, null);
            }
            else
            {
                this.Invoke(new DelTouchControl(() =>
                    { UploadCompleated(false); }));
            }
        }
        public void enableButtonsFromParent()
        {
            pnlButtons.EnableButtons(DataCompleted);
            pnlIndex.Enabled = true;
        }
        public void disableButtonsFromParent()
        {
            pnlButtons.DisableButtons();
            pnlIndex.Enabled = false;
        }
        /// <summary>
        /// The one switch used around every worker run; it also tells the owning form on non-memory
        /// pages.
        /// </summary>
        private void enableInputItems(bool enable)
        {
            if (enable)
            {
                pnlButtons.EnableButtons(DataCompleted);
            }
            else
            {
                pnlButtons.DisableButtons();
            }
            pnlIndex.Enabled = enable;
            if (!IsMemoryData)
                enableParentButtons(enable);
        }
        /// <summary>
        /// Returns true when the operation must stop, after showing its message. Order: no device
        /// fails first; isAll selects the whole range and skips the rest; a disabled index panel
        /// passes; then format and range errors; last, when asked, an empty grid.
        /// </summary>
        private bool PreCheckFails(bool checkCount, bool isAll)
        {
            if (!FsmUSBComm.isAttached)
            {
                FsmText.ShowErrorMessage(FsmText.ERROR_SPLICER_NOT_READY, "Data Connection");
                return true;
            }
            if (isAll)
            {
                pnlIndex.AllRange();
                return false;
            }
            if (!pnlIndex.IsEnable)
                return false;

            if (pnlIndex.formatError)
            {
                FsmText.ShowErrorMessage(FsmText.ERROR_NOT_NUMERIC, "Data Connection");
                return true;
            }
            if (pnlIndex.rangeError)
            {
                FsmText.ShowErrorMessage("Selected No : " + pnlIndex.MinStartNumber
                                       + " - " + pnlIndex.MaxEndNumber, "Data Connection");
                return true;
            }

            if (checkCount)
            {
                if (DGridViewSettings.RowCount == 0 || DGridViewSettings.ColumnCount == 0)
                {
                    FsmText.ShowErrorMessage(FsmText.ERROR_NO_DATA, "Data Connection");
                    return true;
                }
            }
            return false;
        }
        #endregion

        #region button click
        /// <summary>
        /// Records the model, updates the owner's model and locale on standard pages, and for the
        /// memory page asks the splicer how many records exist before checking and starting the
        /// download worker.
        /// </summary>
        private void btnDownload_Click(object sender, EventArgs e)
        {
            if (sender != null)
                isParent_ = false;

            modelName_ = FsmParam.modelName;
            if (!IsMemoryData)
            {
                ((TabFormParameter)parent_).SetModel(FsmParam.modelName);
                ((TabFormParameter)parent_).SetLocale(FsmParam.locale);
            }
            // Without a model there is nothing to download, so the run is reported as stopped.
            if (modelName_ == null || modelName_ == "")
            {
                OnDownloadCompleated(true);
                return;
            }

            if (IsMemoryData)
            {
                // The record count is the number after '=' in the second '|'-separated field of
                // the reply, so a second field ending in =37 sets the range 1 to 37; an empty
                // reply ends the click with no message or callback.
                string strbuf = FsmUSBComm.SendTextAndReceiveText("=MEM|COUNT", 6000);
                if (strbuf == null || strbuf == "")
                    return;
                string[] vals = strbuf.Split('|');
                string countField = vals[1];
                int recordCount = int.Parse(countField.Split('=')[1]);
                if (recordCount == 0)
                {
                    OnDownloadCompleated(true);
                    FsmText.ShowInformationMessage(FsmText.MESSAGE_MEMORY_NONE, "Data Connection");
                    return;
                }
                pnlIndex.SetRange(1, recordCount);
            }

            // PreCheckFails returns true when the download must not start; isParent_ as isAll widens
            // the range to everything for a parent-driven run.
            if (PreCheckFails(false,isParent_))
            {
                OnDownloadCompleated(true);
                return;
            }

            // The transfer is opened before the grid is cleared and the inputs are disabled, so no
            // other page's event can re-enable buttons mid-run.
            FsmUSBComm.StartTransfer();
            ClearGrid();
            progressStart(0, ConstantValue.PERCENT_100, "[ " + this.Text + " ] " + FsmText.STATUS_RECEIVING);
            enableInputItems(false);
            ClearGrid();
            
            BackgroundWorkerDownload.RunWorkerAsync();
        }
        /// <summary>
        /// Checks run in this order: the grid must belong to the current model, the user confirms
        /// unless a parent drives the run, the usual prechecks including a non-empty grid, then the
        /// requested range must lie within what the grid holds.
        /// </summary>
        private void btnUpload_Click(object sender, EventArgs e)
        {
            if (sender != null)
                isParent_ = false;

            if (FsmParam.modelName != modelName_)
            {
                FsmText.ShowErrorMessage(FsmText.ERROR_DIFFERENT_MODEL, "Data Connection");
                OnUploadCompleated(true);
                return;
            }

            if (!isParent_ && !FsmText.ShowQuestionMessage(FsmText.MESSAGE_OVERWRITE_SPLICER_SETTINGS, "Data Connection"))
                return;

            if (PreCheckFails(true,false))
            {
                OnUploadCompleated(true);
                return;
            }

            // Example: a grid holding No.3 to No.10 rejects a request for 2 to 5, since mode 2 has
            // no column.
            if (pnlIndex.StartNumber < startOfData || endOfData < pnlIndex.EndNumber)
            {
                FsmText.ShowErrorMessage(FsmText.ERROR_INDEX_RANGE_ERROR,"Data Connection");
                OnUploadCompleated(true);
                return;
            }

            FsmUSBComm.StartTransfer();
            progressStart(0, ConstantValue.PERCENT_100, "[ " + this.Text + " ] " + FsmText.STATUS_SENDING);
            enableInputItems(false);

            BackgroundWorkerUpload.RunWorkerAsync();
        }
        /// <summary>
        /// Asks for a file named with the current model's extension, confirms overwriting, clamps
        /// the index range to the grid's data and then builds and writes the file through the save
        /// worker.
        /// </summary>
        public void btnSave_Click(object sender, EventArgs e)
        {
            saveloadFileName = FileIO.SaveFile("*." + modelName_.ToLower(), SavedConfiguration.DirectorySetting);
            if (saveloadFileName == null) return;
            SavedConfiguration.DirectorySetting = System.IO.Path.GetDirectoryName(saveloadFileName);

            if (System.IO.File.Exists(saveloadFileName))
            {
                if (FsmText.ShowOverwriteDialog("\"" + saveloadFileName + "\"") == DialogResult.Cancel)
                    return;
            }

            // roundIndex keeps the range inside the grid's columns or rows, so
            // ConvertValuesToString never indexes past them.
            roundIndex();

            FsmUSBComm.StartTransfer();
            enableInputItems(false);
            progressStart(0, ConstantValue.PERCENT_100, "[ " + this.Text + " ] " + FsmText.STATUS_SAVING);
            BackgroundWorkerSave.RunWorkerAsync();
        }
        /// <summary>
        /// The filter follows the current model, or both model extensions when none is known; the
        /// grid is cleared first, so a failed load leaves it empty.
        /// </summary>
        public void btnLoad_Click(object sender, EventArgs e)
        {
            string extention;

            if (FsmParam.modelName == null || FsmParam.modelName == "")
                extention = EXTENTION_FOR_ALL;
            else
                extention = "*." + FsmParam.modelName.ToLower();

            saveloadFileName = 
                FileIO.OpenFile(extention, SavedConfiguration.DirectorySetting);
            if (saveloadFileName == null)
                return;
            SavedConfiguration.DirectorySetting = System.IO.Path.GetDirectoryName(saveloadFileName);

            FsmUSBComm.StartTransfer();
            enableInputItems(false);
            ClearGrid();
            progressStart(0, ConstantValue.PERCENT_100, "[ " + this.Text + " ] " + FsmText.STATUS_LOADING);
            BackgroundWorkerLoad.RunWorkerAsync();
        }
        /// <summary>
        /// One workbook is written per 255 columns; the extra ones get "_2", "_3" inserted before
        /// the last four characters, so data.xls also produces data_2.xls. All existing names are
        /// gathered into one overwrite question.
        /// </summary>
        public void btnExcel_Click(object sender, EventArgs e)
        {
            saveloadFileName = FileIO.SaveFile("*.xls", SavedConfiguration.DirectorySetting);
            if (saveloadFileName == null)
                return;
            SavedConfiguration.DirectorySetting = System.IO.Path.GetDirectoryName(saveloadFileName);

            string tmpName = "";
            string fileNames = "";

            int fileCount = DGridViewSettings.ColumnCount / EXCEL_MAX + 1;
            for (int i=0; i<fileCount; i++)
            {
                tmpName = saveloadFileName;
                if (i != 0)
                    tmpName = tmpName.Insert(tmpName.Length - 4, "_" + (i+1).ToString());

                if (System.IO.File.Exists(tmpName))
                    fileNames += "\"" +  System.IO.Path.GetFileName(tmpName) + "\"" + Environment.NewLine;
            }

            if (fileNames != "")
            {
                if (FsmText.ShowOverwriteDialog(fileNames) == DialogResult.Cancel)
                    return;
            }
            FsmUSBComm.StartTransfer();
            enableInputItems(false);
            progressStart(0, ConstantValue.PERCENT_100, "[ " + this.Text + " ] " + FsmText.STATUS_SAVING);

            BackgroundWorkerExcel.RunWorkerAsync();
        }
        public void SaveExcel(string filename)
        {
        }
        #endregion

        #region rounding index
        /// <summary>
        /// Standard pages go through Invoke because ConvertValuesToStringStd and this method touch
        /// the index panel and grid headers.
        /// </summary>
        public void roundIndex()
        {
            if (IsMemoryData)
                roundIndexMem();
            else
                this.Invoke(new DelTouchControl(() => { roundIndexStd();  }));
        }
        /// <summary>
        /// Clamps the index panel to the numbers in the first and last column headers. Example:
        /// columns No.3 to No.10 and a panel set to 1 to 6 give 3 to 6. A hidden panel becomes 1 to
        /// 1; a format error resets to the grid's whole range.
        /// </summary>
        public void roundIndexStd()
        {
            if (!pnlIndex.IsEnable)
            {
                pnlIndex.SetRange(1, 1);
                return;
            }

            int min;
            int max;

            min = int.Parse(DGridViewSettings.Columns[0].HeaderText.Replace(NUMBERING,""));
            max = int.Parse(DGridViewSettings.Columns[DGridViewSettings.ColumnCount-1].HeaderText.Replace(NUMBERING, ""));

            if (pnlIndex.formatError)
            {
                pnlIndex.SetRange(min, max);
                return;
            }

            if (pnlIndex.IsEnable && DataCompleted)
            {
                // A start below the first column, or an end beyond the last, is replaced by the
                // grid's own limit.
                if (pnlIndex.StartNumber >= min)
                {
                    min = pnlIndex.StartNumber;
                }
                if (pnlIndex.EndNumber <= max)
                {
                    max = pnlIndex.EndNumber;
                }
                pnlIndex.SetRange(min, max);
            }
        }
        
        /// <summary>
        /// Same clamping as roundIndexStd, but the numbers come from row headers, since memory
        /// records are rows.
        /// </summary>
        public void roundIndexMem()
        {
            if (!pnlIndex.IsEnable)
            {
                pnlIndex.SetRange(1, 1);
                return;
            }

            int min;
            int max;
            
            // The first row header gives the first memory number; for mass data only the first row
            // of each record has a header, so the last one is searched upwards from the last row.
            min = int.Parse(((string)DGridViewSettings.Rows[0].HeaderCell.Value).Replace(NUMBERING, ""));
            max = min;

            // The rows are checked from the last one up because a mass record spreads over one row
            // a fiber, all but its first with no header.
            for (int i = 0; i < DGridViewSettings.RowCount; i++)
            {
                if (DGridViewSettings.Rows[DGridViewSettings.RowCount - 1 - i].HeaderCell.Value != null)
                {
                    max = int.Parse(((string)DGridViewSettings.Rows[DGridViewSettings.RowCount - 1 - i].HeaderCell.Value).Replace(NUMBERING, ""));
                    break;
                }
            }

            if (pnlIndex.formatError)
            {
                pnlIndex.SetRange(min, max);
                return;
            }

            if (pnlIndex.IsEnable && DataCompleted)
            {
                if (pnlIndex.StartNumber >= min)
                {
                    min = pnlIndex.StartNumber;
                }
                if (pnlIndex.EndNumber <= max)
                {
                    max = pnlIndex.EndNumber;
                }
                pnlIndex.SetRange(min, max);
            }
        }
        #endregion

        #region Grid event
        /// <summary>
        /// Resets one column after its mode changed: every non-caption cell gets the new mode's
        /// default, visibility and editability, HEAT defaults being looked up by that column's
        /// sleeve code. Memory pages are left alone.
        /// </summary>
        private void ResetColumn(int column)
        {
            if (IsMemoryData)
                return;

            for (int row = 0; row < parameterCollection.Count; row++)
            {
                ParameterDefinition definition = parameterCollection[row].definition;
                if (definition.type != ParameterDefinition.EnParamType.TYPE_CAPTION)
                {
                    if (row == rowOfModeSelect_)
                    {
                        // The mode-select cell itself stays visible and editable so the mode can
                        // be changed again.
                        SetCell(DGridViewSettings[column,row], true, true, false);
                    }
                    else
                    {
                        bool visible = definition.IsVisible(selectedMode);
                        bool editable = definition.IsEditable(selectedMode);
                        string str;
                        if (identifier == "HEAT")
                            str = definition.GetInitial(sleevetypes[column]);
                        else
                            str = definition.GetInitial(selectedMode);
                        SetCell(DGridViewSettings[column,row], visible, editable, definition.IsNumeral(), str);
                        // Enum rows are rebuilt as a combo with the new mode's value list, or as a
                        // hidden text cell when the mode hides them.
                        if (definition.type == ParameterDefinition.EnParamType.TYPE_ENUM)
                        {
                            if (definition.IsVisible(selectedMode))
                            {
                                ReplaceCell(column, row, CreateComboBox(definition,
                                    DGridViewSettings[column,row], str));
                            }
                            else
                            {
                                ReplaceCell(column, row, CreateHiddenCell(DGridViewSettings[column,row], str));
                            }
                        }
                    }
                }
            }
            DGridViewSettings.ClearSelection();
        }

        /// <summary>
        /// Records the pressed cell and its column's mode, and on a combo cell starts editing and
        /// opens the list at once so one click is enough.
        /// </summary>
        void DGridViewSettings_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Left)
                return;
            if (DGridViewSettings.ColumnCount <= 0 || DGridViewSettings.RowCount <= 0)
                return;
            DataGridView.HitTestInfo htInfo = ((DataGridView)sender).HitTest(e.X, e.Y);
            if (htInfo.Type != DataGridViewHitTestType.Cell)
                return;

            int r = htInfo.RowIndex;
            int c = htInfo.ColumnIndex;
            DownCell.SetPosition(c, r);

            selectedMode = null;
            if (rowOfModeSelect_ >= 0)
                selectedMode = DGridViewSettings[c, rowOfModeSelect_].Value.ToString();

            if (!DGridViewSettings[c,r].GetType().Equals(typeof(System.Windows.Forms.DataGridViewComboBoxCell)))
                return;

            try
            {
                // The cell is only made current when it is the last row or the row below it is
                // displayed; otherwise, or when setting CurrentCell throws, nothing more happens.
                if (r == DGridViewSettings.RowCount - 1 ||
                    DGridViewSettings.Rows[r + 1].Displayed)
                {
                    DGridViewSettings.CurrentCell = DGridViewSettings[c, r];
                }
                else
                    return;
            }
            catch
            {
                return;
            }

            if (!DGridViewSettings.BeginEdit(true))
                return;

            if (DGridViewSettings.EditingControl.GetType().Equals(typeof(System.Windows.Forms.DataGridViewComboBoxEditingControl)))
                ((DataGridViewComboBoxEditingControl)DGridViewSettings.EditingControl).DroppedDown = true;

        }

        /// <summary>
        /// A left click that presses and releases on the same single cell opens an input dialog for
        /// editable date or numeric values; OK writes the result and commits it.
        /// </summary>
        void DGridViewSettings_MouseUp(object sender, MouseEventArgs e)
        {
            if (IsMemoryData)
                return;
            if (e.Button != MouseButtons.Left)
                return;
            if (DGridViewSettings.ColumnCount <= 0 || DGridViewSettings.RowCount <= 0)
                return;

            if (DGridViewSettings.SelectedCells.Count > 1)
                return;

            DataGridView.HitTestInfo htInfo = ((DataGridView)sender).HitTest(e.X, e.Y);
            if (htInfo.Type != DataGridViewHitTestType.Cell)
                return;

            int r = htInfo.RowIndex;
            int c = htInfo.ColumnIndex;
            if (!DownCell.IsEqual(c, r))
                return;

            ParameterDefinition definition = parameterCollection[r].definition;
            selectedMode = null;
            if (rowOfModeSelect_ >= 0)
                selectedMode = DGridViewSettings[c, rowOfModeSelect_].Value.ToString();

            if (DGridViewSettings[c, r].Value == null || !definition.IsEditable(selectedMode))
                return;

            if (definition.type == ParameterDefinition.EnParamType.TYPE_DATE)
            {
                FormDateInput frm = new FormDateInput(definition.min, definition.max,
                    (string)DGridViewSettings[c, r].Value);
                // The dialog is only shown when the cell's current value is in range for it.
                if (frm.IsValueInRange() && frm.ShowDialog() == DialogResult.OK)
                {
                    DGridViewSettings[c, r].Value = frm.resultValue;
                    DGridViewSettings.EndEdit();
                }
            }
            else if (definition.IsNumeral())
            {
                FormSliderInput frm = new FormSliderInput(definition, selectedMode, (string)DGridViewSettings[c, r].Value);
                if (frm.IsValueInRange() && frm.ShowDialog() == DialogResult.OK)
                {
                    DGridViewSettings[c, r].Value = frm.resultValue;
                    DGridViewSettings.EndEdit();
                }
            }
        }

        /// <summary>
        /// The grid reuses its combo editing control, so each handler is removed before being added
        /// to keep exactly one subscription.
        /// </summary>
        void DGridViewSettings_EditingControlShowing(object sender,
                DataGridViewEditingControlShowingEventArgs e)
        {
            if (IsMemoryData)
                return;

            ComboBox cb = e.Control as ComboBox;
            if (cb != null)
            {
                cb.KeyDown -= new KeyEventHandler(comboBox_KeyDown);
                cb.KeyDown += new KeyEventHandler(comboBox_KeyDown);
                cb.DropDownClosed -= new EventHandler(ComboBox_DropDownClosed);
                cb.DropDownClosed += new EventHandler(ComboBox_DropDownClosed);
            }
        }
        /// <summary>
        /// Typing on an open combo moves DownCell to the selected cell and drops the list, so
        /// DropDownClosed writes to the cell actually being edited.
        /// </summary>
        void comboBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (IsMemoryData)
                return;

            DownCell.SetPosition(DGridViewSettings.SelectedCells[0].ColumnIndex, DGridViewSettings.SelectedCells[0].RowIndex);
            ((DataGridViewComboBoxEditingControl)DGridViewSettings.EditingControl).DroppedDown = true;
        }

        /// <summary>
        /// Writes the chosen item into the remembered cell. Changing the mode-select row resets the
        /// whole column after a yes/no question; answering no cancels the edit.
        /// </summary>
        void ComboBox_DropDownClosed(object sender, EventArgs e)
        {
            if (IsMemoryData)
                return;

            string preValue = (string)DGridViewSettings[DownCell.Column, DownCell.Row].Value;
            string stringValue = (string)((ComboBox)sender).SelectedItem;

            if (DownCell.Row == rowOfModeSelect_)
            {
                DialogResult result = MessageBox.Show(FsmText.MESSAGE_RESET_ALL_PARAMETER, "Data Connection For 12 Series", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                if (result == DialogResult.Yes)
                {
                    DGridViewSettings[DownCell.Column, DownCell.Row].Value = stringValue;
                    selectedMode = stringValue;
                    if (parameterCollection[DownCell.Row].definition.identifier == ID_SLEEVETYPE)
                    {
                        // Lists in column No.1 have "BLANK" removed, so their index is one lower
                        // than SLEEVE_LIST's; with no "BLANK", index 0 maps to "60MM".
                        if ((string)((ComboBox)sender).Items[0] == "BLANK")
                            sleevetypes[DownCell.Column] = SLEEVE_LIST[((ComboBox)sender).SelectedIndex];
                        else
                            sleevetypes[DownCell.Column] = SLEEVE_LIST[((ComboBox)sender).SelectedIndex+1];
                    }
                        
                    ResetColumn(DownCell.Column);
                }
                else
                    DGridViewSettings.CancelEdit();
            }
            else
            {
                DGridViewSettings[DownCell.Column, DownCell.Row].Value = stringValue;
            }
            DGridViewSettings.EndEdit();
        }
        #endregion

        #region background action
        /// <summary>
        /// All five workers share one progress handler; each has its own work and completion
        /// handler. They are created on the UI thread in the constructor, so their progress and
        /// completion events run there.
        /// </summary>
        private void SetBackgroundWorker()
        {
            BackgroundWorkerDownload = new BackgroundWorker();
            BackgroundWorkerDownload.DoWork += new DoWorkEventHandler(BackgroundWorkerDownload_DoWork);
            BackgroundWorkerDownload.ProgressChanged += new ProgressChangedEventHandler(BackgroundWorker_ProgressChanged);
            BackgroundWorkerDownload.RunWorkerCompleted += new RunWorkerCompletedEventHandler(BackgroundWorkerDownload_RunWorkerCompleted);

            BackgroundWorkerUpload = new BackgroundWorker();
            BackgroundWorkerUpload.DoWork += new DoWorkEventHandler(BackgroundWorkerUpload_DoWork);
            BackgroundWorkerUpload.ProgressChanged += new ProgressChangedEventHandler(BackgroundWorker_ProgressChanged);
            BackgroundWorkerUpload.RunWorkerCompleted += new RunWorkerCompletedEventHandler(BackgroundWorkerUpload_RunWorkerCompleted);

            BackgroundWorkerSave = new BackgroundWorker();
            BackgroundWorkerSave.DoWork += new DoWorkEventHandler(BackgroundWorkerSave_DoWork);
            BackgroundWorkerSave.ProgressChanged += new ProgressChangedEventHandler(BackgroundWorker_ProgressChanged);
            BackgroundWorkerSave.RunWorkerCompleted += new RunWorkerCompletedEventHandler(BackgroundWorkerSave_RunWorkerCompleted);

            BackgroundWorkerLoad = new BackgroundWorker();
            BackgroundWorkerLoad.DoWork += new DoWorkEventHandler(BackgroundWorkerLoad_DoWork);
            BackgroundWorkerLoad.ProgressChanged += new ProgressChangedEventHandler(BackgroundWorker_ProgressChanged);
            BackgroundWorkerLoad.RunWorkerCompleted += new RunWorkerCompletedEventHandler(BackgroundWorkerLoad_RunWorkerCompleted);

            BackgroundWorkerExcel = new BackgroundWorker();
            BackgroundWorkerExcel.DoWork += new DoWorkEventHandler(BackgroundWorkerExcel_DoWork);
            BackgroundWorkerExcel.ProgressChanged += new ProgressChangedEventHandler(BackgroundWorker_ProgressChanged);
            BackgroundWorkerExcel.RunWorkerCompleted += new RunWorkerCompletedEventHandler(BackgroundWorkerExcel_RunWorkerCompleted);
        }
        private void BackgroundWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            progressUpdate(e.ProgressPercentage);
        }
        private void BackgroundWorkerDownload_DoWork(object sender, DoWorkEventArgs e)
        {
            // ReportProgress throws unless WorkerReportsProgress is set, so it is switched on
            // before the first report.
            BackgroundWorkerDownload.WorkerReportsProgress = true;

            BackgroundWorkerDownload.ReportProgress(0);

            // Requests each number in the panel's range in turn and stores the reply at its offset
            // from the start number.
            tmpDataStrings_ = new string[pnlIndex.Count];
            for (int i = pnlIndex.StartNumber; i <= pnlIndex.EndNumber; i++)
            {
                // The command is getCommand, then "-n" except on UTY, then on standard pages "|"
                // and each parameter identifier, so mode 5 with items A and B sends
                // getCommand-5|A|B.
                string sendStr = parameterCollection.getCommand;
                if (identifier != "UTY")
                    sendStr += "-" + i.ToString();

                if (!IsMemoryData)
                {
                    foreach (ParameterItem item in parameterCollection.parameters)
                        sendStr += "|" + item.definition.identifier;
                }

                {
                    string reply = "";
                    reply = FsmUSBComm.SendTextAndReceiveText(sendStr, 5000);
                    // An empty reply stops the loop and marks the result true, which the
                    // completion handler shows as a device error.
                    if (reply == null || reply == "")
                    {
                        e.Result = true;
                        return;
                    }
                    // On 12R splice pages, a reply without a BLANK fiber type that holds a
                    // FIBERCOUNT field of one or two digits gets the count joined to its fiber
                    // type.
                    if (identifier == "SPL" && modelName_ == "12R")
                    {
                        if (reply.IndexOf("FIBERTYPE=BLANK") < 0)
                        {
                            if(Regex.Match(reply, @"\|FIBERCOUNT=[\d]{1,2}\|").Index > 0)
                                reply = AddFiberCount(reply);
                        }
                    }

                    tmpDataStrings_[i - pnlIndex.StartNumber] = reply;
                    // Percent after each number: for the range 3 to 6 (Count 4), finishing 4
                    // reports 100 * 2 / 4 = 50.
                    BackgroundWorkerDownload.ReportProgress(100 * (i - pnlIndex.StartNumber + 1) / pnlIndex.Count);
                }
            }

            BackgroundWorkerDownload.ReportProgress(ConstantValue.PERCENT_100);
            completed = true;
            e.Result = false;
        }

        /// <summary>
        /// Takes the text after "FIBERCOUNT=" in the first field that contains it and appends it to
        /// every FIBERTYPE value, so "|FIBERTYPE=X|FIBERCOUNT=12|" becomes
        /// "|FIBERTYPE=X12|FIBERCOUNT=12|".
        /// </summary>
        private string AddFiberCount(string parameterString)
        {
            string fiberCount = "";
            foreach (string s in parameterString.Split('|'))
            {
                if (s.IndexOf("FIBERCOUNT=") >= 0)
                {
                    fiberCount = s.Replace("FIBERCOUNT=", "");
                    break;
                }
            }
            return Regex.Replace(parameterString, @"FIBERTYPE=([^\|]*)", "FIBERTYPE=${1}" + fiberCount);
        }

        /// <summary>
        /// Three outcomes: a device error shows a message and resets the progress bar; an
        /// unfinished run just restores the inputs; a finished one builds the grid and records its
        /// range. Only the last reports false.
        /// </summary>
        private void BackgroundWorkerDownload_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Result != null && e.Result.GetType() == typeof(bool) && (bool)e.Result)
            {
                FsmText.ShowErrorMessage(FsmText.ERROR_SPLICER_NOT_READY, "Data Connection");
                progressStart(0, ConstantValue.PERCENT_100, "");
                FsmUSBComm.EndTransfer();
                enableInputItems(true);
                OnDownloadCompleated(true);
                return;
            }

            if (!completed)
            {
                progressEnd();
                FsmUSBComm.EndTransfer();
                enableInputItems(true);
                OnDownloadCompleated(true);
                return;
            }

            SetDateGrid(FsmParam.modelName);
            // The range is recorded after the grid is built, so later uploads are checked against
            // exactly what was shown.
            startOfData = pnlIndex.StartNumber;
            endOfData = pnlIndex.EndNumber;

            progressEnd();
            FsmUSBComm.EndTransfer();
            enableInputItems(true);
            OnDownloadCompleated(false);
        }

        /// <summary>
        /// Sends each mode in the panel's range as one set command built from its grid column; any
        /// reply other than ACK stops the run with completed still false.
        /// </summary>
        private void BackgroundWorkerUpload_DoWork(object sender, DoWorkEventArgs e)
        {
            completed = false;

            FsmUSBComm.ClearBuffer();

            BackgroundWorkerUpload.WorkerReportsProgress = true;

            BackgroundWorkerUpload.ReportProgress(0);

            // The first column's number maps mode numbers to columns: with columns from No.3, mode
            // 5 reads column 2. If parsing fails the offset stays 0.
            int startColumnNumber = 0;
            if (identifier == "SPL" || identifier == "HEAT")
            {
                try
                {
                    startColumnNumber = int.Parse(((string)DGridViewSettings.Columns[0].HeaderCell.Value).Replace(NUMBERING, ""));
                }
                catch { }
            }
            for (int modeNumber = pnlIndex.StartNumber; modeNumber <= pnlIndex.EndNumber; modeNumber++)
            {
                string fibermode = null;
                if (rowOfModeSelect_ >= 0)
                    fibermode = (string)DGridViewSettings[modeNumber - startColumnNumber, rowOfModeSelect_].Value;

                string sendStr = "";
                // Each non-caption row adds "|ID=value". Memory pages convert display text with
                // ReplaceTextToValue, standard pages with ReplaceTextToCommand.
                for (int row = 0; row < DGridViewSettings.RowCount; row++)
                {
                    DataGridViewCell cell = DGridViewSettings[modeNumber - startColumnNumber, row];
                    ParameterDefinition definition = parameterCollection[row].definition;
                    if (definition.type != ParameterDefinition.EnParamType.TYPE_CAPTION)
                    {
                        if (IsMemoryData)
                        {
                            sendStr += "|" + definition.identifier + "=" + definition.ReplaceTextToValue((string)cell.Value,fibermode);
                        }
                        else
                        {
                            // A BLANK fiber or sleeve type sends only itself with fixed titles,
                            // "|...=BLANK|MODETITLE1=BLANK|MODETITLE2=", and stops adding rows for
                            // that mode.
                            if ((definition.identifier == ID_FIBERTYPE
                                    || definition.identifier == ID_SLEEVETYPE)
                                && fibermode == "BLANK")
                            {
                                sendStr += "|" + definition.identifier + "=BLANK|MODETITLE1=BLANK|MODETITLE2=";
                                break;
                            }
                            // On 12R the downloaded fiber type has the fiber count appended (see
                            // AddFiberCount), so its one or two trailing digits are stripped
                            // before sending it back.
                            if(modelName_ == "12R" && definition.identifier == ID_FIBERTYPE)
                                sendStr += "|" + definition.identifier + "=" + Regex.Replace(definition.ReplaceTextToCommand((string)cell.Value, fibermode), @"\d{1,2}$", "");
                            else
                            {
                                // On SPL pages an identifier can occur on more than one row: a
                                // later row hidden in this mode is skipped, and a visible one
                                // replaces the earlier field, so the last visible row's value is
                                // sent.
                                if (identifier == "SPL" &&
                                    sendStr.IndexOf("|" + definition.identifier + "=") >= 0)
                                {
                                    if (!definition.IsVisible(fibermode))
                                        continue;
                                    sendStr = Regex.Replace(sendStr, @"\|" + definition.identifier + @"=[^\|]*", "");
                                }
                                // Sleeve type is sent from the sleevetypes array, not from the
                                // cell text, because the cell holds the display text while the
                                // array holds the raw code; that array is indexed by grid column,
                                // like the cell.
                                if (definition.identifier == ID_SLEEVETYPE)
                                    sendStr += "|" + definition.identifier + "=" + sleevetypes[modeNumber - startColumnNumber];
                                else
                                    sendStr += "|" + definition.identifier + "=" + definition.ReplaceTextToCommand((string)cell.Value, fibermode);
                            }

                        }
                    }
                }
                string reply = "";
                string command;
                // UTY has no mode number; others send "setCommand-n|...", for example
                // setCommand-5|A=1|B=2.
                if (identifier == "UTY")
                    command = parameterCollection.setCommand + sendStr;
                else
                    command = parameterCollection.setCommand + "-" + modeNumber.ToString() + sendStr;

                reply = FsmUSBComm.SendTextAndReceiveText(command, 5000);
                if (reply == null || reply != FsmUSBComm.ResponseCodes.ACK)
                {
                    FsmText.ShowErrorMessage(FsmText.ERROR_SPLICER_NOT_READY, "Data Connection");
                    return;
                }

                BackgroundWorkerUpload.ReportProgress(100 * (modeNumber - pnlIndex.StartNumber + 1) / pnlIndex.Count);
            }

            BackgroundWorkerUpload.ReportProgress(ConstantValue.PERCENT_100);
            completed = true;
        }
        /// <summary>
        /// Both outcomes end the transfer and re-enable the inputs; only the reported flag differs.
        /// </summary>
        private void BackgroundWorkerUpload_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (completed)
            {
                progressEnd();
                FsmUSBComm.EndTransfer();
                enableInputItems(true);
                OnUploadCompleated(false);
                return;
            }

            progressEnd();
            FsmUSBComm.EndTransfer();
            enableInputItems(true);
            OnUploadCompleated(true);
        }


        /// <summary>
        /// Builds the whole file text into slot 0 of tmpDataStrings_; the completion handler
        /// compresses and writes it on the UI thread.
        /// </summary>
        private void BackgroundWorkerSave_DoWork(object sender, DoWorkEventArgs e)
        {
            BackgroundWorkerSave.WorkerReportsProgress = true;

            tmpDataStrings_[0] = ConvertValuesToString();

            BackgroundWorkerSave.ReportProgress(ConstantValue.PERCENT_100);
            completed = true;

        }
        /// <summary>
        /// The text is encoded as ASCII, so any non-ASCII character is written as '?'. A true
        /// return from GZipCompress counts as failure, and either failure shows one message; the
        /// finally block restores the page in every case.
        /// </summary>
        private void BackgroundWorkerSave_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                if (!completed)
                    throw new CompressException("");

                byte[] saveData = System.Text.Encoding.ASCII.GetBytes(tmpDataStrings_[0]);
                byte[] saveBuf = null;

                if (Compress.GZipCompress(saveData, ref saveBuf))
                    throw new CompressException("");

                Compress.WriteFileStream(saveloadFileName, saveBuf);
            }
            catch (CompressException)
            {
                FsmText.ShowErrorMessage(FsmText.MESSAGE_FAILURE, "Data Connection");
            }
            finally
            {
                progressEnd();
                FsmUSBComm.EndTransfer();
                enableInputItems(true);
            }
        }
        /// <summary>
        /// Reads and decompresses the file (a true return means failure), then keeps the body
        /// between the two "\0" + ID markers that ConvertValuesToString puts at both ends.
        /// </summary>
        private void BackgroundWorkerLoad_DoWork(object sender, DoWorkEventArgs e)
        {
            BackgroundWorkerLoad.WorkerReportsProgress = true;

            completed = false;
            try
            {
                byte[] loadData = Compress.ReadFileStream(saveloadFileName);
                byte[] loadBuf = new byte[10240000];

                if (Compress.GZipDecompress(loadData, ref loadBuf))
                    throw new CompressException("");

                string tmpString = System.Text.Encoding.ASCII.GetString(loadBuf);

                // "\0SPL<body>\0SPL" splits into "", body and the trailing rest, so three parts
                // are required; a file saved by a page with another ID has no marker and is
                // rejected.
                string[] loadString = tmpString.Split(new string[] { "\0" + identifier }, StringSplitOptions.None);
                if (loadString.Length != 3)
                    throw new CompressException("");
                
                tmpDataStrings_ = new string[] { loadString[1] };  
            }
            catch (CompressException)
            {
                e.Result = true;
                return;
            }

            BackgroundWorkerLoad.ReportProgress(ConstantValue.PERCENT_100);
            completed = true;
        }
        /// <summary>
        /// A bad file clears the grid. When SetStringSetting rejects the text it has already ended
        /// the transfer and progress itself, so only the message and the inputs remain here.
        /// </summary>
        private void BackgroundWorkerLoad_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (!completed)
            {
                FsmText.ShowErrorMessage(FsmText.ERROR_FILE_NOT_PROPER, "Data Connection");
                ClearGrid();
                FsmUSBComm.EndTransfer();
                enableInputItems(true);
                progressEnd();
                return;
            }
            if (SetStringSetting(tmpDataStrings_[0]))
            {
                FsmText.ShowErrorMessage(FsmText.ERROR_FILE_NOT_PROPER, "Data Connection");
                enableInputItems(true);
                return;
            }
            startOfData = pnlIndex.StartNumber;
            endOfData = pnlIndex.EndNumber;
            FsmUSBComm.EndTransfer();
            enableInputItems(true);
            progressEnd();
        }


        /// <summary>
        /// Copies the grid into a C1FlexGrid per workbook: cell [1,1] gets the top-left header,
        /// column 1 the row headers, row 1 the column headers and widths, and data sits two rows
        /// and two columns in.
        /// </summary>
        private void BackgroundWorkerExcel_DoWork(object sender, DoWorkEventArgs e)
        {
            C1.Win.C1FlexGrid.C1FlexGrid glid = new C1.Win.C1FlexGrid.C1FlexGrid();
            int col_max;
            int fileCount = 0;

            completed = false;
            BackgroundWorkerExcel.WorkerReportsProgress = true;
            fileCount = DGridViewSettings.ColumnCount / EXCEL_MAX;

            for (int n = 0; n <= fileCount; n++)
            {
                glid.Clear();
                glid.Cols[1].Width = 210;
                // The last workbook takes the remaining columns: 600 columns give 255, 255 and
                // then 600 - 2 * 255 = 90.
                if (n == fileCount)
                    col_max = DGridViewSettings.ColumnCount - n * EXCEL_MAX;
                else
                    col_max = EXCEL_MAX;

                glid.Rows.Count = DGridViewSettings.RowCount + 2;
                glid.Cols.Count = col_max + 2;

                glid[1, 1] = DGridViewSettings.TopLeftHeaderCell.Value;
                for (int row = 0; row < DGridViewSettings.RowCount; row++)
                {
                    glid[row + 2, 1] = DGridViewSettings.Rows[row].HeaderCell.Value;
                }
                for (int col = 0; col < col_max; col++)
                {
                    glid[1, col + 2] = DGridViewSettings.Columns[col + n * EXCEL_MAX].HeaderText;
                    glid.Cols[col + 2].Width = DGridViewSettings.Columns[col + n * EXCEL_MAX].Width;
                }
                for (int col = 0; col < col_max; col++)
                {
                    for (int row = 0; row < DGridViewSettings.RowCount; row++)
                    {
                        // On SPL pages values hidden by that column's fiber mode are exported as
                        // empty text.
                        if (identifier == "SPL" &&
                            !parameterCollection[row].definition.IsVisible((string)DGridViewSettings[col + n * EXCEL_MAX, rowOfModeSelect_].Value))
                        {
                            glid[row + 2, col + 2] = "";
                        }
                        else
                        {
                            glid[row + 2, col + 2] = DGridViewSettings[col + n * EXCEL_MAX, row].Value;
                        }
                    }
                    BackgroundWorkerExcel.ReportProgress(100 * (col + n * 256) / DGridViewSettings.ColumnCount);
                }

                string name;
                if (n == 0)
                {
                    name = saveloadFileName;
                }
                else
                {
                    // Later workbooks replace the last four characters with "_n.xls", so data.xls
                    // gives data_2.xls for n = 1.
                    name = saveloadFileName.Substring(0, saveloadFileName.Length - 4) + "_" + (n + 1).ToString() + ".xls";
                }
                glid.SaveExcel(name);
            }

            BackgroundWorkerExcel.ReportProgress(ConstantValue.PERCENT_100);
            completed = true;
        }
        private void BackgroundWorkerExcel_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (!completed)
                FsmText.ShowErrorMessage(FsmText.MESSAGE_FAILURE, "Data Connection");
            FsmUSBComm.EndTransfer();
            enableInputItems(true);
            progressEnd();
        }

        /// <summary>
        /// Same export as the Excel worker but on the caller's thread, with caller-given file and
        /// sheet names and without the top-left header and column widths.
        /// </summary>
        public void SaveDataToExcel(string fileName, string sheetName)
        {
            C1.Win.C1FlexGrid.C1FlexGrid glid = new C1.Win.C1FlexGrid.C1FlexGrid();
            int col_max;
            int fileCount = 0;

            BackgroundWorkerExcel.WorkerReportsProgress = true;
            fileCount = DGridViewSettings.ColumnCount / EXCEL_MAX;

            for (int n = 0; n <= fileCount; n++)
            {
                glid.Clear();
                glid.Cols[1].Width = 210;
                if (n == fileCount)
                    col_max = DGridViewSettings.ColumnCount - n * EXCEL_MAX;
                else
                    col_max = EXCEL_MAX;

                glid.Rows.Count = DGridViewSettings.RowCount + 2;
                glid.Cols.Count = col_max + 2;
                for (int row = 0; row < DGridViewSettings.RowCount; row++)
                {
                    glid[row + 2, 1] = DGridViewSettings.Rows[row].HeaderCell.Value;
                }
                for (int col = 0; col < col_max; col++)
                {
                    glid[1, col + 2] = DGridViewSettings.Columns[col + n * EXCEL_MAX].HeaderText;
                }
                for (int col = 0; col < col_max; col++)
                {
                    for (int row = 0; row < DGridViewSettings.RowCount; row++)
                    {
                        if (identifier == "SPL" &&
                            !parameterCollection[row].definition.IsVisible((string)DGridViewSettings[col + n * EXCEL_MAX, rowOfModeSelect_].Value))
                        {
                            glid[row + 2, col + 2] = "";
                        }
                        else
                        {
                            glid[row + 2, col + 2] = DGridViewSettings[col + n * EXCEL_MAX, row].Value;
                        }
                    }
                    BackgroundWorkerExcel.ReportProgress(100 * (col + n * 256) / DGridViewSettings.ColumnCount);
                }

                string name;
                if (n == 0)
                {
                    name = fileName;
                }
                else
                {
                    name = fileName.Substring(0, fileName.Length - 4) + "_" + (n + 1).ToString() + ".xls";
                }
                glid.SaveExcel(name, sheetName);
            }
            BackgroundWorkerExcel.ReportProgress(ConstantValue.PERCENT_100);
            completed = true;
        }
        #endregion

        #region convert setting
        /// <summary>
        /// The result is the file body that btnSave_Click writes and SetStringSetting reads back.
        /// </summary>
        public string ConvertValuesToString()
        {
            if (IsMemoryData)
                return ConvertValuesToStringMem();
            else
                return ConvertValuesToStringStd();
        }
        /// <summary>
        /// Layout: "\0ID\0InfoModel=M|HeaterType=NONE|SN=s|EN=e\0Info\0Value", then for each mode
        /// "n\0=|ID=value..." joined by "\0|", then "\0Value\0ID". Each of "\0Info" and "\0Value"
        /// therefore occurs twice, which SetStringSetting relies on.
        /// </summary>
        public string ConvertValuesToStringStd()
        {
            string startNumber = null;
            string endNumber = null;

            // Without an index panel the range is written as 0 to 0 and the panel is set to 1 to
            // 1, so the loop runs once with the header "Value".
            if (pnlIndex.IsEnable)
            {
                startNumber = pnlIndex.StartNumber.ToString();
                endNumber = pnlIndex.EndNumber.ToString();
            }
            else
            {
                this.Invoke(new DelTouchControl(() => { pnlIndex.SetRange(1, 1); }));
                startNumber = "0";
                endNumber = "0";
            }

            string str = "\0" + identifier;
            str += "\0InfoModel=" + modelName_ + "|HeaterType=NONE|SN=" + startNumber + "|EN=" + endNumber + "\0" + "Info";

            str += "\0Value";

            // The first column's number maps mode numbers to columns, as in the upload worker; it
            // stays 1 when parsing fails or on other pages.
            int firstColumnNumber = 1;
            if (identifier == "SPL" || identifier == "HEAT")
            {
                try
                {
                    firstColumnNumber = int.Parse(((string)DGridViewSettings.Columns[0].HeaderCell.Value).Replace(NUMBERING, ""));
                }
                catch { }
            }
            for (int modeNumber = pnlIndex.StartNumber; modeNumber <= pnlIndex.EndNumber; modeNumber++)
            {
                string fibermode = null;
                if (pnlIndex.IsEnable && rowOfModeSelect_ >= 0)
                {
                    fibermode = (string)DGridViewSettings[modeNumber - firstColumnNumber, rowOfModeSelect_].Value;
                }
                string header = "Value";
                if (pnlIndex.IsEnable)
                {
                    header = DGridViewSettings.Columns[modeNumber - firstColumnNumber].HeaderText.Replace(NUMBERING, "");
                }
                str += header + "\0=";
                string values = "";
                for (int row = 0; row < parameterCollection.Count; row++)
                {
                    ParameterDefinition definition = parameterCollection[row].definition;
                    if (definition.type != ParameterDefinition.EnParamType.TYPE_CAPTION)
                    {
                        // Duplicate identifiers follow the same rule as the upload: a hidden later
                        // row is skipped, a visible one replaces the earlier field.
                        if (identifier == "SPL" && values.IndexOf("|" + definition.identifier + "=") >= 0)
                        {
                            if (!definition.IsVisible(fibermode))
                                continue;
                            values = Regex.Replace(values, @"\|" + definition.identifier + @"=[^\|]*", "");
                        }
                        if (definition.identifier == ID_SLEEVETYPE)
                        {
                            // Sleeve type is saved as its raw code from sleevetypes, as in the
                            // upload.
                            values += "|" + definition.identifier + "=" + sleevetypes[modeNumber - firstColumnNumber];
                        }
                        else
                        {
                            values += "|" + definition.identifier + "=" + definition.ReplaceTextToCommand((string)DGridViewSettings[modeNumber - firstColumnNumber, row].Value, fibermode);
                        }
                    }
                }
                str += values;
                // The separator is added only between records, not after the last.
                if (modeNumber == pnlIndex.EndNumber)
                    break;
                str += "\0|";
            }

            str += "\0Value";
            str += "\0" + identifier;
            return str;
        }
        /// <summary>
        /// Memory files store each record's raw reply from MemoryBuffer; the header counts from the
        /// panel's minimum, so with minimum 1 record 4 is headed "4".
        /// </summary>
        public string ConvertValuesToStringMem()
        {
            string startNumber = null;
            string endNumber = null;

            startNumber = pnlIndex.StartNumber.ToString();
            endNumber = pnlIndex.EndNumber.ToString();

            string str = "\0" + identifier;
            str += "\0InfoModel=" + modelName_ + "|HeaterType=NONE|SN=" + startNumber + "|EN=" + endNumber + "\0" + "Info";
            str += "\0Value";

            for (int pageNumber = pnlIndex.StartNumber; pageNumber <= pnlIndex.EndNumber; pageNumber++)
            {
                string header = "Value";
                if (pnlIndex.IsEnable)
                {
                    header = (pageNumber - pnlIndex.MinStartNumber + 1).ToString();
                }
                str += header + "\0=";
                str += MemoryBuffer[pageNumber - pnlIndex.StartNumber];
                if (pageNumber == pnlIndex.EndNumber)
                    break;
                str += "\0|";
            }

            str += "\0Value";
            str += "\0" + identifier;
            return str;
        }
        #endregion

        #region loading setting
        // Returns true when the string is damaged; the grid is then left as it was.
        public bool SetStringSetting(string s)
        {
            // Nothing is changed until the info section, all four info keys and both numbers have
            // been read; each failure ends the transfer and progress itself and returns true.
            string[] w;

            string infowk = "";
            string datawk = "";

            w = s.Split(new string[] { "\0Info" }, StringSplitOptions.None);
            if (w.Length == 3)
                infowk = w[1];

            w = s.Split(new string[] { "\0Value" }, StringSplitOptions.None);
            if (w.Length == 3)
                datawk = w[1];

            if (datawk == "" || infowk == "")
            {
                FsmUSBComm.EndTransfer();
                this.Invoke(progressEnd);
                return true;
            }

            // Values come back in the order asked for: model, heater type, first and last number.
            w = SearchString(infowk, new string[] { "Model", "HeaterType", "SN", "EN" });
            if (w == null)
            {
                FsmUSBComm.EndTransfer();
                this.Invoke(progressEnd);
                return true;
            }

            string tmpModelName = w[0];
            int tmpStartOfData;
            int tmpEndOfData;

            try
            {
                tmpStartOfData = int.Parse(w[2]);
                tmpEndOfData = int.Parse(w[3]);
            }
            catch
            {
                FsmUSBComm.EndTransfer();
                this.Invoke(progressEnd);
                return true;
            }
            
            startOfData = tmpStartOfData;
            endOfData = tmpEndOfData;
            modelName_ = tmpModelName;

            // SetRange goes through Invoke because the panel is a control; the slot array is then
            // sized from the new range.
            this.Invoke(new Action<int, int>(pnlIndex.SetRange), tmpStartOfData, tmpEndOfData);
            tmpDataStrings_ = new string[pnlIndex.Count];
            w = datawk.Split(new string[] { "\0|" }, StringSplitOptions.None);

            if (pnlIndex.IsEnable)
            {
                // Each record is "n\0=body" and lands at slot n minus the start number, so with
                // SN=3 the record "5\0=..." fills slot 2.
                for (int i = 0; i < w.Length; i++)
                {
                    string[] vv = w[i].Split(new string[] { "\0=" }, StringSplitOptions.None);
                    tmpDataStrings_[int.Parse(vv[0]) - pnlIndex.StartNumber] = vv[1];
                }
            }
            else
            {
                // Files without an index panel hold one record, stored in slot 0.
                string[] vv = w[0].Split(new string[] { "\0=" }, StringSplitOptions.None);
                tmpDataStrings_[0] = vv[1];
            }
            // The grid is built for the model named in the file, not the model currently
            // connected.
            this.Invoke(new Action<string>(SetDateGrid), tmpModelName);
            return false;
        }
        #endregion

        #region grid setting
        /// <summary>
        /// The memory layout depends on IsMassSplicer, which reads modelName_ rather than the
        /// argument; standard pages are cleared first.
        /// </summary>
        public void SetDateGrid(string modelName)
        {
            if (IsMemoryData)
            {
                if (IsMassSplicer())
                    SetDateGridMemForMass(modelName);
                else
                    SetDataGridMem(modelName);
            }
            else
            {
                ClearGrid();
                SetDataGridStd(modelName);
            }
            return;
        }
        /// <summary>
        /// One column per mode number and one row per parameter. The default cell style paints text
        /// in the background colour, so any cell SetCell does not style stays blank.
        /// </summary>
        public void SetDataGridStd(string modelName)
        {
            this.Invoke(progressUpdate, 0);
            DGridViewSettings.RowHeadersVisible = true;
            DGridViewSettings.ColumnHeadersVisible = true;
            DGridViewSettings.EditMode = DataGridViewEditMode.EditOnF2;
            DGridViewSettings.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders;
            DGridViewSettings.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            DGridViewSettings.GridColor = DCVisual.GridCell.COLOR_BORDER;

            DownCell.ResetPosition();
            DGridViewSettings.ColumnCount = pnlIndex.Count;
            DGridViewSettings.RowCount = parameterCollection.Count;
            DGridViewSettings.ShowCellToolTips = false;

            DGridViewSettings.DefaultCellStyle.Font = DCVisual.GridCell.FONT_CELL;
            DGridViewSettings.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            DGridViewSettings.DefaultCellStyle.BackColor = DCVisual.GridCell.COLOR_BACK_DISABLE;
            DGridViewSettings.DefaultCellStyle.ForeColor = DCVisual.GridCell.COLOR_BACK_DISABLE;
            DGridViewSettings.DefaultCellStyle.SelectionBackColor = DCVisual.GridCell.COLOR_BACK_DISABLE;
            DGridViewSettings.DefaultCellStyle.SelectionForeColor = DCVisual.GridCell.COLOR_BACK_DISABLE;
            DGridViewSettings.ColumnHeadersDefaultCellStyle.Font = DCVisual.GridCell.FONT_CELL;
            DGridViewSettings.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            DGridViewSettings.RowHeadersDefaultCellStyle.Font = DCVisual.GridCell.FONT_CELL;
            DGridViewSettings.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;


            // With no mode numbers (UTY) the single column keeps no "No." header.
            if (pnlIndex.EndNumber >= 1)
            {
                for (int i = pnlIndex.StartNumber; i <= pnlIndex.EndNumber; i++)
                {
                    DataGridViewColumn column = DGridViewSettings.Columns[i - pnlIndex.StartNumber];
                    column.HeaderText = NUMBERING + i.ToString();
                    column.Width = DCVisual.GridCell.CELL_WIDTH;
                    column.SortMode = DataGridViewColumnSortMode.NotSortable;
                }
            }
            else
            {
                DataGridViewColumn column = DGridViewSettings.Columns[0];
                column.Width = DCVisual.GridCell.CELL_WIDTH;
                column.SortMode = DataGridViewColumnSortMode.NotSortable;
            }

            // Caption rows get a bold dark header and indent the rows after them by two spaces;
            // units follow in brackets, as "  Name [unit]". The mode-select row is the fiber type
            // row on SPL and the sleeve type row on HEAT.
            rowOfModeSelect_ = -1;
            string idnt = "";

            for (int index = 0; index < parameterCollection.Count; index++)
            {
                ParameterDefinition definition = parameterCollection[index].definition;
                DataGridViewRow row = DGridViewSettings.Rows[index];
                row.Height = DCVisual.GridCell.CELL_HEIGHT;
                if (definition.type == ParameterDefinition.EnParamType.TYPE_CAPTION)
                {
                    row.HeaderCell.Value = definition.name;
                    row.HeaderCell.Style.Font = DCVisual.GridCell.FONT_TITLE_CELL;
                    row.HeaderCell.Style.BackColor = Color.DarkGray;
                    idnt = "  ";
                }
                else
                {
                    row.HeaderCell.Value = idnt + definition.name;
                    if (definition.unit != null && definition.unit != "")
                        row.HeaderCell.Value += " [" + definition.unit + "]";
                }
                if ((definition.identifier == ID_FIBERTYPE && identifier == "SPL") ||
                    (definition.identifier == ID_SLEEVETYPE && identifier == "HEAT"))
                {
                    rowOfModeSelect_ = index;
                }
            }
            // Mono leaves the header width to be sized on request.
            DGridViewSettings.AutoResizeRowHeadersWidth(DGridViewSettings.RowHeadersWidthSizeMode);

            // For each column the reply is loaded into the collection, its mode is read, and each
            // row's command value is turned into display text for that mode.
            for (int column = 0; column < pnlIndex.Count; column++)
            {
                parameterCollection.SetValues(tmpDataStrings_[column]);

                selectedMode = parameterCollection.GetModeName(rowOfModeSelect_);

                for (int row = 0; row < parameterCollection.Count; row++)
                {
                    ParameterDefinition definition = parameterCollection[row].definition;
                    DataGridViewCell cell = DGridViewSettings[column, row];

                    if (definition.type == ParameterDefinition.EnParamType.TYPE_CAPTION)
                    {
                        SetCell(cell, false, false, false);
                        cell.Style.BackColor = DCVisual.GridCell.COLOR_BACK_TITLE;
                        cell.Style.SelectionBackColor = cell.Style.BackColor;
                    }
                    else
                    {
                        string replaced = definition.ReplaceCommandToText(parameterCollection[row].value, selectedMode);

                        if (definition.identifier == ID_SLEEVETYPE)
                        {
                            sleevetypes[column] = parameterCollection[row].value;
                        }

                        bool visible = definition.IsVisible(selectedMode);
                        bool editable = definition.IsEditable(selectedMode);
                        // Hidden rows still keep their value, read-only and in the default
                        // invisible colours, so saving and uploading can still read it.
                        if (visible)
                            SetCell(cell, visible, editable, definition.IsNumeral(), replaced);
                        else
                        {
                            cell.ReadOnly = true;
                            cell.Value = replaced;
                        }

                        if (definition.type == ParameterDefinition.EnParamType.TYPE_ENUM)
                        {
                            if (definition.IsVisible(selectedMode))
                            {
                                DataGridViewComboBoxCell comboboxcell = CreateComboBox(definition,cell, replaced);
                                // Column No.1 cannot be set to BLANK, so its fiber and sleeve
                                // lists lose that item.
                                if (DGridViewSettings.Columns[column].HeaderCell.Value != null && (string)DGridViewSettings.Columns[column].HeaderCell.Value == "No.1")
                                {
                                    if (definition.identifier == ID_FIBERTYPE || definition.identifier == ID_SLEEVETYPE)
                                        comboboxcell.Items.Remove("BLANK");
                                }
                                // On 12R the fiber list is filtered by locale: JAPAN drops items
                                // starting "MM", others drop items starting "GI". The items are
                                // copied first because removing them while enumerating the
                                // collection itself would throw.
                                if (modelName_ == "12R" && definition.identifier == ID_FIBERTYPE)
                                {
                                    object[] array = new object[comboboxcell.Items.Count];
                                    comboboxcell.Items.CopyTo(array, 0);
                                    foreach (string item in array)
                                    {
                                        if (((TabFormParameter)parent_).Locale == "JAPAN")
                                        {
                                            if (item.IndexOf("MM") == 0)
                                                comboboxcell.Items.Remove(item);
                                        }
                                        else
                                        {
                                            if (item.IndexOf("GI") == 0)
                                                comboboxcell.Items.Remove(item);
                                        }
                                    }
                                }
                                ReplaceCell(column, row, comboboxcell);
                            }
                        }
                    }
                }
                this.Invoke(progressUpdate, (int)(100.0 * column / pnlIndex.Count));
            }
        }

        /// <summary>
        /// Fills the list with language names for the owner's locale or with the value list for
        /// selectedMode. A value missing from the list is added so the combo can show it; an empty
        /// value leaves the combo unset.
        /// </summary>
        private DataGridViewComboBoxCell CreateComboBox(ParameterDefinition definition,DataGridViewCell cell, string value)
        {
            DataGridViewComboBoxCell comboboxcell = new DataGridViewComboBoxCell();
            string[] list = new string[0];
            if (definition.identifier == "LANGUAGE")
            {
                list = definition.GetLanguageList(((TabFormParameter)parent_).Locale);
            }
            else
            {
                list = definition.GetValueList(selectedMode);
            }
            comboboxcell.Items.AddRange(list);
            comboboxcell.Style = cell.Style;
            if (value != "")
            {
                if (Array.IndexOf(list, value) < 0)
                    comboboxcell.Items.Add(value);
                comboboxcell.Value = value;
            }
            return comboboxcell;
        }
        /// <summary>
        /// Text cell whose text colour equals its background, so the value is kept but not visible.
        /// </summary>
        private DataGridViewTextBoxCell CreateHiddenCell(DataGridViewCell cell, string value)
        {
            DataGridViewTextBoxCell textboxcell = new DataGridViewTextBoxCell();
            textboxcell.Style = cell.Style;
            textboxcell.Style.BackColor = DCVisual.GridCell.COLOR_BACK_DISABLE;
            textboxcell.Style.ForeColor = DCVisual.GridCell.COLOR_BACK_DISABLE;
            textboxcell.Style.SelectionBackColor = DCVisual.GridCell.COLOR_BACK_DISABLE;
            textboxcell.Style.SelectionForeColor = DCVisual.GridCell.COLOR_BACK_DISABLE;
            textboxcell.Value = value;
            return textboxcell;
        }


        /// <summary>
        /// One row per record and one column per parameter, with the ERR item spread over as many
        /// columns as the record with the most errors needs; ColumnCount is the item count plus
        /// errorCount - 1, so 8 items and up to 3 errors give 10 columns.
        /// </summary>
        public void SetDataGridMem(string modelName)
        {
            MemoryBuffer = new string[tmpDataStrings_.Length];
            for (int i = 0; i < tmpDataStrings_.Length; i++)
            {
                MemoryBuffer[i] = tmpDataStrings_[i];
            }

            this.Invoke(progressUpdate, 0);
            DGridViewSettings.RowHeadersVisible = true;
            DGridViewSettings.ColumnHeadersVisible = true;
            DGridViewSettings.EditMode = DataGridViewEditMode.EditOnF2;
            DGridViewSettings.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
            DGridViewSettings.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            DGridViewSettings.GridColor = DCVisual.GridCell.COLOR_BORDER;
            DownCell.ResetPosition();

            int errorCount = GetErrorCount(tmpDataStrings_);
            DGridViewSettings.ColumnCount = parameterCollection.Count + errorCount - 1;
            DGridViewSettings.RowCount = pnlIndex.Count;

            DGridViewSettings.TopLeftHeaderCell.Value = FsmText.LABEL_MEMORY_NO;
            DGridViewSettings.TopLeftHeaderCell.Style.Font = DCVisual.GridCell.FONT_TITLE_CELL_FOR_MEM;
            DGridViewSettings.TopLeftHeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            DGridViewSettings.DefaultCellStyle.Font = DCVisual.GridCell.FONT_CELL;
            DGridViewSettings.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            DGridViewSettings.ColumnHeadersDefaultCellStyle.Font = DCVisual.GridCell.FONT_TITLE_CELL;
            DGridViewSettings.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            DGridViewSettings.RowHeadersDefaultCellStyle.Font = DCVisual.GridCell.FONT_TITLE_CELL_FOR_MEM;
            DGridViewSettings.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;

            if (pnlIndex.EndNumber > 0)
            {
                for (int i = pnlIndex.StartNumber; i <= pnlIndex.EndNumber; i++)
                {
                    DataGridViewRow row = DGridViewSettings.Rows[i-pnlIndex.StartNumber];
                    row.HeaderCell.Value = NUMBERING + i.ToString();
                    row.Height = DCVisual.GridCell.CELL_HEIGHT;
                }
            }

            rowOfModeSelect_ = -1;
            // Clones are filled per record so the shared collection's values are left untouched.
            ParameterItem[] copyItems = new ParameterItem[parameterCollection.Count];
            for (int i = 0; i < parameterCollection.Count; i++)
            {
                copyItems[i] = parameterCollection[i].Clone();
            }

            for (int i = 0; i < copyItems.Length; i++)
            {
                ParameterDefinition definition = copyItems[i].definition;
                DataGridViewColumn column = DGridViewSettings.Columns[i];
                int w = 0;
                string t = "";
                try
                {
                    // A definition name holds "header,width", so "Date,120" gives header Date and
                    // width 120; a name that does not parse shows the device error and stops
                    // building.
                    w = int.Parse(definition.name.Split(',')[1]);
                    t = definition.name.Split(',')[0];
                }
                catch
                {
                    FsmText.ShowErrorMessage(FsmText.ERROR_SPLICER_NOT_READY, "Data Connection");
                    return;
                }
                column.HeaderText = t;
                column.Width = w;
                column.SortMode = DataGridViewColumnSortMode.NotSortable;
                // Columns past the parameter columns take the ERR column's width.
                if (definition.identifier == "ERR")
                {
                    for (int err = copyItems.Length; err < DGridViewSettings.ColumnCount; err++)
                    {
                        column = DGridViewSettings.Columns[err];
                        column.Width = w;
                        column.SortMode = DataGridViewColumnSortMode.NotSortable;
                    }
                }
            }

            for (int recordRow = 0; recordRow < pnlIndex.Count; recordRow++)
            {
                // ERR values arrive as comma-joined text from ConvertErr; each part goes into its
                // own cell and positions past the record's errors are hidden. Rows alternate
                // colours by record parity, and units are appended to values.
                SetParamToValue(tmpDataStrings_[recordRow], ref copyItems);
                for (int item = 0; item < copyItems.Length; item++)
                {
                    ParameterDefinition definition = copyItems[item].definition;
                    if (definition.identifier == "ERR")
                    {
                        string buf = "";
                        if (copyItems[item].value != null)
                            buf = copyItems[item].value;
                        string[] errs = buf.Split(new char[] { ',' });

                        for (int err = 0; err < errorCount; err++)
                        {
                            if (err >= errs.Length)
                            {
                                DataGridViewCell cell = DGridViewSettings[item + err, recordRow];
                                SetCell(cell, false, false, false);
                                cell.Style.BackColor = ((recordRow % 2) == 0) ? DCVisual.GridCell.COLOR_BACK_MEM_EVEN : DCVisual.GridCell.COLOR_BACK_MEM_ODD;
                            }
                            else
                            {
                                DataGridViewCell cell = DGridViewSettings[item + err, recordRow];
                                bool visible = definition.IsVisible(selectedMode);
                                bool editable = definition.IsEditable(selectedMode);
                                SetCell(cell, visible, editable, definition.IsNumeral(), errs[err]);
                                cell.Style.ForeColor = DCVisual.GridCell.COLOR_FORE_ENABLE;
                                cell.Style.BackColor = ((recordRow % 2) == 0) ? DCVisual.GridCell.COLOR_BACK_MEM_EVEN : DCVisual.GridCell.COLOR_BACK_MEM_ODD;
                            }
                        }
                        SetErrorForeColor(errs, DGridViewSettings.Rows[recordRow], copyItems);
                    }
                    else
                    {
                        DataGridViewCell cell = DGridViewSettings[item, recordRow];

                        string value = "";
                        if (copyItems[item].value != null)
                            value = copyItems[item].value;

                        if (definition.unit != null && definition.unit != "")
                            value += " " + definition.unit;
                        bool visible = definition.IsVisible(selectedMode);
                        bool editable = definition.IsEditable(selectedMode);
                        SetCell(cell, visible, editable, definition.IsNumeral(), value);
                        cell.Style.ForeColor = DCVisual.GridCell.COLOR_FORE_ENABLE;
                        cell.Style.BackColor = ((recordRow % 2) == 0) ? DCVisual.GridCell.COLOR_BACK_MEM_EVEN : DCVisual.GridCell.COLOR_BACK_MEM_ODD;
                    }
                }
                this.Invoke(progressUpdate, (int)(100.0 * recordRow / pnlIndex.Count));
            }
        }

        /// <summary>
        /// Builds one row per fiber for each 12R memory record: the record's info cells appear only
        /// on its first row, the fiber columns on every row, and error columns from index 11 on as
        /// needed.
        /// </summary>
        public void  SetDateGridMemForMass(String modelName)
        {
            MemoryBuffer = new string[tmpDataStrings_.Length];
            for (int i = 0; i < tmpDataStrings_.Length; i++)
            {
                MemoryBuffer[i] = tmpDataStrings_[i];
            }


            this.Invoke(progressUpdate, 0);
            DGridViewSettings.RowHeadersVisible = true;
            DGridViewSettings.ColumnHeadersVisible = true;
            DGridViewSettings.EditMode = DataGridViewEditMode.EditOnF2;
            DGridViewSettings.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
            DGridViewSettings.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            DGridViewSettings.GridColor = DCVisual.GridCell.COLOR_BORDER;
            DownCell.ResetPosition();

            DGridViewSettings.DefaultCellStyle.Font = DCVisual.GridCell.FONT_CELL;
            DGridViewSettings.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            DGridViewSettings.ColumnHeadersDefaultCellStyle.Font = DCVisual.GridCell.FONT_CELL;
            DGridViewSettings.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            DGridViewSettings.RowHeadersDefaultCellStyle.Font = DCVisual.GridCell.FONT_TITLE_CELL_FOR_MEM;
            DGridViewSettings.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;


            // Fixed columns: the info items from the collection start, a made-up fiber-number
            // item, the fiber items from collection index 4 on, and in slot 11 the collection item
            // used for error columns.
            ParameterItem[] fixParam = new ParameterItem[12];
            DataForMassSplicer[] data = new DataForMassSplicer[pnlIndex.Count];
            for (int i = 0; i < DataForMassSplicer.INFO_DATA_COUNT; i++)
            {
                fixParam[i] = parameterCollection[i].Clone();
            }
            fixParam[DataForMassSplicer.INFO_DATA_COUNT] = new ParameterItem(new ParameterDefinition("FIBERNO|Fiber No.,100|心線番号,100|STR"));
            for (int i = 1; i < DataForMassSplicer.FIBER_DATA_COUNT; i++)
            {
                fixParam[DataForMassSplicer.INFO_DATA_COUNT + i] = parameterCollection[3+i].Clone();
            }
            fixParam[11] = parameterCollection[10].Clone();

            for (int i = 0; i < data.Length; i++)
            {
                SetParamToValueForMass(tmpDataStrings_[i], fixParam, ref data[i]);
            }

            int maxErr = -1;
            for (int record = 0; record < data.Length; record++)
            {
                for (int fiber = 0; fiber < data[record].No.Length; fiber++)
                {
                    if (maxErr < data[record].No[fiber].Err.Length)
                        maxErr = data[record].No[fiber].Err.Length;
                }
            }
            // Error columns start at index 11, so a largest error count of 3 uses columns 11, 12
            // and 13.
            DGridViewSettings.ColumnCount = 11 + maxErr;

            int rowcount = 0;
            for (int i = 0; i < data.Length; i++)
            {
                rowcount += data[i].No.Length;
            }
            DGridViewSettings.RowCount = rowcount;

            DGridViewSettings.TopLeftHeaderCell.Value = FsmText.LABEL_MEMORY_NO;
            DGridViewSettings.TopLeftHeaderCell.Style.Font = DCVisual.GridCell.FONT_TITLE_CELL_FOR_MEM;
            DGridViewSettings.TopLeftHeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;



            int rowbase = 0;

            // rowbase adds each record's extra fiber rows: with records of 4 and 2 fibers, the
            // first header sits on row 0, rowbase becomes 3, and the second header sits on row 1 +
            // 3 = 4.
            if (pnlIndex.EndNumber > 0)
            {
                for (int i = pnlIndex.StartNumber; i <= pnlIndex.EndNumber; i++)
                {
                    DataGridViewRow row = DGridViewSettings.Rows[i - pnlIndex.StartNumber + rowbase];
                    rowbase += data[i - pnlIndex.StartNumber].No.Length - 1;
                    row.HeaderCell.Value = NUMBERING + i.ToString();
                    row.Height = DCVisual.GridCell.CELL_HEIGHT;
                }
            }

            rowOfModeSelect_ = -1;

            for (int i = 0; i < fixParam.Length; i++)
            {
                ParameterDefinition definition = fixParam[i].definition;
                DataGridViewColumn column = DGridViewSettings.Columns[i];
                int w = 0;
                w = int.Parse(definition.name.Split(',')[1]);
                string t = definition.name.Split(',')[0];
                column.HeaderText = t;
                column.Width = w;
                column.SortMode = DataGridViewColumnSortMode.NotSortable;
                if (definition.identifier == "ERR")
                {
                    for (int err = fixParam.Length; err < DGridViewSettings.ColumnCount; err++)
                    {
                        column = DGridViewSettings.Columns[err];
                        column.Width = w;
                        column.SortMode = DataGridViewColumnSortMode.NotSortable;
                    }
                }
            }

            rowbase = 0;
            for (int recordIndex = 0; recordIndex < data.Length; recordIndex++)
            {
                for (int i = 0; i < data[recordIndex].No.Length; i++)
                {
                    // Later fiber rows of a record get hidden info cells, so the record's info
                    // shows once.
                    if (i == 0)
                    {
                        for (int j = 0; j < DataForMassSplicer.INFO_DATA_COUNT; j++)
                        {
                            ParameterDefinition defi = fixParam[j].definition;
                            DataGridViewCell cel = DGridViewSettings[j, rowbase + i];
                            string valu = data[recordIndex].Info[j];
                            if (defi.unit != null && defi.unit != "")
                                valu += " " + defi.unit;
                            SetCell(cel, true, false, false, valu);
                            cel.Style.ForeColor = DCVisual.GridCell.COLOR_FORE_ENABLE;
                            cel.Style.BackColor = ((recordIndex % 2) == 0) ? DCVisual.GridCell.COLOR_BACK_MEM_EVEN : DCVisual.GridCell.COLOR_BACK_MEM_ODD;
                        }
                    }
                    else
                    {
                        for (int j = 0; j < DataForMassSplicer.INFO_DATA_COUNT; j++)
                        {
                            DataGridViewCell cel = DGridViewSettings[j, rowbase + i];
                            SetCell(cel, false, false, false);
                            cel.Style.BackColor = ((recordIndex % 2) == 0) ? DCVisual.GridCell.COLOR_BACK_MEM_EVEN : DCVisual.GridCell.COLOR_BACK_MEM_ODD;
                        }
                    }
                }

                for (int i = 0; i < data[recordIndex].No.Length; i++)
                {
                    for (int j = 0; j < DataForMassSplicer.FIBER_DATA_COUNT; j++)
                    {
                        ParameterDefinition defi = fixParam[DataForMassSplicer.INFO_DATA_COUNT + j].definition;
                        DataGridViewCell cel = DGridViewSettings[DataForMassSplicer.INFO_DATA_COUNT + j, rowbase + i];
                        string valu = data[recordIndex].No[i].Data[j];
                        if (defi.unit != null && defi.unit != "")
                            valu += " " + defi.unit;
                        SetCell(cel, true, false, false, valu);
                        cel.Style.ForeColor = DCVisual.GridCell.COLOR_FORE_ENABLE;
                        cel.Style.BackColor = ((recordIndex % 2) == 0) ? DCVisual.GridCell.COLOR_BACK_MEM_EVEN : DCVisual.GridCell.COLOR_BACK_MEM_ODD;
                    }
                }
                // Error cells past a fiber's own error count are hidden; SetErrorForeColor then
                // colours the cells its errors point to.
                for (int i = 0; i < data[recordIndex].No.Length; i++)
                {
                    for (int j = 11; j < DGridViewSettings.ColumnCount; j++)
                    {
                        if (j - 11 < data[recordIndex].No[i].Err.Length )
                        {
                            ParameterDefinition defi = fixParam[11].definition;
                            DataGridViewCell cel = DGridViewSettings[j, rowbase + i];
                            string valu = data[recordIndex].No[i].Err[j - 11];
                            if (defi.unit != null && defi.unit != "")
                                valu += " " + defi.unit;
                            SetCell(cel, true, false, false, valu);
                            cel.Style.ForeColor = DCVisual.GridCell.COLOR_FORE_ENABLE;
                            cel.Style.BackColor = ((recordIndex % 2) == 0) ? DCVisual.GridCell.COLOR_BACK_MEM_EVEN : DCVisual.GridCell.COLOR_BACK_MEM_ODD;
                        }
                        else
                        {
                            DataGridViewCell cel = DGridViewSettings[j, rowbase + i];
                            SetCell(cel, false, false, false);
                            cel.Style.BackColor = ((recordIndex % 2) == 0) ? DCVisual.GridCell.COLOR_BACK_MEM_EVEN : DCVisual.GridCell.COLOR_BACK_MEM_ODD;
                        }
                    }

                    SetErrorForeColor(data[recordIndex].No[i].Err, DGridViewSettings.Rows[rowbase+i], fixParam);
                }

                rowbase += data[recordIndex].No.Length;
                this.Invoke(progressUpdate, (int)(100.0 * recordIndex / pnlIndex.Count));
            }
        }
        #endregion

        #region error convert
        /// <summary>
        /// Returns the largest number of '-'-separated codes in any ERR field of the strings,
        /// matching the key without regard to case; "ERR=3-7-12" counts 3, and strings with no ERR
        /// field give 0.
        /// </summary>
        private int GetErrorCount(string[] strArray)
        {
            int maxErrorCount = 0;
            for (int item = 0; item < strArray.Length; item++)
            {
                string str = strArray[item];
                foreach (string s in str.Split('|'))
                {
                    if (s.IndexOf('=') < 0)
                        continue;

                    string[] d = s.Split('=');
                    string p = d[0].Trim();
                    string v = d[1].Trim();
                    if ("ERR" == p.ToUpper())
                    {
                        int errorCount = v.Split('-').Length;
                        if (maxErrorCount < errorCount)
                            maxErrorCount = errorCount;
                    }
                }
            }
            return maxErrorCount;
        }
        /// <summary>
        /// Joins the shown error texts with commas, converts them back to codes with InverseErr,
        /// and paints in the error colour every cell in the row whose column definition name has a
        /// third comma part equal to one of those codes.
        /// </summary>
        private void SetErrorForeColor(string[] errArray, DataGridViewRow row, ParameterItem[] param)
        {
            string joinedErrors = null;

            for (int err = 0; err < errArray.Length; err++)
            {
                joinedErrors += errArray[err]+",";
            }
            ParameterItem errItem = null;
            for (int i = 0; i < param.Length; i++)
            {
                if (param[i].definition.identifier == "ERR")
                {
                    errItem = param[i].Clone();
                    break;
                }
            }
            if (errItem == null)
                return;
            errItem.value = joinedErrors.Substring(0, joinedErrors.Length - 1);

            errArray = InverseErr(errItem).Split('-');
            for (int err = 0; err < errArray.Length; err++)
            {
                for (int i = 0; i < param.Length; i++)
                {
                    string[] names = param[i].definition.name.Split(',');
                    if(names.Length >= 3)
                    {
                        if (errArray[err] == names[2])
                            row.Cells[i].Style.ForeColor = DCVisual.GridCell.COLOR_FORE_MEM_ERR;
                    }
                }
            }
        }
        #endregion

        #region install value
        /// <summary>
        /// Clears every value first so fields missing from this record do not keep the previous
        /// record's values, then stores each "key=value" field in the item whose identifier matches
        /// the upper-cased key. ERR values are turned into display text at once.
        /// </summary>
        private void SetParamToValue(string str, ref ParameterItem[] param)
        {
            for (int i = 0; i < param.Length; i++)
            {
                param[i].value = null;
            }

            foreach (string s in str.Split('|'))
            {
                if (s.IndexOf('=') < 0)
                    continue;

                string[] d = s.Split('=');
                string p = d[0].Trim();
                string v = d[1].Trim();
                for (int i = 0; i < param.Length; i++)
                {
                    if (param[i].definition.identifier == p.ToUpper())
                    {
                        param[i].value = v;
                        if (param[i].definition.identifier == "ERR")
                            param[i].value = ConvertErr(param[i]);
                        break;
                    }
                }
            }
        }
        /// <summary>
        /// Starts a fresh record. Info keys keep their whole value; fiber keys are comma lists with
        /// one entry per fiber, and the first one sizes the fiber array and numbers the fibers from
        /// 1. ERR is a comma list per fiber of '-'-separated codes, each converted and added in
        /// turn.
        /// </summary>
        private void SetParamToValueForMass(string str, ParameterItem[] param, ref DataForMassSplicer data)
        {
            data = new DataForMassSplicer();

            foreach (string s in str.Split('|'))
            {
                if (s.IndexOf('=') < 0)
                    continue;

                string[] d = s.Split('=');
                string p = d[0].Trim();
                string v = d[1].Trim();
                string[] dataArray = v.Split(',');
                bool isOk = false;

                for (int i = 0; i < DataForMassSplicer.INFO_DATA_COUNT; i++)
                {
                    if (param[i].definition.identifier == p.ToUpper())
                    {
                        data.Info[i] = v;
                        isOk = true;
                        break;
                    }
                }
                if (isOk)
                    continue;

                for (int i = 1; i < DataForMassSplicer.FIBER_DATA_COUNT; i++)
                {
                    if (param[DataForMassSplicer.INFO_DATA_COUNT+i].definition.identifier == p.ToUpper())
                    {
                        if(data.No.Length == 0)
                        {
                            data.SetNo(dataArray.Length);
                            for (int j = 0; j < dataArray.Length; j++)
                            {
                                data.No[j].Data[0] = (j + 1).ToString();
                            }
                        }
                        for (int j = 0; j < dataArray.Length; j++)
                        {
                            data.No[j].Data[i] = dataArray[j];
                        }
                        isOk = true;
                        break;
                    }
                }
                if (isOk)
                    continue;

                if ("ERR" == p.ToUpper())
                {
                    if (data.No.Length == 0)
                    {
                        data.SetNo(dataArray.Length);
                        for (int j = 0; j < dataArray.Length; j++)
                        {
                            data.No[j].Data[0] = j.ToString();
                        }
                    }

                    // Err
                    for (int j = 0; j < dataArray.Length; j++)
                    {
                        ParameterItem item = param[11].Clone();
                        item.value = dataArray[j];
                        string[] errArray = ConvertErr(item).Split(',');
                        for (int x = 0; x < errArray.Length; x++)
                        {
                            data.AddError(j);
                            data.No[j].Err[data.No[j].ErrCount - 1] = errArray[x];
                        }
                    }
                    // Returning after the ERR field means fields that follow it in the string are
                    // not read.
                    return;
                }
            }
        }
        /// <summary>
        /// Converts '-'-separated error codes to display texts in MODE_DEFAULT and joins them with
        /// commas, so "1-2" becomes "t1,t2"; null when the definition gives no conversion.
        /// </summary>
        private String ConvertErr(ParameterItem item)
        {
            string ret = null;
            string[] conv = item.definition.ReceiveDataToStr(item.value.Split('-'), "MODE_DEFAULT");
            if (conv == null)
                return null;
            for (int i = 0; i < conv.Length; i++)
            {
                ret += conv[i] + ",";
            }
            return ret.Substring(0, ret.Length - 1);

        }
        /// <summary>
        /// Reverse of ConvertErr: comma-separated texts back to codes joined with '-'.
        /// </summary>
        private String InverseErr(ParameterItem item)
        {
            string ret = null;
            string[] codes = item.definition.StrToReceiveData(item.value.Split(','), "MODE_DEFAULT");
            if (codes == null)
                return null;
            for (int i = 0; i < codes.Length; i++)
            {
                ret += codes[i]+"-";
            }
            return ret.Substring(0, ret.Length - 1);
        }
        #endregion

        #region utilities
        /// <summary>
        /// Puts the cell in place of the grid's. Mono's cell indexer inserts rather than replaces,
        /// so there the old cell, pushed one column on, is taken out again.
        /// </summary>
        private void ReplaceCell(int column, int row, DataGridViewCell cell)
        {
            DataGridViewCellCollection cells = DGridViewSettings.Rows[row].Cells;
            DataGridViewCell old = cells[column];
            cells[column] = cell;
            if (column + 1 < cells.Count && cells[column + 1] == old)
                cells.RemoveAt(column + 1);
        }

        /// <summary>
        /// Three looks. Visible and editable takes ReadOnly from the argument, and callers pass
        /// IsNumeral, so numeric cells are changed only through the slider dialog in MouseUp.
        /// Visible but not editable is read-only grey text. Hidden is read-only with text in the
        /// background colour. The value is only written when one is given.
        /// </summary>
        private void SetCell(DataGridViewCell cell, bool visible, bool editable, bool readOnly, string value=null)
        {
            if (value != null)
                cell.Value = value;

            if (visible)
            {
                if (editable)
                {
                    cell.ReadOnly = readOnly;
                    cell.Style.BackColor = DCVisual.GridCell.COLOR_BACK_ENABLE;
                    cell.Style.ForeColor = DCVisual.GridCell.COLOR_FORE_ENABLE;
                }
                else
                {
                    cell.ReadOnly = true;
                    cell.Style.BackColor = DCVisual.GridCell.COLOR_BACK_ENABLE;
                    cell.Style.ForeColor = DCVisual.GridCell.COLOR_FORE_DISABLE;
                }
                cell.Style.SelectionBackColor = DCVisual.GridCell.COLOR_FORE_ENABLE;
                cell.Style.SelectionForeColor = DCVisual.GridCell.COLOR_BACK_ENABLE;
            }
            else
            {
                cell.ReadOnly = true;
                cell.Style.BackColor = DCVisual.GridCell.COLOR_BACK_DISABLE;
                cell.Style.ForeColor = DCVisual.GridCell.COLOR_BACK_DISABLE;
                cell.Style.SelectionBackColor = DCVisual.GridCell.COLOR_BACK_DISABLE;
                cell.Style.SelectionForeColor = DCVisual.GridCell.COLOR_BACK_DISABLE;
            }
        }

        /// <summary>
        /// Splits "key=value" fields on '|' and returns the values in the order of names, so
        /// "Model=12S|HeaterType=NONE|SN=2|EN=3" gives 12S, NONE, 2, 3; null unless the number of
        /// matched fields equals the number of names.
        /// </summary>
        private static string[] SearchString(string allStr, string[] names)
        {
            string[] ret = new string[names.Length];
            int count = 0;
            foreach (string s in allStr.Split('|'))
            {
                string[] u = s.Split('=');
                for (int i = 0; i < names.Length; i++)
                {
                    if (names[i] == u[0])
                    {
                        ret[i] = u[1];
                        count++;
                        break;
                    }
                }
            }
            if (names.Length != count)
                return null;
            return ret;
        }
        #endregion
    }
}
