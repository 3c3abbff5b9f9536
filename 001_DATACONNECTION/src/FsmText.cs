/*
 * Supplies the user-visible strings and fonts for the Windows Forms UI in English or Japanese,
 * plus thin wrappers around MessageBox.Show that build dialogs from those strings. One static
 * flag, isJapanese_, picks the language: it is set from the current culture when the type is first
 * used, and OverrideLanguageConfiguration can replace it later. Each property and text method
 * reads the flag when it is called, so a language switch affects only text fetched afterwards, not
 * text already assigned to controls. The font properties build a new Font on each access and leave
 * disposal to the caller. Several properties just return another property, so paired controls
 * always share one wording.
 */
using System.Globalization;
using System.Windows.Forms;
using System.Drawing;

namespace DATACONNECTION
{
    /// <summary>
    /// 表示文字の管理を行うクラス
    /// </summary>
    public static class FsmText
    {
        //  参照フォント
        private const string JPN_FONT_NAME = "MS PGothic";
        /// <summary>
        /// The English branch of each language-dependent font property uses ENG_FONT_NAME and the
        /// Japanese branch uses JPN_FONT_NAME. If the named face is not installed, System.Drawing
        /// substitutes a default family instead of throwing.
        /// </summary>
        private const string ENG_FONT_NAME = "Arial";

        //  アプリケーション共通
        public const string APPLICATION_BASE_NAME = "Data Connection";

        /// <summary>
        /// Full name used by APPLICATION_NAME_WITH_VERSION and quoted in the English text of
        /// MESSAGE_UPDATE_ITSSELF. Like the base name, it stays the same in both languages.
        /// </summary>
        public const string APPLICATION_NAME = "Data Connection For 12 Series";

        /// <summary>
        /// The running platform's line separator, a carriage return plus line feed on Windows, used
        /// to split multi-line messages. Two in a row leave one blank line between paragraphs in a
        /// message box.
        /// </summary>
        private static string NEW_LINE
        {
            get { return System.Environment.NewLine; }
        }
        /// <summary>
        /// Static field initializers run once, when the class is initialized, so the culture is
        /// sampled only at that moment. A later change to CurrentCulture is not seen unless
        /// OverrideLanguageConfiguration is called again with an unrecognized value, which
        /// recomputes the default.
        /// </summary>
        private static bool isJapanese_ = isJapanese_default;

        /// <summary>
        /// Read-only outside the class, and OverrideLanguageConfiguration is its only writer. Every
        /// language-dependent member below branches on this value each time it is read.
        /// </summary>
        public static bool isJapanese
        {
            get { return isJapanese_; }
        }

        private static bool isJapanese_default
        {
            // True only when the culture's English name equals this exact string. Equals here is
            // ordinal and case-sensitive, so every other culture, including other Japanese culture
            // names, selects English. It reads CurrentCulture on whichever thread evaluates it.
            get { return System.Globalization.CultureInfo.CurrentCulture.EnglishName.Equals("Japanese (Japan)"); }
        }

        /// <summary>
        /// Sets the language by name, matched without regard to case because of ToUpper: "english"
        /// or "English" forces English, "japanese" forces Japanese, and any other text, such as ""
        /// or "auto", falls back to the culture test. A null argument throws NullReferenceException
        /// at ToUpper, before the flag changes. Call it before forms are built, because controls
        /// keep whatever text they received earlier.
        /// </summary>
        public static void OverrideLanguageConfiguration(string language)
        {
            switch (language.ToUpper())
            {
                case "JAPANESE":
                    isJapanese_ = true;
                    break;
                case "ENGLISH":
                    isJapanese_ = false;
                    break;
                default:
                    // The default is re-evaluated here rather than reused from startup, so the
                    // fallback reflects the culture current at this call.
                    isJapanese_ = isJapanese_default;
                    break;
            }
        }

		/// <summary>
		/// Shows the overwrite prompt with the file name in its own paragraph. For "a.dat" the body
		/// is the MESSAGE_OVERWRITE_FILE sentence, a blank line, then a.dat, under the
		/// TITLE_OVERWRITE caption. The buttons are OK and Cancel, so the caller must compare the
		/// result with DialogResult.OK; closing the box with its close button or Escape yields
		/// Cancel.
		/// </summary>
		public static DialogResult ShowOverwriteDialog(string fileName)
        {
			return MessageBox.Show(
				MESSAGE_OVERWRITE_FILE + NEW_LINE + NEW_LINE + fileName, 
				TITLE_OVERWRITE, 
				MessageBoxButtons.OKCancel, 
				MessageBoxIcon.Exclamation);
        }

        /// <summary>
        /// Informational box with a single OK button and the Asterisk icon. When the title is
        /// omitted, the constant base name is used in both languages.
        /// </summary>
        public static DialogResult ShowInformationMessage(string message, string title = APPLICATION_BASE_NAME)
        {
            return MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        /// <summary>
        /// Collapses the OK/Cancel result into a bool: true only for OK, and false for Cancel,
        /// which includes closing the box or pressing Escape. It uses the same Asterisk icon as
        /// ShowInformationMessage, not a question icon.
        /// </summary>
        public static bool ShowQuestionMessage(string message, string title = APPLICATION_BASE_NAME)
        {
            return (MessageBox.Show(message, title, MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk)
                .Equals(DialogResult.OK));
        }

        /// <summary>
        /// Same layout as ShowInformationMessage but with the Hand (stop) icon, so errors look
        /// different from notices. The DialogResult is returned unchanged.
        /// </summary>
        public static DialogResult ShowErrorMessage(string message, string title = APPLICATION_BASE_NAME)
        {
            return MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Hand);
        }

