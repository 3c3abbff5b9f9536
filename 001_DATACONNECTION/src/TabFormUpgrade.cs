/*
 * Runs the upgrade tab: it fetches update information through VersionManager, shows it, and
 * installs firmware either from a package downloaded from the update server or from a file the
 * user picks. Every flow moves through upgradeState_ by way of RenewStatus, which also reports
 * whether a USB attach or detach event arrived while the flow was running; the USB handlers flag
 * that case with STATE_INVALID_DISCONNECTION. A download continues asynchronously in
 * webClient_DownloadDataCompleted, and both sources then pass through ExtractAndLoadData,
 * StartUpgrade and StartUpgradeSplicer, which switch the device to upgrade mode, claim the USB
 * transfer and call pcug_.DoUpgrade. At load the update information is fetched and, one second
 * later, AfterGettingUpdateInformation offers a PC software update or newer firmware; a startup
 * run closes the main form when nothing is taken up.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Net;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Diagnostics;
using System.IO;

namespace DATACONNECTION
{
	/// <summary>
	/// アップグレードタブ
	/// </summary>
	public partial class TabFormUpgrade : Form, ITabPanel
	{
		/// <summary>
		/// 端末バージョン確認タイマーの間隔を示します。
		/// </summary>
		private const int INTERVAL_CHECK_VERSION_TIMER = 2000;

		/// <summary>
		/// 起動時にチェック処理が行われるかどうかを示します。
		/// </summary>
		private bool isStartUp_ = false;

		/// <summary>
		/// サーバURLを示します。
		/// </summary>
		private string urlUpdateServer_;

		/// <summary>
		/// アップデート情報が保存されているファイル名を示します。
		/// </summary>
		private string locationUpdateInformation_;

		/// <summary>
		/// バージョン情報を取得しているかどうかを示します。
		/// </summary>
		private bool isGettingInformation_;

		/// <summary>
		/// 起動時の自動チェックかどうかを示します。
		/// </summary>
		private bool isFirstCheck;

		/// <summary>
		/// 取得失敗時にエラーメッセージを表示するかどうかを示します。
		/// </summary>
		private bool isErrorMessageEnable;

		/// <summary>
		/// このフォームを表示しているタブページを示します。
		/// </summary>
		private TabPage tabPage_;

		/// <summary>
		/// タブ選択用デリゲート
		/// </summary>
		public DelSelectTab SelectTabPage;

		/// <summary>
		/// メインフォーム終了用デリゲート
		/// </summary>
		public DelCloseMainForm CloseMainForm;

		/// <summary>
		/// バージョンアップデート情報を非同期に取得します。
		/// </summary>
		private BackgroundWorker asyncInformationChecker;

		/// <summary>
		/// ファームウェアのダウンロードに使用します。
		/// </summary>
		private WebClient webClient;

		/// <summary>
		/// アップグレード処理を行います。
		/// </summary>
		private Pcug pcug_;

		/// <summary>
		/// 自身のプロセスへのパスを示します。
		/// </summary>
		private string EXEC_PC_APPLICATION
		{
			get
			{
				// Only the file name is returned, without its directory, so a path ending in
				// \bin\App.exe gives App.exe.
				return Path.GetFileName(Application.ExecutablePath);
			}
		}

		/// <summary>
		/// ダウンロードフェーズを示します。
		/// </summary>
		private int downloadPhase;

		/// <summary>
		/// OSのバージョンを確認します。
		/// </summary>
		/// <returns>OSがVistaを含むバージョンの場合は、true</returns>
		private bool isWindows6_x
		{
			get
			{
				// Matches major version 6 exactly, so 6.0 to 6.3 count while major 5 or 10 do not;
				// both process launchers below add the RunAs verb only when this is true.
				return Environment.OSVersion.Version.Major.Equals(6);
			}
		}

		#region ustate

		/// <summary>
		/// アップグレードの状態を列挙します。
		/// </summary>
		enum EnUpgradeState
		{
			STATE_IDLE,						// アイドル
			STATE_CHECKING,					// バージョンチェック
			STATE_DOWNLOADING1,				// ダウンロード中1
			STATE_DOWNLOADING2,				// ダウンロード中2
			STATE_LOADING_FILE,				// 端末からファイル読み込み中
			STATE_WRITING_ROM,				// ROM書き込み中
			STATE_CHANGING_UPGRADE_MODE,	// アップグレードモード移行中
			STATE_WAIT_USER_INPUT,			// ユーザー入力待ち
			STATE_UPDATE_PC_SOFTWARE,		// PCソフトウェアのアップデート中
			/// <summary>
			/// Set by the USB attach handlers while a flow runs; the next RenewStatus call consumes
			/// it, returns to idle and reports true, so the caller shows a USB error and stops.
			/// </summary>
			STATE_INVALID_DISCONNECTION,	// アップグレード処理中に端末が切断された
			/// <summary>
			/// Not a real state: passed to RenewStatus it means keep the current state and only
			/// refresh the label and buttons.
			/// </summary>
			STATE_VOID,						// 空っぽ
		};

		/// <summary>
		/// Starts as STATE_IDLE, the enum's zero value, before Load assigns it; it is read and
		/// written by the USB handlers as well as by every flow.
		/// </summary>
		EnUpgradeState upgradeState_;		// 状態を示します。

		#endregion

		#region controls

		/// <summary>
		/// URLレコードアドレスを取得します。
		/// （ダミー文字列を含みます）
		/// </summary>
		string urlDummy
		{
			get
			{
				// The leading "?" makes this the query string, and hh is the 12-hour clock, so at
				// 14:05:09 the suffix ends in 020509; the request URL changes from one second to
				// the next.
				return DateTime.Now.ToString("?yyMMddhhmmss");
			}
		}

		/// <summary>
		/// メインパネルを取得します。
		/// </summary>
		public Panel mainPanel
		{
			get
			{
				return pnlMain;
			}
		}

		/// <summary>
		/// このフォームを表示するタブページを設定します。
		/// </summary>
		public TabPage tabPage
		{
			set
			{
				tabPage_ = value;
			}
		}

		/// <summary>
		/// 起動時にチェック処理が行われるかどうかを取得します。
		/// </summary>
		private bool isStartUp
		{
			get
			{
				return isStartUp_;
			}
		}

		/// <summary>
		/// 起動時のチェック処理を有効にします。
		/// </summary>
		public void SetStartUp()
		{
			// Only ever set here, never cleared in this class; once set,
			// AfterGettingUpdateInformation closes the main form whenever its check handled no
			// update.
			isStartUp_ = true;
		}

		/// <summary>
		/// サーバURLを取得します。
		/// </summary>
		private string urlUpdateServer
		{
			get
			{
				return urlUpdateServer_;
			}
		}

		/// <summary>
		/// アップデート情報のURLを取得します。
		/// </summary>
		public string urlUpdateInformation
		{
			get
			{
				// Plain concatenation: the two ini values are joined as they stand and the
				// timestamp suffix is appended as the query.
				return urlUpdateServer + locationUpdateInformation_ + urlDummy;
			}
		}

		/// <summary>
		/// Polls every INTERVAL_CHECK_VERSION_TIMER milliseconds after a normal-mode attach until
		/// the device's version is known; see tmrCheckSpicerVersion_Tick.
		/// </summary>
		System.Windows.Forms.Timer tmrCheckSpicerVersion = new System.Windows.Forms.Timer();
		/// <summary>
		/// Used only by CheckUpdateInformationOnBoot, to run AfterGettingUpdateInformation once,
		/// one second after the boot fetch.
		/// </summary>
		System.Windows.Forms.Timer updateTimer_ = new System.Windows.Forms.Timer();

		/// <summary>
		/// インスタンスメソッド
		/// </summary>
		public TabFormUpgrade(DelSelectTab delSelectTab, DelCloseMainForm delCloseMainForm)
		{
			// Must run first, because ConfigureFormText and the subscriptions below touch the
			// designer controls.
			InitializeComponent();

			Text = FsmText.TAB_CAPTION_UPDATE;

			// オブジェクトの初期化
			pcug_ = new Pcug();
			// One WebClient serves every firmware download; its completion and progress events are
			// wired once below.
			webClient = new WebClient();

			ConfigureFormText();

            //Eventの登録
            FsmUSBComm.AttachUsbOnNormalMode += attachOnNormalMode;
            // These static events report attach and detach per device mode; the handlers turn them
            // into state changes that the next RenewStatus reports as a disconnection.
            FsmUSBComm.AttachUsbOnPcugMode += attachOnUpgradeMode;

            pnlMain.Resize += pnlMain_Resize;
            btnUpgradeFromFile.Click += UpgradeFromFile;
            btnDownloadAndUpgrade.Click += DownloadAndUpgrade;
            btnCheckUpdate.Click += CheckUpdate;

            //クラス内で保持されているメンバのイベントを登録

            asyncInformationChecker = new BackgroundWorker();
            // Only the manual check in CheckUpdate runs the fetch on this worker; the boot check
            // calls the same two methods directly on the UI thread.
            asyncInformationChecker.DoWork += GetUpdateInformationAsync;
            asyncInformationChecker.RunWorkerCompleted += AfterGettingUpdateInformation;

            // The download is always started from the UI thread, so WebClient raises these through
            // its synchronization context and the handlers can touch controls directly.
            webClient.DownloadDataCompleted += webClient_DownloadDataCompleted;
            webClient.DownloadProgressChanged += webClient_DownloadProgressChanged;


            // 静的オブジェクトのイベント登録
            VersionManager.ShowUpdateInformation += ShowUpdateInformation;

			// サーバ情報を設定ファイルから読み込む
			urlUpdateServer_ = IniFile.SelnodorServerName.value;
			// Both values come from the ini file and are combined with urlDummy in
			// urlUpdateInformation.
			locationUpdateInformation_ = IniFile.locationUpdateInformation.value;

			// ショートカットチェックボックスの設定を設定ファイルから読み込む
			cbxStartupCheck.Checked = SavedConfiguration.isEnabledStartUpCheck;
			// The saved setting is applied before the CheckedChanged handler is attached, so this
			// assignment does not run cbxStartupCheck_CheckedChanged; the shortcut is created
			// directly instead and a failure result is ignored.
			if (cbxStartupCheck.Checked)
				CreateOrDeleteShortcut(true);
			cbxStartupCheck.CheckedChanged += cbxStartupCheck_CheckedChanged;

			pcug_.StartProgress += StartProgress;
			pcug_.ReportProgress += ReportProgress;
			pcug_.EndProgress += EndProgress;
			// Status text from pcug_ is discarded; only its progress events reach the status
			// strip.
			pcug_.ChangeStatus += (text, color) => { };
			// A startup launch calls SetStartUp through this event, which lets the boot check
			// close the application afterwards.
			FormMain.SetStartup += SetStartUp;

			tmrCheckSpicerVersion.Tick += tmrCheckSpicerVersion_Tick;
			tmrCheckSpicerVersion.Interval = INTERVAL_CHECK_VERSION_TIMER;

            //デリゲート（関数ポインタ）の登録
            SelectTabPage = delSelectTab;
            // Owner-supplied delegates; CloseMainForm is called at the end of a startup check and
            // after the auto updater has been launched.
            CloseMainForm = delCloseMainForm;
		}

		/// <summary>
		/// 端末バージョン確認タイマーのイベントハンドラ。
		/// </summary>
		void tmrCheckSpicerVersion_Tick(object sender, EventArgs e)
		{
			// Keeps ticking every 2000 ms until VersionManager has read the current device
			// version; the timer stops only then, so at most one prompt follows each attach.
			if (!VersionManager.isCheckedCurrent)
				return;

			tmrCheckSpicerVersion.Stop();

			// Unlike DownloadAndUpgrade, this path skips the readiness checks and the PC software
			// offer and sets downloadPhase to 0 instead of 1; the completion handler is the same.
			if (VersionManager.isNewerFirmwareFound && FsmText.ShowQuestionMessage(FsmText.MESSAGE_NEW_FIRMWARE_FOUND_AND_ASK, FsmText.MESSAGE_TITLE))
			{
				// A true result means an attach or detach arrived meanwhile; RenewStatus has
				// already put the state back to idle, so only the message is left to show.
				if (RenewStatus(EnUpgradeState.STATE_WAIT_USER_INPUT))
				{
					FsmText.ShowErrorMessage(FsmText.ERROR_USB_CONNECTION, FsmText.MESSAGE_TITLE);
					return;
				}
				if (!FsmText.ShowQuestionMessage(FsmText.MESSAGE_BEFORE_FIRMWARE_UPGRADE, FsmText.MESSAGE_TITLE))
				{
					RenewStatus(EnUpgradeState.STATE_IDLE);
					return;
				}

				if (RenewStatus(EnUpgradeState.STATE_DOWNLOADING1))
				{
					FsmText.ShowErrorMessage(FsmText.ERROR_USB_CONNECTION, FsmText.MESSAGE_TITLE);
					return;
				}
				try
				{
					StartProgress(0, ConstantValue.PERCENT_100, null);
					downloadPhase = 0;
					webClient.DownloadDataAsync(new Uri(urlUpdateServer + VersionManager.firmwareLocation + urlDummy));
				}
				catch
				{
					FsmText.ShowErrorMessage(FsmText.ERROR_FILE_DOWNLOAD, FsmText.MESSAGE_TITLE);
					RenewStatus(EnUpgradeState.STATE_IDLE);
					return;
				}
			}
		}

		/// <summary>
		/// フォームのイベントハンドラ。画面の表示直後に呼び出されます。
		/// </summary>
		private void TabFormUpdate_Load(object sender, EventArgs e)
		{
			// Clears the "-" placeholders the designer put into the version, date and size labels.
			ShowUpdateInformation("", "", "");
			// Applies the split layout to the starting size without waiting for a Resize event.
			pnlMain_Resize(null, null);
			upgradeState_ = EnUpgradeState.STATE_IDLE;

			// バージョンアップデート情報を自動取得します。
			CheckUpdateInformationOnBoot();
		}

		/// <summary>
		/// バージョンアップデート情報を自動取得します。
		/// </summary>
		public void CheckUpdateInformationOnBoot()
		{
			// Makes AfterGettingUpdateInformation honour the saved cancel date and allows its
			// automatic firmware offer.
			isFirstCheck = true;
			// Runs synchronously on the UI thread here, so the form waits for the network fetch;
			// the worker is not used.
			GetUpdateInformationAsync(null, null);
			updateTimer_.Tick += updateTimer__Tick;
			// The follow-up runs 1000 ms after the fetch has returned, and updateTimer__Tick stops
			// the timer so it fires once.
			updateTimer_.Interval = 1000;
			updateTimer_.Start();
		}

		void updateTimer__Tick(object sender, EventArgs e)
		{
			updateTimer_.Stop();
			AfterGettingUpdateInformation(null, null);
		}

		/// <summary>
		/// 画面のリサイズイベントハンドラ。上部と下部の領域の大きさを調整します。
		/// </summary>
		private void pnlMain_Resize(object sender, EventArgs e)
		{
			// Splits pnlMain into two halves with 12-pixel margins: for the designed 792 by 573
			// panel the top panel sits at (12,12) sized 768 by 262 (286 minus 24), the bottom one
			// at (12,286) sized 768 by 250 (286 minus 36).
			pnlDownloadAndUpgrade.Location = pnlMain.Location + new Size(12, 12);
			pnlDownloadAndUpgrade.Width = pnlMain.Width - 24;
			pnlDownloadAndUpgrade.Height = (pnlMain.Height / 2) - 24;
			pnlUpgradeFromFile.Location = new Point(pnlDownloadAndUpgrade.Left, pnlDownloadAndUpgrade.Bottom + 12);
			pnlUpgradeFromFile.Width = pnlMain.Width - 24;
			pnlUpgradeFromFile.Height = (pnlMain.Height / 2) - 36;

			// Each child keeps its vertical position and is centred horizontally, so a
			// 634-pixel-wide button in a 768-pixel panel moves to x = 67.
			foreach (Control ctrl in pnlDownloadAndUpgrade.Controls)
				ctrl.Location = new Point((pnlDownloadAndUpgrade.Width - ctrl.Width) / 2, ctrl.Location.Y);

			foreach (Control ctrl in pnlUpgradeFromFile.Controls)
				ctrl.Location = new Point((pnlUpgradeFromFile.Width - ctrl.Width) / 2, ctrl.Location.Y);
		}

		#endregion

		#region callbacks

		/// <summary>
		/// バージョンアップデート情報に書かれている情報を表示します。
		/// </summary>
		/// <param name="version">バージョン</param>
		/// <param name="date">日付</param>
		/// <param name="size">サイズ</param>
		private void ShowUpdateInformation(string version, string date, string size)
		{
			// コントロールのアクセスは、コントロール作成元のスレッド内で処理
			// しているため、InvokeRequiredが必要
			Invoke((DelTouchControl)(() =>
			{
				// Invoke runs the delegate directly on the UI thread and marshals it there when
				// VersionManager raises the event from the worker thread.
				lblVersion.Text = version;
				lblDate.Text = date;
				lblSize.Text = size;
				Application.DoEvents();
			}));
		}

		/// <summary>
		/// バージョンアップデート情報を自動取得します。
		/// </summary>
		private void GetUpdateInformationAsync(object sender, DoWorkEventArgs e)
		{
			// While this flag is set, RenewStatus disables the checkbox and all three buttons; the
			// two STATE_VOID calls refresh them at the start and end without changing the state.
			isGettingInformation_ = true;
			RenewStatus(EnUpgradeState.STATE_VOID);

			// GetUpdateInformation returns true on failure, so isError is true when the fetch
			// failed.
			bool isError = VersionManager.GetUpdateInformation(urlUpdateInformation);

			if (isErrorMessageEnable)
			{
				if (isError)
					FsmText.ShowErrorMessage(FsmText.ERROR_NETWORK_CONNECTION, FsmText.MESSAGE_TITLE);
			}
			// Reset after every fetch, so only a fetch started by the button reports a network
			// error and the boot fetch stays silent.
			isErrorMessageEnable = false;

			isGettingInformation_ = false;
			RenewStatus(EnUpgradeState.STATE_VOID);
		}

		/// <summary>
		/// GetUpdateInformationAsync()が終了した後、後処理を行います。
		/// （呼出元には、asyncInformationChecker.RunWorkerCompleted）
		/// </summary>
		private void AfterGettingUpdateInformation(object sender, RunWorkerCompletedEventArgs e)
		{
			bool isUpdateHandled;
			DelTouchControl invokeApplyFirmware = null;

			isUpdateHandled = false;

			// The PC software offer takes priority: when a newer PC application exists, no
			// firmware offer is made in this pass.
			if (VersionManager.isNewerPcSoftwareFound)
			{
				// Dates are compared as strings in ordinal order, which follows time only when
				// both share a fixed-width, most-significant-first format; on the boot check a
				// date not later than cancelDate means this release was already offered.
				if (isFirstCheck && string.CompareOrdinal(VersionManager.lastPcApllicationUpdateDate, IniFile.cancelDate.value) <= 0)
				{ /* キャンセルされたので処理を進めない */ }
				else
				{
					// The date is saved before the question, so declining also suppresses the boot
					// prompt for this release; a manual check still asks, because isFirstCheck is
					// false there.
					IniFile.cancelDate.value = VersionManager.lastPcApllicationUpdateDate;
					RenewStatus(EnUpgradeState.STATE_WAIT_USER_INPUT);

					if (FsmText.ShowQuestionMessage(FsmText.MESSAGE_UPDATE_ITSSELF, FsmText.MESSAGE_NEW_PC_APPLICATION_FOUND))
					{
						RenewStatus(EnUpgradeState.STATE_UPDATE_PC_SOFTWARE);
						isUpdateHandled = UpdatePcSoftware();	// it closes the window itself when started up
					}
				}
			}
			else if (isFirstCheck && string.CompareOrdinal(VersionManager.lastFirmwareUpdateDate, IniFile.cancelDate.value) > 0)
			{
				//　最新のファームウェアが見つかった場合は、ダウンロードと更新を実行
				IniFile.cancelDate.value = VersionManager.lastFirmwareUpdateDate;
				RenewStatus(EnUpgradeState.STATE_WAIT_USER_INPUT);

				if (FsmText.ShowQuestionMessage(FsmText.MESSAGE_NEW_FIRMWARE_FOUND_AND_ASK, FsmText.MESSAGE_TITLE))
				{
					RenewStatus(EnUpgradeState.STATE_IDLE);
					isUpdateHandled = true;
					if (invokeApplyFirmware == null)
						invokeApplyFirmware = () => { DownloadAndUpgrade(null, null); };
					// This method runs on the UI thread, from the worker's completion or the timer
					// tick, so Invoke executes DownloadAndUpgrade synchronously before going on.
					Invoke(invokeApplyFirmware);
				}
			}

			RenewStatus(EnUpgradeState.STATE_IDLE);

			// A startup launch ends here unless an update was taken up; when one was, the firmware
			// flow keeps the form open, or UpdatePcSoftware has already closed it.
			if (isStartUp && !isUpdateHandled)
				CloseMainForm();
		}

		/// <summary>
		/// プログレスバー開始イベント
		/// </summary>
		private void StartProgress(int min, int max, string status)
		{
			progressBar.Minimum = min;
			progressBar.Maximum = max;
			// Each run starts from an empty bar within the new range.
			progressBar.Value = progressBar.Minimum;
			// DoEvents lets the status strip repaint while long work runs synchronously on the UI
			// thread.
			Application.DoEvents();
		}

		/// <summary>
		/// プログレスバーで進行状況を表示するイベント
		/// </summary>
		private void ReportProgress(int progress)
		{
			// Values from WebClient and from pcug_ both land here and must lie between the Minimum
			// and Maximum set by StartProgress, since the setter throws for a value outside that
			// range.
			progressBar.Value = progress;
			Application.DoEvents();
		}

		/// <summary>
		/// プログレスバー終了イベント
		/// </summary>
		private void EndProgress()
		{
			progressBar.Minimum = 0;
			progressBar.Maximum = ConstantValue.PERCENT_100;
			progressBar.Value = 0;
			Application.DoEvents();
		}

		/// <summary>
		/// USB監視スレッドからノーマルモード接続状態変更のイベントを受けます。
		/// </summary>
		/// <param name="isAttached">接続状態</param>
		private void attachOnNormalMode(bool isAttached)
		{
			// Each normal-mode attach restarts the version polling timer.
			if (isAttached)
				tmrCheckSpicerVersion.Start();
			// A detach while switching to upgrade mode is expected, because the device leaves
			// normal mode, so it is ignored.
			if (isAttached == false && upgradeState_.Equals(EnUpgradeState.STATE_CHANGING_UPGRADE_MODE) == true)
				return;

			// While idle any event only refreshes the buttons, which enables the upgrade buttons
			// on attach; during any flow it marks that flow as interrupted, even when the event is
			// an attach.
			if (upgradeState_.Equals(EnUpgradeState.STATE_IDLE))
				RenewStatus(EnUpgradeState.STATE_VOID);
			else
				RenewStatus(EnUpgradeState.STATE_INVALID_DISCONNECTION);
		}

		/// <summary>
		/// USB監視スレッドからアップグレードモード接続状態変更のイベントを受けます。
		/// </summary>
		/// <param name="isAttached">接続状態</param>
		private void attachOnUpgradeMode(bool isAttached)
		{
			// The upgrade-mode attach that ends the mode switch is likewise expected and ignored;
			// an upgrade-mode detach is treated like any other event.
			if (isAttached == true && upgradeState_.Equals(EnUpgradeState.STATE_CHANGING_UPGRADE_MODE) == true)
				return;

			if (upgradeState_.Equals(EnUpgradeState.STATE_IDLE))
				RenewStatus(EnUpgradeState.STATE_VOID);
			else
				RenewStatus(EnUpgradeState.STATE_INVALID_DISCONNECTION);
		}

		/// <summary>
		/// フォームを操作可能、不可能にします。
		/// </summary>
		/// <param name="state">遷移先の状態。STATE_VOIDならば現在の状態のまま表示を更新します。</param>
		/// <returns>端末が切断されていた場合は、true</returns>
		private bool RenewStatus(EnUpgradeState state = EnUpgradeState.STATE_VOID)
		{
			// 情報取得のワーカーから呼ばれた時は、UIスレッドで処理する
			if (InvokeRequired)
				return (bool)Invoke((Func<bool>)(() => RenewStatus(state)));

			// Consumes the disconnection flag: the state goes to idle, the recursive call
			// refreshes the label and buttons, true tells the caller to abort, and the requested
			// state is dropped. For example, a detach during STATE_DOWNLOADING1 sets the flag, and
			// the completion handler's RenewStatus(STATE_CHECKING) then returns true.
			if (upgradeState_.Equals(EnUpgradeState.STATE_INVALID_DISCONNECTION))
			{
				// 状態が無効に切断されたに変わっている時、すぐにアイドルに切り替えて
				// エラーを返します。
				upgradeState_ = EnUpgradeState.STATE_IDLE;

				RenewStatus(EnUpgradeState.STATE_IDLE);
				return true;
			}

			// 引数で指定されていたら対応する状態に遷移。指定されていないならば、
			// 現在の状態で画面表示だけ変更する。
			if (state != EnUpgradeState.STATE_VOID)
				upgradeState_ = state;

			// STATE_INVALID_DISCONNECTION has no case, so the label keeps its previous text while
			// that flag is pending.
			switch (upgradeState_)
			{
				case EnUpgradeState.STATE_IDLE:
				case EnUpgradeState.STATE_WAIT_USER_INPUT:
				case EnUpgradeState.STATE_UPDATE_PC_SOFTWARE:
					lblStatus.Text = ""; 
					break;
				case EnUpgradeState.STATE_DOWNLOADING1:
					lblStatus.Text = FsmText.STATUS_DOWNLOADING1;
					break;
				case EnUpgradeState.STATE_DOWNLOADING2:
					lblStatus.Text = FsmText.STATUS_DOWNLOADING2;
					break;
				case EnUpgradeState.STATE_LOADING_FILE:
					lblStatus.Text = FsmText.STATUS_LOADING_FILE;
					break;
				case EnUpgradeState.STATE_CHECKING:
					lblStatus.Text = FsmText.STATUS_CHECKING;
					break;
				case EnUpgradeState.STATE_WRITING_ROM:
					lblStatus.Text = FsmText.STATUS_UPGRADING;
					break;
				case EnUpgradeState.STATE_CHANGING_UPGRADE_MODE:
					lblStatus.Text = FsmText.STATUS_CHANGING_UPGRADE_MODE;
					break;
			}
			// ステータス表示
			lblDebugState.Text = upgradeState_.ToString();

			// ダウンロードやアップグレード中の場合はメニュー禁止
			CurrentConfig.isDoingUpgrade = (!upgradeState_.Equals(EnUpgradeState.STATE_IDLE)) &&
                                            (!upgradeState_.Equals(EnUpgradeState.STATE_UPDATE_PC_SOFTWARE));

			// The buttons are usable only when idle and no fetch runs; the two upgrade buttons
			// also need an attached device.
			bool isIdle = upgradeState_.Equals(EnUpgradeState.STATE_IDLE);
            Invoke((DelTouchControl)(() =>
            {
				cbxStartupCheck.Enabled = (!isGettingInformation_ && isIdle);
				btnCheckUpdate.Enabled = (!isGettingInformation_ && isIdle);
				btnDownloadAndUpgrade.Enabled = (!isGettingInformation_ && isIdle && FsmUSBComm.isAttached);
				btnUpgradeFromFile.Enabled = (!isGettingInformation_ && isIdle && FsmUSBComm.isAttached);
            }));

			Application.DoEvents();

			// False means no attach or detach event interrupted the flow, whatever state was
			// applied.
			return false;
		}
		#endregion

		#region events

		/// <summary>
		/// スタートアップのチェックボックスのイベントハンドラ。ショートカットの作成をします。
		/// </summary>
		private void cbxStartupCheck_CheckedChanged(object sender, EventArgs e)
		{
			// CreateOrDeleteShortcut returns true on failure, so the box is flipped back; that
			// assignment raises this handler again with the reverted value before the setting
			// below is saved.
			if (CreateOrDeleteShortcut(cbxStartupCheck.Checked))
				cbxStartupCheck.Checked = !cbxStartupCheck.Checked;

			// 設定ファイルへ保存
			SavedConfiguration.isEnabledStartUpCheck = cbxStartupCheck.Checked;
		}

		/// <summary>
		/// "バージョンアップデート情報を取得"ボタンのイベントハンドラ。
		/// バージョンアップデート情報を取得します。
		/// </summary>
		private void CheckUpdate(object sender, EventArgs e)
		{
			isErrorMessageEnable = true;		// 最初のみ取得失敗エラーを鳴らす
			// With isFirstCheck cleared, AfterGettingUpdateInformation asks about newer PC
			// software even when its date was seen before, and makes no automatic firmware offer.
			isFirstCheck = false;
			// RunWorkerAsync throws while the worker is still busy; the button is disabled during
			// a fetch, which keeps a second click from reaching this call.
			asyncInformationChecker.RunWorkerAsync();
		}
		#endregion

		#region update PC Software

		/// <summary>
		/// PCソフトウェアをアップデートします。
		/// </summary>
		/// <returns>アップデート処理のキャンセルをした場合は、true</returns>
		private bool UpdatePcSoftware()
		{
			// StartAutoUpdate returns true when the updater could not be launched; then only a
			// startup run closes the form.
			if (StartAutoUpdate())
			{
				FsmText.ShowInformationMessage(FsmText.MESSAGE_UPDATE_CANCELED, FsmText.MESSAGE_TITLE);
				if (isStartUp)
					CloseMainForm();
				return true;
			}

			// After a successful launch the main form is closed; both paths return true, which
			// callers take as the update being handled.
			CloseMainForm();

			return true;
		}

		/// <summary>
		/// 自動アップデータを起動するために、必要な情報をiniファイルにまとめます。
		/// </summary>
		private void WriteOutIniFileForUpdate()
		{
			IniFileForUpdate.Create();
			// The install and data directories, executable name and id are fixed strings here, not
			// read from the ini file.
			IniFileForUpdate.directoryProgramFiles.value = @"C:\Program Files\Elnozo\Data Connection For 12 Series\";
			IniFileForUpdate.directoryElnozo.value = @"C:\Elnozo\12Series\DataConnection\";
			IniFileForUpdate.executableName.value = "DataConnection12.exe";
			IniFileForUpdate.urlUpdateServer.value = urlUpdateServer;
			// The full information URL is written, timestamp suffix included, rather than the
			// relative location held in IniFile.
			IniFileForUpdate.locationUpdateInformation.value = urlUpdateInformation;
			IniFileForUpdate.locationDownloader.value = IniFile.locationDownloader.value;
			IniFileForUpdate.idPcSoftware.value = "DC12";
			IniFileForUpdate.remoteDirectory.value = VersionManager.latestPcSoftware.directory;
			IniFileForUpdate.downloadInformationSelnodorFile.value = VersionManager.latestPcSoftware.fileName;
			// Dots are removed, so version 1.2.3 is written as 123.
			IniFileForUpdate.newVersion.value = VersionManager.latestPcSoftware.version.Replace(".", "");
			IniFileForUpdate.updateState.value = STATE_AUTO_UPDATE;
		}

		/// <summary>
		/// アップデート用定数文字列
		/// </summary>
		public const string STATE_AUTO_UPDATE = "AutoUpdate";

		/// <summary>
		/// 自動アップデートプロセスを起動
		/// </summary>
		/// <returns>起動に成功した場合は、false</returns>
		private bool StartAutoUpdate()
		{
			// iniファイルの書きだし
			WriteOutIniFileForUpdate();

			// プロセスを起動
			Process proc = new Process();
			// The updater must sit next to this executable; if it is missing, true is returned
			// without starting anything.
			proc.StartInfo.FileName = Path.GetDirectoryName(Application.ExecutablePath) + @"\" + EXEC_AUTO_UPDATE;

			if (!File.Exists(proc.StartInfo.FileName))
				return true;

			// Quoted: unquoted, Mono's argument splitting takes the backslashes for escapes.
			proc.StartInfo.Arguments = @"""C:\Elnozo\12Series\DataConnection\fsmdc.ini"" autoupdate";
			
			// On OS major version 6 the RunAs verb is set; proc.Start then throws if the user
			// declines the elevation prompt, and that also yields true.
			if(isWindows6_x)
				proc.StartInfo.Verb = OPTION_RUNAS;

			try
			{
				proc.Start();
			}
			catch
			{
				return true;
			}
			return false;
		}
		#endregion

		#region load firmware

		private void DownloadAndUpgrade(object sender, EventArgs e)
		{
			// The checks run in this order: attached, ready, then not busy; CheckTransfer returns
			// true while a transfer is running.
			if (!FsmUSBComm.isAttached)
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_SPLICER_NOT_CONNECTED, FsmText.MESSAGE_TITLE);
				return;
			}
			if (!FsmUSBComm.isReady)
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_SPLICER_NOT_READY, FsmText.MESSAGE_TITLE);
				return;
			}
			if (FsmUSBComm.CheckTransfer())
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_CONNECTION_BUSY, FsmText.MESSAGE_TITLE);
				return;
			}

			// STATE_CHECKING disables the controls for the rest of the flow; each later
			// RenewStatus that returns true ends the flow with a USB error, the state already back
			// at idle.
			if (RenewStatus(EnUpgradeState.STATE_CHECKING))
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_USB_CONNECTION, FsmText.MESSAGE_TITLE);
				return;
			}

			// The server is queried only when VersionManager holds no latest information yet;
			// GetUpdateInformation returns true on failure.
			if (!VersionManager.isCheckedLatest && VersionManager.GetUpdateInformation(urlUpdateInformation))
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_NETWORK_CONNECTION, FsmText.MESSAGE_TITLE);
				RenewStatus(EnUpgradeState.STATE_IDLE);
				return;
			}

			// Unlike the boot check, declining here leaves cancelDate untouched, so the question
			// comes back on the next click; on acceptance the latest PC software date is saved.
			if (VersionManager.isNewerPcSoftwareFound && string.CompareOrdinal(VersionManager.lastPcApllicationUpdateDate, IniFile.cancelDate.value) > 0)
			{
				RenewStatus(EnUpgradeState.STATE_WAIT_USER_INPUT);

				if (!FsmText.ShowQuestionMessage(FsmText.MESSAGE_UPDATE_ITSSELF, FsmText.MESSAGE_NEW_PC_APPLICATION_FOUND))
				{
					RenewStatus(EnUpgradeState.STATE_IDLE);
					return;
				}

				IniFile.cancelDate.value = VersionManager.latestPcSoftware.date;
				RenewStatus(EnUpgradeState.STATE_UPDATE_PC_SOFTWARE);

				// UpdatePcSoftware returns true on both of its paths, so the firmware part of this
				// flow is not reached once the PC software update has been accepted.
				if (UpdatePcSoftware())
				{
					RenewStatus(EnUpgradeState.STATE_IDLE);
					return;
				}
				else
					RenewStatus(EnUpgradeState.STATE_CHECKING);
			}

			// The device version is requested only when not yet known; RequestSplicerVersion
			// returns true on failure.
			if (!VersionManager.isCheckedCurrent && VersionManager.RequestSplicerVersion(pcug_))
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_SPLICER_NOT_READY, FsmText.MESSAGE_TITLE);
				RenewStatus(EnUpgradeState.STATE_IDLE);
				return;
			}

			if (!VersionManager.isNewerFirmwareFound)
			{
				if (RenewStatus(EnUpgradeState.STATE_WAIT_USER_INPUT))
				{
					FsmText.ShowErrorMessage(FsmText.ERROR_USB_CONNECTION, FsmText.MESSAGE_TITLE);
					return;
				}

				// With no newer firmware, USER_AGENT users may reapply the same package after a
				// question; other users only see the version comparison and the flow ends.
				if (CurrentConfig.userType_ == CurrentConfig.EnUserType.USER_AGENT)
				{
					if (!FsmText.ShowQuestionMessage(FsmText.MESSAGE_NEWER_FIRMWARE_APPLIED, FsmText.MESSAGE_TITLE))
					{
						RenewStatus(EnUpgradeState.STATE_IDLE);
						return;
					}
				}
				else
				{
					FsmText.ShowInformationMessage(FsmText.MESSAGE_COMPARE_VERSION(VersionManager.latestFirmware.version, VersionManager.currentFirmwareVersion), FsmText.MESSAGE_TITLE);
					RenewStatus(EnUpgradeState.STATE_IDLE);
					return;
				}
			}

			if (RenewStatus(EnUpgradeState.STATE_WAIT_USER_INPUT))
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_USB_CONNECTION, FsmText.MESSAGE_TITLE);
				return;
			}
			if (!FsmText.ShowQuestionMessage(FsmText.MESSAGE_BEFORE_FIRMWARE_UPGRADE, FsmText.MESSAGE_TITLE))
			{
				RenewStatus(EnUpgradeState.STATE_IDLE);
				return;
			}

			if (RenewStatus(EnUpgradeState.STATE_DOWNLOADING1))
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_USB_CONNECTION, FsmText.MESSAGE_TITLE);
				return;
			}
			try
			{
				// Progress is shown for the download; the flow continues in
				// webClient_DownloadDataCompleted.
				StartProgress(0, ConstantValue.PERCENT_100, null);
				downloadPhase = 1;
				webClient.DownloadDataAsync(new Uri(urlUpdateServer + VersionManager.firmwareLocation + urlDummy));
			}
			catch
			{
				// DownloadDataAsync throws at once, for example when the WebClient already has a
				// download running; no completion event follows, so the state is reset here.
				FsmText.ShowErrorMessage(FsmText.ERROR_FILE_DOWNLOAD, FsmText.MESSAGE_TITLE);
				RenewStatus(EnUpgradeState.STATE_IDLE);
				return;
			}
		}

		/// <summary>
		/// ダウンロードしている最中のイベントハンドラ。
		/// </summary>
		void webClient_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
		{
			// Forwards WebClient's percentage, 0 to 100, to the status bar.
			ReportProgress(e.ProgressPercentage);
			Application.DoEvents();
		}

		/// <summary>
		/// Splicerシステムソフトウェアをダウンロードしたあとのイベントハンドラ。
		/// </summary>
		void webClient_DownloadDataCompleted(object sender, DownloadDataCompletedEventArgs e)
		{
			// The bar is reset first, so it is empty on every outcome below.
			EndProgress();

			// Checked before the result, so an attach or detach during the download ends the flow
			// with a USB error even when the data arrived.
			if (RenewStatus(EnUpgradeState.STATE_CHECKING))
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_USB_CONNECTION, FsmText.MESSAGE_TITLE);
				return;
			}

			// e.Result throws when the download failed or was cancelled, so those cases are
			// handled before it is read.
			if (e.Error != null || e.Cancelled)
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_FILE_DOWNLOAD, FsmText.MESSAGE_TITLE);
				RenewStatus(EnUpgradeState.STATE_IDLE);
				return;
			}

			// A downloaded package goes through the same extraction as a file and then the same
			// StartUpgrade sequence.
			if (ExtractAndLoadData(e.Result, true))	// False means success.
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_FILE_EXTRACT, FsmText.MESSAGE_TITLE);
				RenewStatus(EnUpgradeState.STATE_IDLE);
				return;
			}

			// ファームウェアの更新のみ
			StartUpgrade();

		}

		/// <summary>
		/// ファイルからファームウェアを読み込み、更新する。
		/// </summary>
		private void UpgradeFromFile(object sender, EventArgs e)
		{
			// This path checks attachment and a busy transfer but not isReady, and reports a
			// missing device with the not-ready message.
			if (!FsmUSBComm.isAttached)
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_SPLICER_NOT_READY, FsmText.MESSAGE_TITLE);
				return;
			}
			if (FsmUSBComm.CheckTransfer())
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_CONNECTION_BUSY, FsmText.MESSAGE_TITLE);
				return;
			}
			OpenFileDialog openFileDialog = new OpenFileDialog();
			// Only .selnodor files are offered, in either case of the extension; the dialog opens
			// in the folder saved after the last successful load.
			openFileDialog.DefaultExt = SELNODOR_FILE_EXTENTION;
			openFileDialog.Filter = SELNODOR_FILE_FILTER;
			openFileDialog.FilterIndex = 1;
			openFileDialog.ReadOnlyChecked = true;
			openFileDialog.CheckFileExists = true;
			openFileDialog.CheckPathExists = true;
			openFileDialog.InitialDirectory = SavedConfiguration.DirectoryFirmware;

			// Waiting for input before the dialog opens keeps the buttons disabled while it is
			// shown; cancelling returns to idle.
			if (RenewStatus(EnUpgradeState.STATE_WAIT_USER_INPUT))
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_USB_CONNECTION, FsmText.MESSAGE_TITLE);
				return;
			}

			if (openFileDialog.ShowDialog() != DialogResult.OK)
			{
				RenewStatus(EnUpgradeState.STATE_IDLE);
				return;
			}

			string fileName = openFileDialog.FileName;
			byte[] buffer = null;

			if (RenewStatus(EnUpgradeState.STATE_LOADING_FILE))
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_USB_CONNECTION, FsmText.MESSAGE_TITLE);
				return;
			}

			// ファイル読み込み、アップグレード開始
			try
			{
				// Any exception from reading or extracting, such as a locked or vanished file, is
				// reported as an extraction error.
				buffer = File.ReadAllBytes(fileName);
				if (ExtractAndLoadData(buffer, true))	// False means success.
				{
					FsmText.ShowErrorMessage(FsmText.ERROR_FILE_EXTRACT, FsmText.MESSAGE_TITLE);
					RenewStatus(EnUpgradeState.STATE_IDLE);
					return;
				}
			}
			catch
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_FILE_EXTRACT, FsmText.MESSAGE_TITLE);
				RenewStatus(EnUpgradeState.STATE_IDLE);
				return;
			}

			// 最後に開いたフォルダに記録
			SavedConfiguration.DirectoryFirmware = Path.GetDirectoryName(fileName);

			// LoadMotFile has set newFirmwareVersion; a result of 0 or less means the file is not
			// newer than the device, so USER_AGENT users must confirm twice and other users are
			// stopped with the comparison.
			if (VersionManager.CompareVersion(pcug_.newFirmwareVersion, VersionManager.currentFirmwareVersion) <= 0)
			{
				if (RenewStatus(EnUpgradeState.STATE_WAIT_USER_INPUT))
				{
					FsmText.ShowErrorMessage(FsmText.ERROR_USB_CONNECTION, FsmText.MESSAGE_TITLE);
					return;
				}

				if (CurrentConfig.userType_ == CurrentConfig.EnUserType.USER_AGENT)
				{
					if (!FsmText.ShowQuestionMessage(FsmText.MESSAGE_COMPARE_VERSION_AND_ASK(pcug_.newFirmwareVersion, VersionManager.currentFirmwareVersion), FsmText.MESSAGE_TITLE))
					{
						RenewStatus(EnUpgradeState.STATE_IDLE);
						return;
					}
					if (!FsmText.ShowQuestionMessage(FsmText.MESSAGE_WARN_OLD_FIRMWARE, FsmText.MESSAGE_TITLE))
					{
						RenewStatus(EnUpgradeState.STATE_IDLE);
						return;
					}
				}
				else
				{
					FsmText.ShowInformationMessage(FsmText.MESSAGE_COMPARE_VERSION(pcug_.newFirmwareVersion, VersionManager.currentFirmwareVersion), FsmText.MESSAGE_TITLE);
					RenewStatus(EnUpgradeState.STATE_IDLE);
					return;
				}
			}

			// アップグレード前にユーザーに確認する
			if (!FsmText.ShowQuestionMessage(FsmText.MESSAGE_BEFORE_FIRMWARE_UPGRADE, FsmText.MESSAGE_TITLE))
			{
				RenewStatus(EnUpgradeState.STATE_IDLE);
				return;
			}
			StartUpgrade();
		}

		#endregion

		#region upgrade

		/// <summary>
		/// 更新を開始する。
		/// </summary>
		private void StartUpgrade()
		{
			// Already in upgrade mode, the switch is skipped; otherwise CHANGING_UPGRADE_MODE is
			// set first, so the attach handlers ignore the device leaving normal mode and
			// returning in upgrade mode.
			if (!FsmUSBComm.isUpgradeMode)
			{
				if (RenewStatus(EnUpgradeState.STATE_CHANGING_UPGRADE_MODE))
				{
					FsmText.ShowErrorMessage(FsmText.ERROR_USB_CONNECTION, FsmText.MESSAGE_TITLE);
					return;
				}

				// RequestUpgradeMode returns true on failure.
				if (FsmUSBComm.RequestUpgradeMode())
				{
					FsmText.ShowErrorMessage(FsmText.ERROR_REQUEST_UPGRADE_MODE, FsmText.MESSAGE_TITLE);
					RenewStatus(EnUpgradeState.STATE_IDLE);
					return;
				}
			}
			StartUpgradeSplicer();
		}

		/// <summary>
		/// 与えられたバイトストリームを復号、解凍して、MOTファイルとして読み込みます。
		/// </summary>
		/// <param name="buffer">解凍されていないバイトストリーム</param>
		/// <param name="isNewData">新しいデータならば、true</param>
		/// <returns>失敗した場合は、true</returns>
		private bool ExtractAndLoadData(byte[] buffer, bool isNewData)
		{
			byte[] gzipData;
			// Each stage's output is the next stage's input: ShuffleEX produces the data for
			// GZipDecompress, whose output LoadMotFile reads into pcug_; each returns true on
			// failure and the first failure ends the chain.
			if (SELNODORFileHandler.ShuffleEX(buffer, out gzipData, false, 3))
				return true;

			byte[] motData;
			if (SELNODORFileHandler.GZipDecompress(gzipData, out motData))
				return true;

			if (pcug_.LoadMotFile(motData, isNewData)) // 引数がtrueならば、新しいポインタを指す
				return true;

			return false;
		}

		/// <summary>
		/// Splicerへシステムソフトウェアアップグレードの処理を依頼する
		/// </summary>
		private void StartUpgradeSplicer()
		{
			// StartTransfer returns true when the connection cannot be claimed; the flow then
			// returns to idle without a message.
			if (FsmUSBComm.StartTransfer())
			{
				RenewStatus(EnUpgradeState.STATE_IDLE);
				return;
			}
			// Once the transfer is claimed, every exit releases it with EndTransfer, as on this
			// disconnect path and after DoUpgrade.
			if (RenewStatus(EnUpgradeState.STATE_WRITING_ROM))
			{
				FsmUSBComm.EndTransfer();
				return;
			}
			// DoUpgrade runs synchronously on the UI thread and reports through StartProgress,
			// ReportProgress and EndProgress, whose DoEvents calls keep the window painting; its
			// true result means failure.
			bool failed = pcug_.DoUpgrade();
			FsmUSBComm.EndTransfer();
			if (failed)
			{
				FsmText.ShowErrorMessage(FsmText.ERROR_FAILED_UPGRADING_FIRMWARE, FsmText.MESSAGE_TITLE);
				EndProgress();
				RenewStatus(EnUpgradeState.STATE_IDLE);
				return;
			}

			// ファームウェアバージョンに変化があったので、ユーザーを混乱させない為
			// に、処理の正常終了をここで通知する。
			if (RenewStatus(EnUpgradeState.STATE_WAIT_USER_INPUT))
				return;
			FsmText.ShowInformationMessage(FsmText.MESSAGE_UPDATE_SUCCEED_AND_RESTART, FsmText.MESSAGE_TITLE);

			// システム再起動後のファームウェアバージョン再確認
			if (RenewStatus(EnUpgradeState.STATE_CHECKING))
				return;
			// An attach or detach arriving during the restart request is flagged under
			// STATE_CHECKING; the final RenewStatus then consumes that flag and still ends in
			// idle.
			pcug_.RequestRestart();
			RenewStatus(EnUpgradeState.STATE_IDLE);
		}
		#endregion

		#region shortcut

		const string STARTUP_REGISTRY_PATH = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\User Shell Folders";
		const string SHORTCUT_NAME = @"\DataConnectionFor12Series.lnk";
		const string SELNODOR_FILE_EXTENTION = @".selnodor";
		const string SELNODOR_FILE_FILTER = @"selnodor Files (*.selnodor;*.SELNODOR)|*.selnodor;*.SELNODOR";
		const string FJM_FILE_EXTENTION = @".fjm";
		const string FJM_FILE_FILTER = @"fjm Files (*.fjm;*.FJM)|*.fjm;*.FJM";
		const string EXEC_CREATE_SHORTCUT = "CreateShortcut.exe";
		const string EXEC_AUTO_UPDATE = "AutoUpdate.exe";
		const string OPTION_RUNAS = @"RunAs";

		/// <summary>
		/// DataConnection.exeのショートカットを作成もしくは削除します。
		/// </summary>
		/// <param name="isCreateShortcut">作成ならば、trueを指定してください。削除ならばfalseを指定してください。</param>
		/// <returns>失敗した場合は、true</returns>
		private bool CreateOrDeleteShortcut(bool isCreateShortcut)
		{
			// スタートアップパスのレジストリから登録の有無を調べる
			RegistryKey key = Registry.LocalMachine.OpenSubKey(STARTUP_REGISTRY_PATH, false);
			// The machine-wide Common Startup folder is read from the registry, with the key
			// opened read-only.
			string strStartUpPath = key.GetValue("Common Startup", null).ToString();

			if (key != null)
				key.Close();

			// スタートアップにショートカットが退避
			if (File.Exists(strStartUpPath + SHORTCUT_NAME) == isCreateShortcut)
				return false;

			// ショートカット作成プロセスを起動
			Process proc = new Process();
			// Reached only when the shortcut's presence differs from the request; the helper gets
			// four quoted arguments: the startup folder, SHORTCUT_NAME (which already begins with
			// a backslash), this executable's full path, and "true" to create or "false" to
			// delete.
			proc.StartInfo.FileName = Path.GetDirectoryName(Application.ExecutablePath) + @"\" + EXEC_CREATE_SHORTCUT;
			proc.StartInfo.Arguments = "\"" + strStartUpPath + "\" \"" + SHORTCUT_NAME + "\" \"" + Application.ExecutablePath + "\" \"" + (isCreateShortcut ? "true" : "false") + "\"";
			
			if(isWindows6_x)
				proc.StartInfo.Verb = OPTION_RUNAS;	// Vista以上管理者権限要求

			// エラーは発生しない。もし発生したら、バグ。
			try
			{
				// WaitForExit blocks the UI thread until the helper ends; a failed start, such as
				// a declined elevation prompt, returns true.
				proc.Start();
				proc.WaitForExit();
			}
			catch
			{
				return true;
			}
			return false;
		}

		#endregion

		#region form text

		/// <summary>
		/// フォームの文字列を設定します。
		/// </summary>
		private void ConfigureFormText()
		{
			lblUpgradeOverInternet.Text = FsmText.LABEL_UPGRADE_OVER_INTERNET;
			lblUpdateFromFile.Text = FsmText.LABEL_UPGRADE_FROM_FILE;
			lblNoticeUpgrade.Text = FsmText.LABEL_NOTICE_UPGRADE;

			lblFirmwareInformation.Text = FsmText.LABEL_FIRMWARE_INFORMAITON;
			lblFirmwareVersion.Text = FsmText.LABEL_LATEST_VERSION;
			lblFirmwareDate.Text = FsmText.LABEL_DATE;
			lblFirmwareSize.Text = FsmText.LABEL_SIZE;
			cbxStartupCheck.Text = FsmText.LABEL_CHECK_VERSION_AT_LOGON;
			btnDownloadAndUpgrade.Text = FsmText.BUTTON_DOWNLOAD_AND_UPGRADE;
			btnUpgradeFromFile.Text = FsmText.BUTTON_UPGRADE_FROM_FILE;
			btnCheckUpdate.Text = FsmText.BUTTON_CHECK_UPDATE;

			lblUpgradeOverInternet.Font = FsmText.FONT_LABEL_LARGE;
			lblUpdateFromFile.Font = FsmText.FONT_LABEL_LARGE;
			lblNoticeUpgrade.Font = FsmText.FONT_LABEL_UPGRADE;

			lblFirmwareInformation.Font = FsmText.FONT_LABEL_MIDDLE;
			lblFirmwareVersion.Font = FsmText.FONT_LABEL_INFORMATION;
			lblFirmwareDate.Font = FsmText.FONT_LABEL_INFORMATION;
			lblFirmwareSize.Font = FsmText.FONT_LABEL_INFORMATION;
			cbxStartupCheck.Font = FsmText.FONT_LABEL_UPGRADE;

			btnDownloadAndUpgrade.Font = FsmText.FONT_BUTTON_UPGRADE;
			btnUpgradeFromFile.Font = FsmText.FONT_BUTTON_UPGRADE;
			btnCheckUpdate.Font = FsmText.FONT_BUTTON_DEFAULT;

			// In Japanese the heading label moves down 5 pixels after its font has been replaced.
			if(FsmText.isJapanese)
			{
				lblFirmwareInformation.Top += 5;
			}
		}
		#endregion
	}
}
