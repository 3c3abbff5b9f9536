/*
 * Downloads numbered image records from a USB-connected device and shows each record as an X/Y
 * picture pair with a timestamp and a list of error codes. The user types numbers or ranges such
 * as 1-3,7 into txtBoxNo. DownloadStart validates the input with ErrorCheck, expands it into
 * ascending zero-based indices in imageNo with SetImageNo, resets the needed panels from a pool
 * built once in the constructor, and starts a BackgroundWorker. The worker's SetPicture queries
 * FsmUSBComm for each index and hands every result to the UI thread with Invoke, reporting
 * progress through the progressStart, progressUpdate and progressEnd delegates, which the caller
 * must set because they are called without null checks. IsTransferring and the static USB events
 * decide whether the download button is enabled.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Security;
using System.Windows.Forms;

namespace DATACONNECTION
{
    public class TabPageCameraImage : TabPage, ITabPanel
    {
        private delegate void SetControl();

        /// <summary>
        /// Sizes the panel pool, the selection flags in SetImageNo and the progress range, so no
        /// download can show more images than this.
        /// </summary>
        private const int MEMORY_IMAGE_COUNT = FsmConst.MAX_IMAGE_COUNT;//画像読み込み最大数

        /// <summary>
        /// Passed as the timeout of every FsmUSBComm call in SetPicture.
        /// </summary>
        private const int DEFAULT_TIMEOUT = 6000;

        public int MinStartNumber
        {
            set { _MinStartNumber = value; }
        }

        public int MaxEndNumber
        {
            set { _MaxEndNumber = value; }
        }

        private int _MinStartNumber;
        /// <summary>
        /// Upper bound that ErrorCheck enforces on every typed number; SetImageNo indexes an array
        /// of MEMORY_IMAGE_COUNT flags with it, so it must not exceed that count.
        /// </summary>
        private int _MaxEndNumber;

        /// <summary>
        /// Zero-based record indices for the current download, ascending and without duplicates;
        /// SetPicture adds one to each index for the device commands and InvokePnlSubSet does the
        /// same for the label.
        /// </summary>
        private int[] imageNo;

        private BackgroundWorker backgrowndWokerDownload;

        /// <summary>
        /// コンテキストメニューを表示させた
        /// </summary>
        private PictureBox ClickPictureBox;

        public DelStartProgress progressStart;
        public DelReportProgress progressUpdate;
        public DelEndProgress progressEnd;
        public delegate void CompleatedThread(bool flag);
        public event CompleatedThread DownloadCompleated;
        public event CompleatedThread UploadCompleated;

        bool finFlag = true;

        private TabPage tabPage_;
        private long _TransferStatusValue;

        /// <summary>
        /// ダウンロード完了イベント
        /// </summary>
        private void OnDownloadCompleated()
        {
            // Raised only while FsmUSBComm.isBusy is true and a handler is attached.
            if (FsmUSBComm.isBusy && DownloadCompleated != null)
            {
                DownloadCompleated(finFlag);
            }
        }

        /// <summary>
        /// アップロード完了イベント
        /// </summary>
        private void OnUploadCompleated()
        {
            if (FsmUSBComm.isBusy && UploadCompleated != null)
            {
                UploadCompleated(finFlag);
            }
        }

        #region プロパティ

        public Panel mainPanel
        {
            get { return this.pnlMain; }
        }

        public TabPage tabPage
        {
            set { tabPage_ = value; }
        }

        public bool IsTransferring
        {
            get
            {
                // The flag is kept in a long that holds 0 or 1 and is accessed through
                // Interlocked, so the UI thread and the worker's completion handler see a whole
                // value. Interlocked.Read is atomic for a 64-bit value even in a 32-bit process.
                return System.Threading.Interlocked.Read(ref _TransferStatusValue) == 1;
            }
            set
            {
                System.Threading.Interlocked.Exchange(ref _TransferStatusValue, value ? 1 : 0);
            }
        }
        #endregion

        public TabPageCameraImage()
        {
            // InitializeComponent must run first: SetPicturePanel attaches cmsBmp to every picture
            // box and would otherwise attach null.
            InitializeComponent();
            SetPicturePanel(MEMORY_IMAGE_COUNT);

            pnlMain.Resize += new EventHandler(pnlMain_Resize);
            this.Resize += new EventHandler(this.TabPageCameraImage_Resize);

            btnDownload.Click += new EventHandler(this.btnDownload_Click);
            // Replaces the designer text set in InitializeComponent.
            this.btnDownload.Text = FsmText.BUTTON_IMAGE_DOWNLOAD;

            backgrowndWokerDownload = new BackgroundWorker();
            backgrowndWokerDownload.DoWork += new DoWorkEventHandler(backgrowndWokerDownload_DoWork);
            backgrowndWokerDownload.RunWorkerCompleted += new RunWorkerCompletedEventHandler(backgrowndWokerDownload_RunWorkerCompleted);



            // Static events, so they may fire on other threads; both handlers marshal to the UI
            // thread through Invoke, which blocks the raising thread until the button is updated.
            FsmUSBComm.AttachUsbOnNormalMode += enableButtonsOnAttach;
            FsmUSBComm.transferUSB += disableButtonsDuringTransfer;

        }

        #region イベント処理

        /// <summary>
        /// 外部からUSB接続許可/不許可
        /// </summary>
        /// <param name="isAttach"></param>
        private void enableButtonsOnAttach(bool isAttach)
        {
            this.Invoke(new SetControl(() =>
                {
                    btnDownload.Enabled = isAttach;
                }
            ));
        }

        /// <summary>
        /// 外部からの通信待ちで転送系のボタンを灰色
        /// </summary>
        private void disableButtonsDuringTransfer(bool isTransferring)
        {
            // The transfer event may come from another thread, as the attach event does.
            this.Invoke(new SetControl(() =>
                {
                    btnDownload.Enabled = !isTransferring;
                }
            ));
        }

        /// <summary>
        /// 画像表示値の取得
        /// </summary>
        public void FormMemory_MouseWheel(object sender, MouseEventArgs e)
        {

            // e.X and e.Y are compared with pnlPicture's Left and Top, so the event coordinates
            // must be in the same space as pnlPicture's parent, pnlMain.
            int x = e.X;
            int y = e.Y;
            int xMin = this.pnlPicture.Left;
            int xMax = this.pnlPicture.Left + this.pnlPicture.Width;
            int yMin = this.pnlPicture.Top;
            int yMax = this.pnlPicture.Top + this.pnlPicture.Height;
            ///マウスの座標がスクロール可能な画像表示範囲あるかをチェック
            if (xMin > x || x > xMax || yMin > y || y > yMax)
            {
                return;
            }
            //スクロール可能な範囲の取得
            yMin = this.pnlPicture.VerticalScroll.Minimum;
            yMax = this.pnlPicture.VerticalScroll.Maximum;
            //更新するスクロール値の取得
            int dv = -e.Delta;
            int sv = this.pnlPicture.VerticalScroll.Value + dv;

            //更新後のスクロール値がスクロール可能な値かをチェックし表示
            if (yMin <= sv && sv <= yMax)
            {
                //スクロール可能であれば取得したスクロール位置を代入
                this.pnlPicture.VerticalScroll.Value = sv;

            }
            else if (yMin > sv)
            {
                //スクロールできない場合で上にスクロールしようとしてる場合はスクロール最小値固定
                this.pnlPicture.VerticalScroll.Value = yMin;
            }
            else if (sv > yMax)
            {
                //スクロールできない場合で下にスクロールしようとしてる場合はスクロール最大値固定
                this.pnlPicture.VerticalScroll.Value = yMax;
            }
            //画像表示
            this.pnlPicture.PerformLayout();
        }

        public void SetModeNumberRange(int minStartNum, int maxEndNum)
        {
            this.MinStartNumber = minStartNum;
            this.MaxEndNumber = maxEndNum;

        }

        /// <summary>
        /// Runs on the UI thread. panelIndex indexes both pnlSub and imageNo, and the label shows the
        /// one-based number.
        /// </summary>
        private void InvokePnlSubSet(int panelIndex, string info, Bitmap bmX, Bitmap bmY)
        {
            // The number label is always set, even when the images are missing.
            this.pnlSub[panelIndex].lblNo.Text = "No " + (this.imageNo[panelIndex] + 1).ToString();
            // If either image is missing, the whole record shows the No Image overlay, and the
            // timestamp and error list stay blank.
            if (bmX == null || bmY == null)
            {
                this.pnlSub[panelIndex].lblNoImage.Visible = true;
                return;
            }
            string[] errorCodes;
            // info must contain a part before '|' with '=' and a 14-digit timestamp after it. An
            // optional second part carries comma-separated error codes after '='. With any other
            // number of parts, the error codes are ignored.
            string[] infoParts = info.Split('|');
            string timeStamp = infoParts[0].Split('=')[1];
            if (infoParts.Length == 2)
            {
                errorCodes = infoParts[1].Split('=');
                // For a second part of the form key=12,34, this step yields the codes 12 and 34,
                // added in order to the list that IniPicturePanel emptied.
                errorCodes = errorCodes[1].Split(',');
                for (uint i = 0; i < errorCodes.Length; i++)
                {
                    this.pnlSub[panelIndex].lsbErr.Items.Add(errorCodes[i]);
                }
            }

            // Formats the digits yyyyMMddHHmmss as yyyy.MM.dd  HH:mm:ss; for example,
            // 12345678901234 shows as 1234.56.78  90:12:34. A shorter timestamp makes Substring
            // throw.
            this.pnlSub[panelIndex].lblDay.Text = timeStamp.Substring(0, 4) + "." + timeStamp.Substring(4, 2) + "." + timeStamp.Substring(6, 2)
                + "  " + timeStamp.Substring(8, 2) + ":" + timeStamp.Substring(10, 2) + ":" + timeStamp.Substring(12, 2);
            // From here the panel owns the bitmaps; IniPicturePanel disposes them at the start of
            // the next download.
            this.pnlSub[panelIndex].pbX.Image = bmX;
            this.pnlSub[panelIndex].pbY.Image = bmY;

        }

        private void ButtonEnable(bool sw)
        {
            this.btnDownload.Enabled = sw;
        }

        private void txtBoxNo_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter is ignored during a transfer; the button has no such check because it is
            // disabled for the whole transfer.
            if (IsTransferring) return;

            if (e.KeyCode == Keys.Return)
            {
                DownloadStart();
            }
        }

        private void btnDownload_Click(object sender, EventArgs e)
        {
            DownloadStart();
        }

        #endregion

        #region メソッド

        /// <summary>
        /// Returns true after showing an error message and false when the input is valid. On
        /// success, pSt and pEn hold matching one-based inclusive bounds per comma-separated part.
        /// Empty input means every record (1 to MEMORY_IMAGE_COUNT) and skips the _MaxEndNumber
        /// check.
        /// </summary>
        private bool ErrorCheck(out int[] pSt, out int[] pEn)
        {
            string inp = this.txtBoxNo.Text;
            pSt = null;
            pEn = null;
            if (inp == "")
            {
                Array.Resize(ref pSt, 1);
                Array.Resize(ref pEn, 1);
                pSt[0] = 1;
                pEn[0] = MEMORY_IMAGE_COUNT;
                return false;
            }

            string errMsg = "";
            int dNumTest;

            ///入力形式のチェック
            for (int i = 0; i < inp.Length; i++)
            {
                string s = inp.Substring(i, 1);
                // Rejects any character other than digits, '-' and ',', so an input with a space,
                // such as 1 3, is refused at the space.
                if ("0123456789-,".IndexOf(s) == -1)
                {
                    FsmText.ShowErrorMessage(
                        FsmText.ERROR_CANNOT_INPUT + "\"" + s + "\"", "Data Connection");
                    return true;
                }
            }

            // For 1-3,7 the parts are 1-3 and 7, giving pSt {1,7} and pEn {3,7}. A trailing comma
            // or a doubled comma leaves an empty part, which is an error.
            string[] parts = inp.Split(',');
            Array.Resize(ref pSt, parts.Length);
            Array.Resize(ref pEn, parts.Length);
            string[] range;

            for (int j = 0; j < parts.Length; j++)
            {
                //空欄はエラー
                if (parts[j] == "")
                {
                    errMsg = FsmText.ERROR_INPUT;
                }
                else
                {
                    //'-'でスプリット
                    range = parts[j].Split('-');
                    // A range "a-b" needs both ends numeric (within int), 1 <= a <= b <= _MaxEndNumber. "-5"
                    // and "1--2" fail because they split into an empty end or three parts.
                    if (range.Length == 2)
                    {
                        // dNumTest only checks that both ends parse; the values are then parsed
                        // again into the arrays.
                        if (!int.TryParse(range[0], out dNumTest) || !int.TryParse(range[1], out dNumTest))
                        {
                            errMsg = FsmText.ERROR_INPUT;
                        }
                        else
                        {
                            pSt[j] = int.Parse(range[0]);
                            pEn[j] = int.Parse(range[1]);
                            //開始番号が終了番号より大きくないかチェック
                            if (pSt[j] > pEn[j] || 1 > pSt[j] || pEn[j] > this._MaxEndNumber)
                            {
                                errMsg = FsmText.ERROR_INPUT;
                            }

                        }
                    }
                    else if (range.Length == 1)
                    {
                        // A number too long for an int leaves 0, which the range check refuses.
                        int.TryParse(range[0], out pSt[j]);
                        // A single number becomes a range of one, with the same value as start and
                        // end.
                        int.TryParse(range[0], out pEn[j]);
                        //番号が範囲内かチェック
                        if (1 > pSt[j] || pEn[j] > this._MaxEndNumber)
                        {
                            errMsg = FsmText.ERROR_INPUT;
                        }
                    }
                    else
                    {
                        errMsg = FsmText.ERROR_INPUT;
                    }
                }
                // Validation stops at the first bad part. The partly filled arrays are then
                // discarded, because the caller returns on true.
                if (errMsg != "")
                {
                    FsmText.ShowErrorMessage(errMsg, "Data Connection");
                    return true;
                }
            }


            return false;
        }

        /// <summary>
        /// Merges the ranges through one flag per record, so the order of the ranges and any
        /// overlap do not matter: 5,2-3,3 yields imageNo {1,2,4}. Every end must be between 1 and
        /// MEMORY_IMAGE_COUNT, or the index j-1 leaves usedFlg.
        /// </summary>
        private void SetImageNo(int[] st, int[] en)
        {
            bool[] usedFlg = new bool[MEMORY_IMAGE_COUNT];
            int cnt = 0;
            for (int i = 0; i < st.Length; i++)
            {
                for (int j = st[i]; j <= en[i]; j++)
                {
                    usedFlg[j - 1] = true;
                }
            }

            for (int i = 0; i < MEMORY_IMAGE_COUNT; i++)
            {
                if (usedFlg[i])
                {
                    // The array grows by one element for each selected record, in ascending order.
                    Array.Resize(ref imageNo, ++cnt);
                    imageNo[cnt - 1] = i;
                }
            }
        }

        private void DownloadStart()
        {
            // Cleared first so that an input error leaves no stale indices behind.
            this.imageNo = null;
            int[] st;
            int[] en;

            if (ErrorCheck(out st, out en)) return;
            SetImageNo(st, en);



            // The progress range is always 0 to MEMORY_IMAGE_COUNT, whatever number of records was
            // selected; SetPicture scales its counts to this range.
            this.Invoke(progressStart, 0, MEMORY_IMAGE_COUNT, FsmText.STATUS_RECEIVING);

            // Safe within the pool, because SetImageNo never yields more than MEMORY_IMAGE_COUNT
            // indices.
            IniPicturePanel(imageNo.Length);
            pnlPicture.BackColor = System.Drawing.SystemColors.Control;

            // Set before RunWorkerAsync, which throws if the worker is still busy; the flag and
            // the disabled button keep a second start out until RunWorkerCompleted clears them.
            IsTransferring = true;
            ButtonEnable(false);
            backgrowndWokerDownload.RunWorkerAsync();

        }

        private void backgrowndWokerDownload_DoWork(object sender, DoWorkEventArgs e)
        {
            backgrowndWokerDownload.WorkerReportsProgress = true;
            e.Result = false;
            SetPicture();
            this.Invoke(progressUpdate, MEMORY_IMAGE_COUNT);
            // Reached only when SetPicture returns without throwing; otherwise RunWorkerCompleted
            // sees e.Error.
            e.Result = true;

        }

        /// <summary>
        /// 画像情報と画像を受信しパネルに表示する
        /// </summary>
        private void SetPicture()
        {
            // One delegate is created and reused. It captures the variables i, info, bmX and bmY
            // rather than their values, and those variables are declared outside the loop. This
            // works only because Invoke waits for the UI thread, so each call sees the current
            // pass; an asynchronous BeginInvoke would show later passes' values.
            SetControl showImage = null;
            int i;
            string info;
            string cmd;
            byte[] recvByte;
            Bitmap bmX, bmY;
            for (i = 0; i < imageNo.Length; i++)
            {
                bmX = null;
                bmY = null;
                // Device commands use the one-based record number, which is the index plus one.
                cmd = "=SIMGINF-" + (imageNo[i] + 1);
                info = FsmUSBComm.SendTextAndReceiveText(cmd, DEFAULT_TIMEOUT);

                cmd = "=SIMG-" + (imageNo[i] + 1) + "-X";
                recvByte = FsmUSBComm.SendTextAndReceiveFlexibleBinary(cmd, DEFAULT_TIMEOUT);
                // A reply whose first byte is 21 leaves the bitmap null, which InvokePnlSubSet
                // shows as No Image.
                if (recvByte[0] != 21)
                {
                    // The stream stays open, because a Bitmap loaded from a stream needs that
                    // stream for the bitmap's whole lifetime.
                    MemoryStream ms = new MemoryStream(recvByte);
                    bmX = new Bitmap(ms);
                }

                cmd = "=SIMG-" + (imageNo[i] + 1) + "-Y";
                recvByte = FsmUSBComm.SendTextAndReceiveFlexibleBinary(cmd, DEFAULT_TIMEOUT);
                if (recvByte[0] != 21)
                {
                    MemoryStream ms = new MemoryStream(recvByte);
                    bmY = new Bitmap(ms);
                }
                if (showImage == null)
                {
                    showImage = delegate {
                        InvokePnlSubSet(i, info, bmX, bmY);
                        return;
                    };
                }

                this.Invoke(showImage);
                // i is still the zero-based index of the record just shown, so with 4 records the
                // reports are 0, M/4, M/2 and 3M/4 for M = MEMORY_IMAGE_COUNT. DoWork then reports
                // M. Multiplying before dividing keeps the integer result from dropping to 0.
                this.Invoke(progressUpdate, MEMORY_IMAGE_COUNT * i / imageNo.Length);

            }
        }

        /// <summary>
        /// Raised on the thread that called RunWorkerAsync, which here is the UI thread, so
        /// controls can be touched directly.
        /// </summary>
        private void backgrowndWokerDownload_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            //注意文の出力
            // e.Error is tested first: after DoWork threw, reading e.Result throws as well.
            if (e.Error != null || !(bool)e.Result)
            {
                FsmText.ShowErrorMessage(FsmText.ERROR_SPLICER_NOT_READY, "Data Connection");
            }

            ButtonEnable(true);
            IsTransferring = false;

            // Called directly without a null check, so progressEnd must be set before any download
            // starts.
            progressEnd();
        }

        #endregion

        #region Memoryのパネルサイズ取得
        /// <summary>
        /// pnlMainのサイズ変更時のイベント処理
        /// </summary>
        private void pnlMain_Resize(object sender, EventArgs e)
        {
            Size picturePanelSize = this.pnlPicture.Size;

            // Only the height follows this tab page's size, minus 80; the width stays at its
            // designer value.
            picturePanelSize.Height = this.Size.Height - 80;
            this.pnlPicture.Size = picturePanelSize;


        }

        /// <summary>
        /// TabPageCameraImageのサイズ变更時のイベント処理
        /// </summary>
        private void TabPageCameraImage_Resize(object sender, EventArgs e)
        {
            // Resizing the tab page resizes pnlMain, and pnlMain_Resize then resizes pnlPicture,
            // so both panels follow the tab page.
            Size parentsize = this.Size;
            parentsize.Width = parentsize.Width - 16;
            parentsize.Height = parentsize.Height - 20;
            this.pnlMain.Size = parentsize;

        }

        #endregion

        #region PicturePanelクラス

        /// <summary>
        /// The view of one record: the X and Y pictures, a number label, a timestamp label, an
        /// error list and a No Image overlay. Its fields are public so that the tab page can fill
        /// and reset them directly.
        /// </summary>
        public class PicturePanel : Panel
        {
            public PictureBox pbX;
            public PictureBox pbY;

            public Label lblNo;
            public Label lblDay;
            public ListBox lsbErr;
            public Label lblNoImage;

            //
            // PicturePanel
            //
            public PicturePanel()
                : base()
            {
                this.pbX = new PictureBox();
                this.pbY = new PictureBox();
                this.lblNo = new Label();
                this.lblDay = new Label();
                this.lsbErr = new ListBox();
                this.lblNoImage = new Label();

                this.SuspendLayout();

                ((System.ComponentModel.ISupportInitialize)(this.pbX)).BeginInit();
                ((System.ComponentModel.ISupportInitialize)(this.pbY)).BeginInit();
                //
                // lsbErr
                //
                this.lsbErr.Font = new Font("Arial", 9.0F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
                this.lsbErr.FormattingEnabled = true;
                this.lsbErr.ItemHeight = 15;
                // Starts with one empty item; IniPicturePanel empties the list before each download.
                this.lsbErr.Items.AddRange(new object[] {
            ""});
                this.lsbErr.Location = new Point(459, 37);
                this.lsbErr.Name = "lsbErr";
                this.lsbErr.Size = new Size(210, 274);
                this.lsbErr.TabIndex = 5;
                //
                // lblDay
                //
                this.lblDay.BorderStyle = BorderStyle.Fixed3D;
                this.lblDay.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
                this.lblDay.Location = new Point(459, 11);
                this.lblDay.Name = "lblDay";
                this.lblDay.Size = new Size(210, 23);
                this.lblDay.TabIndex = 4;
                this.lblDay.TextAlign = ContentAlignment.MiddleCenter;
                //
                // lblNo
                //
                this.lblNo.BorderStyle = BorderStyle.Fixed3D;
                this.lblNo.Font = new Font("Arial", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
                this.lblNo.Location = new Point(11, 11);
                this.lblNo.Name = "lblNo";
                this.lblNo.Size = new Size(434, 23);
                this.lblNo.TabIndex = 3;
                this.lblNo.TextAlign = ContentAlignment.MiddleCenter;
                //
                // pbX
                //
                this.pbX.Location = new Point(11, 37);
                this.pbX.Name = "pbX";
                this.pbX.Size = new Size(210, 280);
                this.pbX.TabIndex = 0;
                this.pbX.TabStop = false;
                this.pbX.BackColor = System.Drawing.SystemColors.ControlDarkDark;
                this.pbX.SizeMode = PictureBoxSizeMode.Zoom;
                //
                // pbY
                //
                this.pbY.Location = new Point(235, 37);
                this.pbY.Name = "pbY";
                this.pbY.Size = new Size(210, 280);
                this.pbY.TabIndex = 2;
                this.pbY.TabStop = false;
                this.pbY.BackColor = System.Drawing.SystemColors.ControlDarkDark;
                this.pbY.SizeMode = PictureBoxSizeMode.Zoom;
                //
                // lblNoImage
                //
                this.lblNoImage.BackColor = System.Drawing.Color.AliceBlue;
                this.lblNoImage.BorderStyle = BorderStyle.FixedSingle;
                this.lblNoImage.Font = new Font("Arial", 26.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
                this.lblNoImage.Location = new Point(57, 108);
                this.lblNoImage.Name = "lblNoImage";
                this.lblNoImage.Size = new Size(342, 120);
                this.lblNoImage.TabIndex = 6;
                this.lblNoImage.Text = "No Image";
                this.lblNoImage.TextAlign = ContentAlignment.MiddleCenter;
                this.lblNoImage.Visible = false;

                // Controls added first sit at the front of the z-order, so the No Image overlay
                // covers the two picture boxes when it is shown.
                this.Controls.Add(this.lblNoImage);
                this.Controls.Add(this.lsbErr);
                this.Controls.Add(this.lblDay);
                this.Controls.Add(this.lblNo);
                this.Controls.Add(this.pbX);
                this.Controls.Add(this.pbY);

                this.ResumeLayout(false);
                ((System.ComponentModel.ISupportInitialize)(this.pbX)).EndInit();
                ((System.ComponentModel.ISupportInitialize)(this.pbY)).EndInit();

            }
        }
        #endregion

        #region pbフォームパネル

        private void pb_MouseDown(object sender, MouseEventArgs e)
        {
            // Empty boxes ignore clicks, so the menu target is never set to an empty box.
            if (((PictureBox)sender).Image == null)
            {
                return;
            }

            if (e.Button == MouseButtons.Right)
            {
                // Only the context menu target is recorded here; the shared cmsBmp attached to the
                // box opens the menu itself.
                this.ClickPictureBox = (PictureBox)sender;
                return;
            }
            else if (e.Button == MouseButtons.Left)
            {
                System.Windows.Forms.Clipboard.SetImage(((PictureBox)sender).Image);
            }
        }

        private void pb_MouseUp(object sender, MouseEventArgs e)
        {

        }
        #endregion

        #region 右クリック挙動

        private void CmsBmp_MouseLeave(object sender, EventArgs e)
        {
            this.cmsBmp.Close();
        }

        private void CmsBmp_Opening(object sender, CancelEventArgs e)
        {
            // Cancels the menu when no box was right-clicked or its image is gone, for example
            // after a new download has cleared it.
            if (this.ClickPictureBox == null || this.ClickPictureBox.Image == null)
            {
                e.Cancel = true;
            }
        }

        private void CmsTsmiSaveAs_Click(object sender, EventArgs e)
        {
            string fileName = null;

            if (this.ClickPictureBox.Image != null)
            {
                fileName = FileIO.SaveImageFile("*.jpeg", SavedConfiguration.DirectoryImage,
                    this.ClickPictureBox.Image);
            }

            // A non-null name is taken as the saved path, and its folder becomes the default
            // folder for the next save.
            if (fileName != null)
            {
                SavedConfiguration.DirectoryImage = Path.GetDirectoryName(fileName);

            }
        }

        private void CmsTsmiCopy_Click(object sender, EventArgs e)
        {
            if (this.ClickPictureBox != null)
            {
                System.Windows.Forms.Clipboard.SetImage(this.ClickPictureBox.Image);
            }
        }

        #endregion

        #region パネルコントロール

        /// <summary>
        /// パネルのコントロールを追加する
        /// </summary>
        /// <param name="count">追加する数</param>
        private void IniPicturePanel(int count)
        {
            // Panels come from the pool built in the constructor, so count must not exceed
            // MEMORY_IMAGE_COUNT.
            this.pnlPicture.Controls.Clear();

            // Controls.Clear does not dispose the panels, so the same pooled panels are added back
            // and reset. Each panel is 324 px high and placed 327 px apart, so panel 2 sits at y =
            // 657.
            for (int i = 0; i < count; i++)
            {
                this.pnlPicture.Controls.Add(this.pnlSub[i]);
                // The previous download's bitmaps are released once no box shows them.
                Image oldX = this.pnlSub[i].pbX.Image;
                Image oldY = this.pnlSub[i].pbY.Image;
                this.pnlSub[i].pbX.Image = null;
                this.pnlSub[i].pbY.Image = null;
                // Disposed only after the boxes stop referencing them, so no box paints a disposed
                // image.
                if (oldX != null) oldX.Dispose();
                if (oldY != null) oldY.Dispose();
                this.pnlSub[i].lsbErr.Items.Clear();
                this.pnlSub[i].lblNo.Text = "";
                this.pnlSub[i].lblDay.Text = "";
                this.pnlSub[i].lblNoImage.Visible = false;
                this.pnlSub[i].Location = new Point(3, 3 + 327 * i);

            }
        }

        /// <summary>
        /// パネルのコントロールを作成する
        /// </summary>
        /// <param name="count">作成する数</param>
        private void SetPicturePanel(int count)
        {
            // Built once with MEMORY_IMAGE_COUNT panels named pnl00, pnl01 and so on;
            // IniPicturePanel reuses them for every download.
            this.pnlSub = new PicturePanel[count];
            for (int i = 0; i < count; i++)
            {
                this.pnlSub[i] = new PicturePanel();
                pnlSub[i].SuspendLayout();
                this.pnlSub[i].Name = "pnl" + String.Format("{0:00}", i);
                this.pnlSub[i].TabIndex = 9;
                this.pnlSub[i].Size = new Size(681, 324);


                this.pnlSub[i].pbX.MouseUp += new MouseEventHandler(pb_MouseUp);
                this.pnlSub[i].pbX.MouseDown += new MouseEventHandler(pb_MouseDown);
                // All picture boxes share the one cmsBmp menu; ClickPictureBox tells its handlers
                // which box to act on.
                this.pnlSub[i].pbX.ContextMenuStrip = this.cmsBmp;

                this.pnlSub[i].pbY.MouseUp += new MouseEventHandler(pb_MouseUp);
                this.pnlSub[i].pbY.MouseDown += new MouseEventHandler(pb_MouseDown);
                this.pnlSub[i].pbY.ContextMenuStrip = this.cmsBmp;
                pnlSub[i].ResumeLayout(false);



            }

            #endregion

        }

        #region コンポーネント

        private ToolStripMenuItem tsmiSaveAs;
        private Panel pnlMain;
        private Button btnDownload;
        internal Panel pnlPicture;
        private PicturePanel[] pnlSub;
        private Label lblNo;
        private TextBox txtBoxNo;
        private ContextMenuStrip cmsBmp;
        private ToolStripMenuItem tsmiCopy;

        /// <summary>
        /// pnlPicture scrolls automatically, so panels stacked below its visible height stay
        /// reachable. btnDownload starts disabled until the USB attach event enables it.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlPicture = new Panel();
            this.pnlMain = new Panel();
            this.btnDownload = new Button();
            this.lblNo = new Label();
            this.txtBoxNo = new TextBox();
            this.cmsBmp = new ContextMenuStrip();
            this.tsmiSaveAs = new ToolStripMenuItem();
            this.tsmiCopy = new ToolStripMenuItem();
            this.pnlPicture.SuspendLayout();

            // 
            // pnlPicture
            // 
            this.pnlPicture.AutoScroll = true;
            this.pnlPicture.BackColor = Color.FromArgb(255, 128, 128, 128);
            this.pnlPicture.BorderStyle = BorderStyle.Fixed3D;
            this.pnlPicture.Location = new Point(3, 40);
            this.pnlPicture.Name = "pnlPicture";
            this.pnlPicture.Size = new Size(708, 351);
            this.pnlPicture.TabIndex = 0;
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.btnDownload);
            this.pnlMain.Controls.Add(this.pnlPicture);
            this.pnlMain.Controls.Add(this.lblNo);
            this.pnlMain.Controls.Add(this.txtBoxNo);
            this.pnlMain.Location = new Point(12, 12);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new Size(719, 394);
            this.pnlMain.TabIndex = 1;
            // 
            // btnDownload
            // 
            this.btnDownload.Location = new Point(3, 3);
            this.btnDownload.Name = "btnLoad";
            this.btnDownload.Size = new Size(118, 31);
            this.btnDownload.TabIndex = 1;
            this.btnDownload.Text = "Image Load";
            this.btnDownload.UseVisualStyleBackColor = true;
            this.btnDownload.Enabled = false;

            // 
            // lblNo
            // 
            this.lblNo.AutoSize = true;
            this.lblNo.Location = new Point(140, 12);
            this.lblNo.Name = "lblNo";
            this.lblNo.Size = new Size(25, 12);
            this.lblNo.TabIndex = 2;
            this.lblNo.Text = "No：";
            // 
            // txtBoxNo
            // 
            this.txtBoxNo.Location = new Point(192, 9);
            this.txtBoxNo.Name = "txtBoxNo";
            this.txtBoxNo.Size = new Size(519, 19);
            this.txtBoxNo.TabIndex = 3;
            this.txtBoxNo.KeyDown += new KeyEventHandler(txtBoxNo_KeyDown);
            // 
            // cmsBmp
            // 
            this.cmsBmp.Items.AddRange(new ToolStripItem[] { this.tsmiSaveAs, this.tsmiCopy });
            this.cmsBmp.Name = "cmsBmp";
            this.cmsBmp.Size = new Size(122, 114);
            this.cmsBmp.Opening += new CancelEventHandler(CmsBmp_Opening);
            this.cmsBmp.MouseLeave += new EventHandler(CmsBmp_MouseLeave);
            // 
            // tsmiSaveAs
            // 
            this.tsmiSaveAs.Name = "tsmiSaveAs";
            this.tsmiSaveAs.Size = new Size(121, 22);
            this.tsmiSaveAs.Text = "Save as ...";
            this.tsmiSaveAs.Click += new EventHandler(CmsTsmiSaveAs_Click);
            // 
            // tsmiCopy
            // 
            this.tsmiCopy.Name = "tsmiCopy";
            this.tsmiCopy.Size = new Size(121, 22);
            this.tsmiCopy.Text = "Copy";
            this.tsmiCopy.Click += new EventHandler(CmsTsmiCopy_Click);

            this.Controls.Add(this.pnlMain);
            this.Name = "FormPicture";
            this.Text = "FormPicture";
            this.pnlPicture.ResumeLayout(false);

        }
        #endregion
    }
}