        /// <summary>
        /// Builds one line describing the connected splicer. It adds a labelled part for each
        /// non-empty argument and wraps the result in dash markers, with labels in the current
        /// language.
        /// </summary>
        public static string FormatSplicerInforomation(string modelName, string version, string serialNo)
        {
            // The opening marker goes in first so the empty-case check below can compare against
            // the exact two-marker string.
            string answer = "---";

            // Only an exact empty string skips a field. Each included field adds three spaces, a
            // language-specific label and the value, in the fixed order model, version, serial.
            if (modelName != "")
                answer += ((isJapanese) ? ("   モデル： ") : ("   Model: ")) + modelName;

            if (version != "")
                answer += ((isJapanese) ? ("   バージョン： ") : ("   Version: ")) + version;

            if (serialNo != "")
                answer += ((isJapanese) ? ("   シリアルNo.： ") : ("   Serial No.: ")) + serialNo;

            answer += "   ---";

            // This matches only when no field was added: with all three arguments empty the text
            // is just the two markers joined by three spaces, and "" is returned instead. English
            // example: model "M1", version "", serial "42" gives "---   Model: M1   Serial No.: 42
            // ---".
            if (answer == "---   ---")
                return "";
            else
                return answer;
        }

        /// <summary>
        /// Exposes APPLICATION_BASE_NAME as a property, so it likewise does not change with the
        /// language.
        /// </summary>
        public static string MESSAGE_TITLE
        {
            get { return APPLICATION_BASE_NAME; }
        }

        public static string APPLICATION_NAME_WITH_VERSION
        {
            get
            {
                return APPLICATION_NAME + "   [ Version " + Application.ProductVersion + " ]";
            }
        }

        //  タブキャプション
        public static Font FONT_TAB_CAPTION
        {
            // Each get creates a new Font, which wraps an unmanaged GDI+ object, so two reads
            // return different instances. The caller owns each one and should dispose it or keep a
            // single instance.
            get
            {
                if (!isJapanese)
                    return new Font(ENG_FONT_NAME, 13, FontStyle.Regular, GraphicsUnit.Point);
                else
                    return new Font(JPN_FONT_NAME, 12, FontStyle.Bold, GraphicsUnit.Point);
            }
        }
        /// <summary>
        /// The caption and text properties from here on share one pattern: English when isJapanese
        /// is false, Japanese otherwise. A new string needs both branches to stay bilingual, and
        /// each read reflects the current flag.
        /// </summary>
        public static string TAB_CAPTION_LIVE_VIDEO
        {
           get
            {
                if (!isJapanese)
                    return "Live Video";
                else
                  return "モニタ";
            }
        }
        public static string TAB_CAPTION_SECRET_CONFIGURATION
        {
            get
            {
                if (!isJapanese)
                    return "Configuration";
                else
                    return "コンフィグ";
            }
        }
        public static string TAB_CAPTION_MEMORY
        {
            get
            {
                if (!isJapanese)
                    return "Memory";
                else
                    return "メモリ";
            }
        }
        public static string TAB_CAPTION_SPLICE_RESULT
        {
            get
            {
                if (!isJapanese)
                    return "Splice Result";
                else
                    return "接続結果";
            }
        }
        public static string TAB_CAPTION_CAMERA_IMAGE
        {
            get
            {
                if (!isJapanese)
                    return "Camera Image";
                else
                    return "画像";
            }
        }
        public static string TAB_CAPTION_SETTING
        {
            get
            {
                if (!isJapanese)
                    return "Settings";
                else
                    return "設定";
            }
        }
        public static string TAB_CAPTION_SPLICE_MODE
        {
            get
            {
                if (!isJapanese)
                    return "Splice Mode Settings";
                else
                    return "接続モード";
            }
        }
        public static string TAB_CAPTION_HEAT_MODE
        {
            get
            {
                if (!isJapanese)
                    return "Heater Mode Settings";
                else
                    return "加熱モード";
            }
        }
        public static string TAB_CAPTION_UTILITY
        {
            get
            {
                if (!isJapanese)
                    return "Other Settings";
                else
                    return "その他の設定";
            }
        }
        public static string TAB_CAPTION_CONFIG_CODE
        {
            get
            {
                if (!isJapanese)
                    return "Configuration Code";
                else
                    return "コンフィグコード";
            }
        }
        public static string TAB_CAPTION_ERROR_REPORT
        {
            get
            {
                if (!isJapanese)
                    return "Error Report";
                else
                    return "エラー報告";
            }
        }
        public static string TAB_CAPTION_UPDATE
        {
            get
            {
                if (!isJapanese)
                    return "Firmware Update";
                else
                    return "ファームウェアの更新";
            }
        }

        //  ボタン
        public static Font FONT_BUTTON_DEFAULT
        {
            // Shared by ordinary buttons. As in most font properties here, the Japanese branch is
            // one point smaller and bold.
            get
            {
                if (!isJapanese)
                    return new Font(ENG_FONT_NAME, 11, FontStyle.Regular, GraphicsUnit.Point);
                else
                    return new Font(JPN_FONT_NAME, 10, FontStyle.Bold, GraphicsUnit.Point);
            }
        }
        public static Font FONT_BUTTON_CHECK
        {
            get
            {
                // Unlike FONT_BUTTON_DEFAULT, the English branch is bold. The Japanese branch is
                // identical to FONT_BUTTON_DEFAULT's.
                if (!isJapanese)
                    return new Font(ENG_FONT_NAME, 11, FontStyle.Bold, GraphicsUnit.Point);
                else
                    return new Font(JPN_FONT_NAME, 10, FontStyle.Bold, GraphicsUnit.Point);
            }
        }
        public static Font FONT_BUTTON_SHEET_KEY
        {
            get
            {
                // The only font property that ignores the language flag: one face in both
                // languages, with Italic and Bold combined as flags.
                return new Font("Times New Roman", 10, FontStyle.Italic | FontStyle.Bold, GraphicsUnit.Point);
            }
        }

        public static string BUTTON_START_VIDEO
        {
            get
            {
                if (!isJapanese)
                    return "Start Live Video";
                else
                    return "画像表示開始";
            }
        }

        /// <summary>
        /// Its English and Japanese texts mirror BUTTON_START_VIDEO's with only the verb changed,
        /// so the two read as a pair.
        /// </summary>
        public static string BUTTON_STOP_VIDEO
        {
            get
            {
                if (!isJapanese)
                    return "Stop Live Video";
                else
                    return "画像表示終了";
            }
        }

        public static string CHECKBOX_ROTATE
        {
            get
            {
                if (!isJapanese)
                    return "Rotate";
                else
                    return "回転";
            }
        }

        public static string BUTTON_DOWNLOAD
        {
            get
            {
                // Download and upload are from the PC's point of view: the Japanese texts say
                // receive and send.
                if (!isJapanese)
                    return "Download";
                else
                    return "受信";
            }
        }

        public static string BUTTON_UPLOAD
        {
            get
            {
                if (!isJapanese)
                    return "Upload";
                else
                    return "送信";
            }
        }

        public static string BUTTON_SAVE
        {
            get
            {
                if (!isJapanese)
                    return "Save File";
                else
                    return "ファイルに保存";
            }
        }

        public static string BUTTON_OPEN
        {
            get
            {
                if (!isJapanese)
                    return "Open File";
                else
                    return "ファイルの読込";
            }
        }

        public static string BUTTON_DOWNLOAD_ALL
        {
            get
            {
                if (!isJapanese)
                    return "Download All Settings";
                else
                    return "全設定を受信";
            }
        }

        public static string BUTTON_UPLOAD_ALL
        {
            get
            {
                if (!isJapanese)
                    return "Upload All Settings";
                else
                    return "全設定を送信";
            }
        }

        public static string BUTTON_DOWNLOAD_ALL_MEMORY
        {
            get
            {
                // Plural of BUTTON_DOWNLOAD_ALL's wording, aimed at stored memories rather than
                // settings.
                if (!isJapanese)
                    return "Download All Memories";
                else
                    return "全メモリを受信";
            }
        }

        public static string BUTTON_SAVE_ALL
        {
            get
            {
                // Alias of BUTTON_SAVE, so both buttons show the same text and follow the same
                // language. Editing BUTTON_SAVE changes both.
                return BUTTON_SAVE;
            }
        }

        public static string BUTTON_OPEN_ALL
        {
            get
            {
                // Alias of BUTTON_OPEN, with the same coupling as BUTTON_SAVE_ALL.
                return BUTTON_OPEN;
            }
        }


        public static string BUTTON_EXCEL
        {
            get
            {
                if (!isJapanese)
                    return "Save As . XLS";
                else
                    return ".XLSファイルに保存";
            }
        }

        public static string BUTTON_IMAGE_DOWNLOAD
        {
            get
            {
                if (!isJapanese)
                    return "Image Load";
                else
                    return "画像の受信";
            }
        }

        public static Font FONT_BUTTON_UPGRADE
        {
            get
            {
                // The one language-dependent font where both languages use the same size, 16 pt;
                // only the style differs.
                if (!isJapanese)
                    return new Font(ENG_FONT_NAME, 16, FontStyle.Regular, GraphicsUnit.Point);
                else
                    return new Font(JPN_FONT_NAME, 16, FontStyle.Bold, GraphicsUnit.Point);
            }
        }

        public static string BUTTON_UPGRADE_FROM_FILE
        {
            get
            {
                if (!isJapanese)
                    return "Install using an update file";
                else
                    return "更新ファイルを使用してインストール";
            }
        }

        public static string BUTTON_DOWNLOAD_AND_UPGRADE
        {
            get
            {
                // Paired with BUTTON_UPGRADE_FROM_FILE: this one is the online route, the other
                // uses a local file.
                if (!isJapanese)
                    return "Download and install latest firmware";
                else
                    return "最新ファームウェアのダウンロードとインストール";
            }
        }

        public static string BUTTON_CHECK_UPDATE
        {
            get
            {
                if (!isJapanese)
                    return "Check the firmware information";
                else
                    return "ファームウェア情報を手動で確認";
            }
        }

        public static string BUTTON_CHECK_UPDATE_2
        {
            get
            {
                // Alias of BUTTON_CHECK_UPDATE, so two controls can carry the same text yet stay
                // separately named.
                return BUTTON_CHECK_UPDATE;
            }
        }

        //  ラベル
        public static Font FONT_LABEL_DEFAULT
        {
            get
            {
                // Same sizes and styles as FONT_BUTTON_DEFAULT, but a separate property, so labels
                // and buttons can be restyled independently.
                if (!isJapanese)
                    return new Font(ENG_FONT_NAME, 11, FontStyle.Regular, GraphicsUnit.Point);
                else
                    return new Font(JPN_FONT_NAME, 10, FontStyle.Bold, GraphicsUnit.Point);
            }
        }

        public static Font FONT_LABEL_INFORMATION
        {
            get
            {
                // In English it is 12 pt bold, one point above FONT_LABEL_DEFAULT and bold. In
                // Japanese it is identical to FONT_LABEL_DEFAULT.
                if (!isJapanese)
                    return new Font(ENG_FONT_NAME, 12, FontStyle.Bold, GraphicsUnit.Point);
                else
                    return new Font(JPN_FONT_NAME, 10, FontStyle.Bold, GraphicsUnit.Point);
            }
        }

        public static Font FONT_LABEL_UPGRADE
        {
            get
            {
                // Differs from FONT_LABEL_INFORMATION only in the English style, regular instead
                // of bold.
                if (!isJapanese)
                    return new Font(ENG_FONT_NAME, 12, FontStyle.Regular, GraphicsUnit.Point);
                else
                    return new Font(JPN_FONT_NAME, 10, FontStyle.Bold, GraphicsUnit.Point);
            }
        }

        public static Font FONT_LABEL_MIDDLE
        {
            get
            {
                // The Japanese size drops by two points here and by four in FONT_LABEL_LARGE,
                // larger gaps than the one-point drop of the smaller fonts.
                if (!isJapanese)
                    return new Font(ENG_FONT_NAME, 16, FontStyle.Bold, GraphicsUnit.Point);
                else
                    return new Font(JPN_FONT_NAME, 14, FontStyle.Bold, GraphicsUnit.Point);
            }
        }



        public static Font FONT_LABEL_LARGE
        {
            get
            {
                if (!isJapanese)
                    return new Font(ENG_FONT_NAME, 20, FontStyle.Bold, GraphicsUnit.Point);
                else
                    return new Font(JPN_FONT_NAME, 16, FontStyle.Bold, GraphicsUnit.Point);
            }
        }

        public static string LABEL_CONNECT
        {
            get
            {
                // The English connection-state labels are upper case, while the Japanese ones are
                // full sentences.
                if (!isJapanese)
                    return "CONNECTED";
                else
                    return "接続されています";
            }
        }

        public static string LABEL_CONNECT_UPGRADE_MODE
        {
            get
            {
                // Alias of LABEL_CONNECT, so upgrade mode shows the same connected text as normal
                // mode.
                return LABEL_CONNECT;
            }
        }

        public static string LABEL_DESCONNECT
        {
            get
            {
                if (!isJapanese)
                    return "DISCONNECTED";
                else
                    return "接続されていません";
            }
        }

        public static string LABEL_ERROR_CONNECTION
        {
            get
            {
                if (!isJapanese)
                    return "CONNECTION ERROR";
                else
                    return "通信エラー";
            }
        }

        public static string LABEL_GETTING_INFORMATION
        {
            get
            {
                // Same idea as STATUS_GETTING_INFORMATION, but shorter and in upper case in
                // English, matching the other connection labels.
                if (!isJapanese)
                    return "GETTING INFORMATION ...";
                else
                    return "情報取得中 ...";
            }
        }

        public static string LABEL_START_NUM
        {
            get
            {
                if (!isJapanese)
                    return "Start No.";
                else
                    return "開始 No.";
            }
        }

        public static string LABEL_END_NUM
        {
            get
            {
                if (!isJapanese)
                    return "End No.";
                else
                    return "終了 No.";
            }
        }

        public static string LABEL_FIRMWARE_INFORMAITON
        {
            get
            {
                if (!isJapanese)
                    return "Firmware information";
                else
                    return "ファームウェア情報";
            }
        }

        public static string LABEL_LATEST_VERSION
        {
            get
            {
                if (!isJapanese)
                    return "Version";
                else
                    return "バージョン";
            }
        }

        public static string LABEL_DATE
        {
            get
            {
                if (!isJapanese)
                    return "Updated";
                else
                    return "更新日";
            }
        }

        public static string LABEL_SIZE
        {
            get
            {
                if (!isJapanese)
                    return "Size";
                else
                    return "ファイルサイズ";
            }
        }

        public static string LABEL_RECEIVE_ERROR
        {
            get
            {
                if (!isJapanese)
                    return "Receive Error";
                else
                    return "受信エラー";
            }
        }

        public static string LABEL_UPGRADE_OVER_INTERNET
        {
            get
            {
                if (!isJapanese)
                    return "Installing the latest firmware released on the internet site";
                else
                    return "インターネット上の最新ファームウェアのインストール";
            }
        }

        public static string LABEL_UPGRADE_FROM_FILE
        {
            get
            {
                if (!isJapanese)
                    return "Installing the firmware using an update file";
                else
                    return "更新ファイルを使用してファームウェアをインストール";
            }
        }


        public static string LABEL_CHECK_VERSION_AT_LOGON
        {
            get
            {
                if (!isJapanese)
                    return "Check the firmware information automatically";
                else
                    return "ファームウェア情報の自動確認";
            }
        }

        public static string LABEL_NOTICE_UPGRADE
        {
            get
            {
                // Three sentences joined by single line breaks, with no trailing break, so each
                // sentence sits on its own line in a multi-line label.
                if (!isJapanese)
                    return "Use this function if the PC cannot access to the Internet." + NEW_LINE +
                        "The update file is necessary for this function." + NEW_LINE +
                        "Please contact distributor to get update file.";
                else
                    return "インターネットに接続できない場合は、本機能を使用してください。" + NEW_LINE +
                        "本機能を使用するには、ファームウェアの更新ファイルが必要です。" + NEW_LINE +
                        "更新ファイルをご希望の場合は、購入代理店にお問い合わせください。";
            }
        }

        public static string STATUS_RECEIVING
        {
            get
            {
                // In-progress status texts end with a space and three dots, in both languages.
                if (!isJapanese)
                    return "Receiving ...";
                else
                    return "受信中 ...";
            }
        }

        public static string STATUS_SENDING
        {
            get
            {
                if (!isJapanese)
                    return "Sending ...";
                else
                    return "送信中 ...";
            }
        }

        public static string STATUS_SAVING
        {
            get
            {
                if (!isJapanese)
                    return "Saving ...";
                else
                    return "保存中 ...";
            }
        }

        public static string STATUS_LOADING
        {
            get
            {
                if (!isJapanese)
                    return "Loading ...";
                else
                    return "読込中 ...";
            }
        }

        public static string STATUS_DOWNLOADING
        {
            get
            {
                if (!isJapanese)
                    return "Downloading ...";
                else
                    return "ダウンロード中 ...";
            }
        }

        public static string STATUS_DOWNLOADING1
        {
            get
            {
                // Alias of STATUS_DOWNLOADING. STATUS_DOWNLOADING2 is the same alias, so both show
                // identical text.
                return STATUS_DOWNLOADING;
            }
        }

        public static string STATUS_DOWNLOADING2
        {
            get
            {
                return STATUS_DOWNLOADING;
            }
        }

        public static string STATUS_CHECKING
        {
            get
            {
                if (!isJapanese)
                    return "Checking ...";
                else
                    return "確認中 ...";
            }
        }

        public static string STATUS_COMPLETE
        {
            get
            {
                // No trailing dots: this marks a finished state, unlike the in-progress texts
                // above.
                if (!isJapanese)
                    return "Completed";
                else
                    return "完了";
            }
        }

        public static string STATUS_LOADING_FILE
        {
            get
            {
                if (!isJapanese)
                    return "Loading File ...";
                else
                    return "ファイル読込中 ...";
            }
        }

        public static string STATUS_CHANGING_UPGRADE_MODE
        {
            get
            {
                if (!isJapanese)
                    return "Changing to Upgrade Mode ...";
                else
                    return "更新モード 切替中 ...";
            }
        }

        public static string STATUS_UPGRADING
        {
            get
            {
                if (!isJapanese)
                    return "Upgrading Firmware ...";
                else
                    return "ファームウェア更新中 ...";
            }
        }

        public static string STATUS_FAILED_UPGRADING
        {
            get
            {
                // Status-bar wording for a failed upgrade. ERROR_FAILED_UPGRADING_FIRMWARE is a
                // separate string with different text for the same outcome.
                if (!isJapanese)
                    return "Failed to Upgrade Firmware";
                else
                    return "ファームウェア更新に失敗しました";
            }
        }

        public static string STATUS_GETTING_INFORMATION
        {
            get
            {
                if (!isJapanese)
                    return "Getting Update Information ...";
                else
                    return "更新情報取得中 ...";
            }
        }

        public static string STATUS_CANNOT_GET_INFORMATION
        {
            get
            {
                if (!isJapanese)
                    return "Update Information Can Not Be Gotten.";
                else
                    return "更新情報の取得に失敗しました";
            }
        }

        public static string STATUS_UPGRADE_COMPLETED
        {
            get
            {
                if (!isJapanese)
                    return "Firmware Upgrade Was Completed.";
                else
                    return "ファームウェアの更新が完了しました";
            }
        }

        public static string TITLE_OPEN_FILE
        {
            get
            {
                if (!isJapanese)
                    return "Open Setting File";
                else
                    return "ファイルを開く";
            }
        }

        public static string TITLE_SAVE_FILE
        {
            get
            {
                // The Japanese title is the same text as the Japanese BUTTON_SAVE.
                if (!isJapanese)
                    return "Save Setting File";
                else
                    return "ファイルに保存";
            }
        }

        public static string TITLE_OVERWRITE
        {
            get
            {
                // Caption used by ShowOverwriteDialog.
                if (!isJapanese)
                    return "Overwrite";
                else
                    return "上書き保存";
            }
        }

        public static string MESSAGE_DIFFERENT_MODEL
        {
            get
            {
                // Two NEW_LINE values leave a blank line between the statement and the question.
                // The question expects a confirm-or-cancel answer, which fits ShowQuestionMessage.
                if (!isJapanese)
                    return "Different model of splicer was connected." + NEW_LINE + NEW_LINE +
                        "Do you save the opend data?";
                else
                    return "異なる機種の融着機が接続されました。" + NEW_LINE + NEW_LINE +
                        "開いているデータを保存しますか？";
            }
        }

        public static string MESSAGE_OVERWRITE_FILE
        {
            get
            {
                // Body used by ShowOverwriteDialog, which appends a blank line and the file name
                // after it.
                if (!isJapanese)
                    return "File already exists. Overwrite?";
                else
                    return "ファイルが既に存在します。上書きしますか？";
            }
        }

        public static string MESSAGE_RESET_ALL_PARAMETER
        {
            get
            {
                if (!isJapanese)
                    return "All parameters in this mode will be reset to original factory values." + NEW_LINE + NEW_LINE +
                        "Is it OK?";
                else
                    return "全ての設定データは工場出荷値に変更されます." + NEW_LINE + NEW_LINE +
                        "よろしいですか？";
            }
        }

        public static string MESSAGE_OVERWRITE_SPLICER_SETTINGS
        {
            get
            {
                if (!isJapanese)
                    return "Overwrite settings of the splicer?";
                else
                    return "融着接続機の設定を上書きしますか？";
            }
        }

        public static string MESSAGE_NEW_PC_APPLICATION_FOUND
        {
            get
            {
                // The backslash-escaped quotes put the application's base name in double quotes in
                // both languages.
                if (!isJapanese)
                    return "Newer version of \"Data Connection\" is found.";
                else
                    return "\"Data Connection\"の新しいバージョンが見つかりました.";
            }
        }
        public static string MESSAGE_FIRMWARE_UP_TO_DATE
        {
            get
            {
                if (!isJapanese)
                    return "The firmware of the splicer is up to date.";
                else
                    return "ファームウェアは最新です.";
            }
        }
        public static string MESSAGE_NEW_FIRMWARE_FOUND
        {
            get
            {
                if (!isJapanese)
                    return "New version of firmware for splicers is available now.";
                else
                    return "融着接続機のファームウェアの新しい更新があります.";
            }
        }
        public static string MESSAGE_NEW_FIRMWARE_FOUND_AND_ASK
        {
            get
            {
                // Extends MESSAGE_NEW_FIRMWARE_FOUND with a blank line and an install question.
                // The first sentence is repeated as a literal rather than read from that property,
                // so an edit must be made in both places.
                if (!isJapanese)
                    return "New version of firmware for splicers is available now."
                    + NEW_LINE + NEW_LINE
                    + "Do you install the new firmware?";
                else
                    return "融着接続機のファームウェアの新しい更新があります."
                    + NEW_LINE + NEW_LINE
                    + "新しいファームウェアをインストールしますか.";
            }
        }

        public static string MESSAGE_START_UPGRADE
        {
            get
            {
                if (!isJapanese)
                    return "The firmware upgrade will start.";
                else
                    return "ファームウェアの更新を開始します.";
            }
        }
        public static string MESSAGE_BEFORE_FIRMWARE_UPGRADE
        {
            get
            {
                // The English text opens with the same sentence as MESSAGE_START_UPGRADE, written
                // again as a literal, then a blank line and the cable warning. The Japanese first
                // sentence is worded slightly differently from MESSAGE_START_UPGRADE's.
                if (!isJapanese)
                    return "The firmware upgrade will start."
                    + NEW_LINE + NEW_LINE
                    + "Do not disconnect the USB cable during upgrading.";
                else
                    return "ファームウェア更新を開始します."
                    + NEW_LINE + NEW_LINE
                    + "更新中はUSBケーブルを抜かないでください.";
            }
        }
        public static string MESSAGE_UPGRADING
        {
            get
            {
                // Two paragraphs: a status sentence, then an instruction to wait for completion
                // before closing the program.
                if (!isJapanese)
                    return "The upgrade is in execution." 
                        + NEW_LINE + NEW_LINE
                        + "Close Data Connection after the upgrade is completed.";
                else
                    return "ファームウェア更新中です." 
                        + NEW_LINE + NEW_LINE
                        + "更新が完了してからData Connectionを終了してください.";
            }
        }
        public static string MESSAGE_UPDATE_SUCCEED
        {
            get
            {
                if (!isJapanese)
                    return "Firmware update is Completed.";
                else
                    return "ファームウェアの更新が完了しました.";
            }
        }

        /// <summary>
        /// Parameters arrive as (new, current), but the text lists the current version first. For
        /// newVersion "2.0" and currentVersion "1.5" the English text shows present 1.5, then new
        /// 2.0, then the closing sentence. No comparison happens here; the closing sentence is
        /// fixed whatever the versions are, so the caller must decide beforehand that this message
        /// applies.
        /// </summary>
        public static string MESSAGE_COMPARE_VERSION(string newVersion, string currentVersion)
        {
            if (!isJapanese)
                return "The version of the present firmware : " + currentVersion
                    + NEW_LINE + NEW_LINE
                    + "The version of the new firmware : " + newVersion
                    + NEW_LINE + NEW_LINE
                    + "The firmware has already been updated with the latest version.";

            else
                return "現在のファームウェアのバージョン : " + currentVersion
                    + NEW_LINE + NEW_LINE
                    + "最新のファームウェアのバージョン : " + newVersion
                    + NEW_LINE + NEW_LINE
                    + "ファームウェアはすでに最新です.";
        }

        public static string MESSAGE_COMPARE_VERSION_AND_ASK(string newVersion, string currentVersion)
        {
            // Same first two paragraphs as MESSAGE_COMPARE_VERSION, with arguments in the same
            // (new, current) order. Three line breaks before the question leave two blank lines
            // above it.
            if (!isJapanese)
                return "The version of the present firmware : " + currentVersion
                    + NEW_LINE + NEW_LINE
                    + "The version of the new firmware : " + newVersion
                    + NEW_LINE + NEW_LINE
                    + "The firmware has already been updated with the latest version."
                    + NEW_LINE + NEW_LINE
                    + NEW_LINE
                    + "Do you install the firmware anyway?";

            else
                return "現在のファームウェアのバージョン : " + currentVersion
                    + NEW_LINE + NEW_LINE
                    + "最新のファームウェアのバージョン : " + newVersion
                    + NEW_LINE + NEW_LINE
                    + "既に最新のファームウェアがインストールされています."
                    + NEW_LINE + NEW_LINE
                    + NEW_LINE
                    + "続行しますか?";
        }

        public static string MESSAGE_WARN_OLD_FIRMWARE
        {
            get
            {
                // Three paragraphs separated by blank lines, ending in a question, so it belongs
                // in a confirm-or-cancel box.
                if (!isJapanese)
                    return "The old version of firmware may cause."
                        + NEW_LINE + NEW_LINE
                    +  "some troubles to the splicer."
                        + NEW_LINE + NEW_LINE
                    +  "Do you install the firmware anyway?";
                else
                    return "古いバージョンのファームウェアをインストールすると、" 
                        + NEW_LINE + NEW_LINE
                    +  "融着接続機の動作に問題が発生する可能性があります."
                        + NEW_LINE + NEW_LINE
                    +  "続行しますか?";
            }
        }

        public static string MESSAGE_UPDATE_SUCCEED_AND_RESTART
        {
            get
            {
                // Repeats the MESSAGE_UPDATE_SUCCEED text as a literal in both languages, then
                // adds a blank line and the restart notice.
                if (!isJapanese)
                    return "Firmware update is Completed."
                        + NEW_LINE + NEW_LINE
                        + "Splicer will restart.";
                else
                    return "ファームウェアの更新が完了しました."
                        + NEW_LINE + NEW_LINE
                        + "融着接続機を再起動します.";
            }
        }

        public static string MESSAGE_UPDATE_CANCELED
        {
            get
            {
                // Refers to the PC program, not the firmware.
                if (!isJapanese)
                    return "\"Data Connection\" was not Updated.";
                else
                    return "\"Data Connection\"は更新されていません.";
            }
        }

        public static string MESSAGE_NEWER_FIRMWARE_APPLIED
        {
            get
            {
                // Paired with MESSAGE_WARN_OLD_FIRMWARE. Both end in a continue question for a
                // confirm-or-cancel box.
                if (!isJapanese)
                    return "Newer firmware is applied to splicer."
                        + NEW_LINE + NEW_LINE
                        + "Continue ?";
                else
                    return "融着接続機にはより新しいファームウェアが適用されています."
                        + NEW_LINE + NEW_LINE
                        + "続行しますか.";
            }
        }

        public static string MESSAGE_UPDATE_ITSSELF
        {
            get
            {
                // Only the English branch quotes APPLICATION_NAME. The Japanese branch refers to
                // the program without naming it.
                if (!isJapanese)
                    return "\"" + FsmText.APPLICATION_NAME + "\" will update itself."
                        + NEW_LINE + NEW_LINE
                        + "The firmware of the splicer will not be upgraded at this time,";
                else
                    return "本ソフトウェアの更新を行います。"
                        + NEW_LINE + NEW_LINE
                        + "融着接続機のファームウェアはインストールされません。";
            }
        }

        public static string MESSAGE_SUCCESS
        {
            get
            {
                // Single lower-case words in English, unlike the capitalized status texts.
                if (!isJapanese)
                    return "success";
                else
                    return "成功";
            }
        }

        public static string MESSAGE_FAILURE
        {
            get
            {
                if (!isJapanese)
                    return "failure";
                else
                    return "失敗";
            }
        }

        public static string MESSAGE_MEMORY_NONE
        {
            get
            {
                if (!isJapanese)
                    return "No data in memory.";
                else
                    return "データがありません.";
            }
        }

        public static string LABEL_MEMORY_NO
        {
            get
            {
                // Pairs with LABEL_START_NUM and LABEL_END_NUM, which also number memory entries.
                if (!isJapanese)
                    return "Memory No.";
                else
                    return "メモリ番号";
            }
        }

        /// <summary>
        /// Tests isJapanese directly, so the branch order is the reverse of the properties. The
        /// file name is wrapped in double quotes, so "a.txt" gives Can not open "a.txt". in
        /// English; the Japanese text ends with a trailing space.
        /// </summary>
        public static string ERROR_FILE_CANNOT_OPEN(string filename)
        {
            if (isJapanese)
                return "\"" + filename + "\" を読み込めません。 ";
            else
                return "Can not open \"" + filename + "\".";
        }

        public static string ERROR_SPLICER_NOT_CONNECTED
        {
            get
            {
                if (!isJapanese)
                    return "The splicer is not connected.";
                else
                    return "融着接続機が接続されていません.";
            }
        }

        public static string ERROR_SPLICER_NOT_READY
        {
            get
            {
                // Two lines. The Japanese second line asks the user to put the splicer screen into
                // its ready state, whereas the English one only says it may not be ready.
                if (!isJapanese)
                    return "Communication Error" + NEW_LINE +
                        "Splicer may not be in ready state.";
                else
                    return "通信エラー" + NEW_LINE +
                        "融着接続機の画面を\"準備OK\"にしてください.";
            }
        }

        public static string ERROR_CONNECTION_BUSY
        {
            get
            {
                // The English text tells the user to wait, while the Japanese text only states
                // that transfer is in progress.
                if (!isJapanese)
                    return "Wait while transferring data.";
                else
                    return "データ通信中です.";
            }
        }

        public static string ERROR_DIFFERENT_MODEL
        {
            get
            {
                // Short error form. MESSAGE_DIFFERENT_MODEL is the longer prompt for the same
                // situation and asks whether to save.
                if (!isJapanese)
                    return "Splicer Model Error.";
                else
                    return "機種が異なります.";
            }
        }

        public static string ERROR_FILE_NOT_PROPER
        {
            get
            {
                if (!isJapanese)
                    return "Select proper file.";
                else
                    return "適切なファイルを選択してください.";
            }
        }

        public static string ERROR_NOT_NUMERIC
        {
            get
            {
                if (!isJapanese)
                    return "Input numeric data.";
                else
                    return "数値を入力してください.";
            }
        }

        public static string ERROR_INDEX_RANGE_ERROR
        {
            get
            {
                if (!isJapanese)
                    return "Index Range Error.";
                else
                    return "数値が範囲外です.";
            }
        }

        /// <summary>
        /// int.ToString() gives plain digits with no grouping, so 20 gives "Input Within 20
        /// characters.". The Japanese text puts the number first.
        /// </summary>
        public static string ERROR_STRING_LENGTH(int length)
        {
            if (!isJapanese)
                return "Input Within " + length.ToString() + " characters.";
            else
                return length.ToString() + "文字以内で入力してください.";
        }

        public static string ERROR_NO_DATA
        {
            get
            {
                // The Japanese text is identical to MESSAGE_MEMORY_NONE's, so the two read the
                // same in Japanese.
                if (!isJapanese)
                    return "Not input data.";
                else
                    return "データがありません.";
            }
        }

        public static string ERROR_NETWORK_CONNECTION
        {
            get
            {
                // This and the following errors cover the online update path: reaching the site,
                // reading update information, downloading and extracting.
                if (!isJapanese)
                    return "Cannot connect to the Internet site.";
                else
                    return "インターネットに接続できません.";
            }
        }

        public static string ERROR_GETTING_INFORMATION
        {
            get
            {
                if (!isJapanese)
                    return "Cannot get the update information.";
                else
                    return "更新情報を取得できません.";
            }
        }

        public static string ERROR_FILE_DOWNLOAD
        {
            get
            {
                if (!isJapanese)
                    return "Error occurred during download.";
                else
                    return "ダウンロード中にエラーが発生しました.";
            }
        }

        public static string ERROR_FILE_EXTRACT
        {
            get
            {
                if (!isJapanese)
                    return "An Error occuerrd while extracting the downloaded file.";
                else
                    return "ダウンロードファイルの展開中にエラーが発生しました.";
            }
        }

        public static string ERROR_VERSION_MISMATCH
        {
            get
            {
                if (!isJapanese)
                    return "Version mismatch of firmware was found.";
                else
                    return "ファームウェアのバージョンが一致しません.";
            }
        }

        public static string ERROR_FAILED_GETTING_FIRMWARE
        {
            get
            {
                if (!isJapanese)
                    return "Getting firmware was failed.";
                else
                    return "ファームウェアの取得に失敗しました.";
            }
        }

        public static string ERROR_REQUEST_UPGRADE_MODE
        {
            get
            {
                if (!isJapanese)
                    return "Changing upgrade mode was failed.";
                else
                    return "更新モードへの移行に失敗しました.";
            }
        }

        public static string ERROR_FAILED_UPGRADING_FIRMWARE
        {
            get
            {
                if (!isJapanese)
                    return "Upgrading firmware was failed.";
                else
                    return "ファームウェアの更新に失敗しました.";
            }
        }

        public static string ERROR_USB_CONNECTION
        {
            get
            {
                // Used when a transfer stops because of a connection failure. The English and
                // Japanese texts both say the operation was aborted.
                if (!isJapanese)
                    return "Aborted by an connection error.";
                else
                    return "接続エラーにより中断しました.";
            }
        }

        public static string ERROR_CANNOT_INPUT
        {
            get
            {
                if (!isJapanese)
                    return "Cannot input.";
                else
                    return "入力できません.";
            }
        }



        public static string ERROR_INPUT
        {
            get
            {
                if (!isJapanese)
                    return "Input Error.";
                else
                    return "入力エラー.";
            }
        }


        public static string ERROR_FILE_OPEN
        {
            get
            {
                // Same English text as ERROR_FILE_NOT_PROPER but a different Japanese sentence, so
                // the two are not interchangeable in Japanese.
                if (!isJapanese)
                    return "Select proper file.";
                else
                    return "正しいファイルを選択してください.";
            }
        }

        public static string ERROR_READ_CONFIG
        {
            get
            {
                if (!isJapanese)
                    return "Read Error of Configuration Code.";
                else
                    return "コンフィグレーションの読み込み失敗.";
            }
        }

        public static string ERROR_SERIAL_OR_MODEL
        {
            get
            {
                // Extends ERROR_READ_CONFIG's wording with a parenthesized suffix that stays in
                // English in both branches.
                if (!isJapanese)
                    return "Read Error of Configuration Code. (Serial, Model)";
                else
                    return "コンフィグレーションの読み込み失敗. (Serial, Model)";
            }
        }

        public static string ERROR_DESCONNECT
        {
            get
            {
                // The Japanese text matches ERROR_SPLICER_NOT_CONNECTED's, while the English
                // wording differs.
                if (!isJapanese)
                    return "Splicer isn't connected.";
                else
                    return "融着接続機が接続されていません.";
            }
        }

    }
}
