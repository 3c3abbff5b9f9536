/*
 * Holds update settings in the autoupdate section of the same INI file IniFile uses, through the
 * same private-profile read and write calls. Each public field is a struct carrying a key name and
 * an empty default; reading its value reads the file and assigning writes it, with no caching.
 * Unlike IniFile, an assigned null is passed through to the Win32 write, which removes that key,
 * and DeleteAll uses this to clear every key the class defines. Create writes a null key and value
 * only when the file does not exist yet.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.IO;
using System.Windows.Forms;

namespace DATACONNECTION
{
    static class IniFileForUpdate
    {
        /// <summary>
        /// Public, unlike IniFile's private copy, so other code can reach the path and section name
        /// directly.
        /// </summary>
        public const string FILE_NAME = "C:\\Elnozo\\12Series\\DataConnection\\fsmdc.ini";
        /// <summary>
        /// Section name that differs from IniFile's "fsmdc", so both classes share one file without
        /// sharing keys.
        /// </summary>
        public const string IDENTIFIER = "autoupdate";

        private const string WIN32_API_DLL = "kernel32.dll";

        [DllImport(WIN32_API_DLL, EntryPoint = "GetPrivateProfileStringA")] // 指定インデックスセクションから、文字列を取得
        private static extern int GetPrivateProfileString(
            string lpAppName,           // index name
            string lpKeyName,           // key name
            string lpDefault,           // read default string
            StringBuilder lpReturnedString, // read buffer
            int nSize,                  // size of buffer
            string lpFileName);         // ini file name full path

        [DllImport(WIN32_API_DLL, EntryPoint = "WritePrivateProfileStringA")] // 指定インデックスセクションに、文字列を書き込み
        private static extern int WritePrivateProfileString(
            string lpAppName,            // index name
            string lpKeyName,            // key name
            string lpString,             // write string
            string lpFileName);          // ini file name full path

        public static void Create()
        {
            if (!System.IO.File.Exists(FILE_NAME))
            {
                SetParameter(null, null);
            }
        }

        /// <summary>
        /// ini file から、文字列を読み込み
        /// </summary>
        private static string GetParameter(string keyName, string defaults)
        {
            // The buffer holds 1024 characters, and longer values are cut off. A zero return also
            // comes from an empty value, so with every field here defaulting to "", a missing key
            // reads as "" without a message.
            System.Text.StringBuilder result = new System.Text.StringBuilder(1024);
            if (0 == GetPrivateProfileString(IDENTIFIER, keyName, defaults, result, result.Capacity, FILE_NAME))
            {
                // Never fires for the fields of this class, because all of their defaults are
                // empty.
                if (defaults != "") MessageBox.Show("Error : GetPrivateProfileString");
            }
            // Trailing whitespace is removed before the value reaches any caller.
            return result.ToString().TrimEnd();
        }

        /// <summary>
        /// ini file へ、文字列を書き込み
        /// </summary>
        private static void SetParameter(string keyName, string param)
        {
            // Per WritePrivateProfileString's own rules, a null param deletes keyName, and a null
            // keyName deletes the whole autoupdate section.
            if (0 == WritePrivateProfileString(IDENTIFIER, keyName, param, FILE_NAME))
            {
                MessageBox.Show("Error : WritePrivateProfileString");
            }
        }

        /// <summary>
        /// Same shape as IniFile.StStringParameter, except that the setter has no null guard.
        /// </summary>
        public struct StStringParameter
        {
            private string keyName_;
            private string defaultValue_;

            public string value
            {
                get { return GetParameter(keyName_, defaultValue_); }
                // A null passes through unchanged and deletes the key; DeleteAll depends on this.
                set { SetParameter(keyName_, value); }
            }

            public StStringParameter(string keyName, string defaultValue)
            {
                keyName_ = keyName;
                defaultValue_ = defaultValue;
            }
        }

        public struct StBoolParameter
        {
            private string keyName_;
            private bool defaultValue_;

            private string boolToString(bool value)
            {
                if (value == false)
                {
                    return "False";
                }
                else
                {
                    return "True";
                }
            }

            public bool value
            {
                // Only an exact "True", after trimming, reads as true; a missing key falls back to
                // the text of the default.
                get { return GetParameter(keyName_, boolToString(defaultValue_)).Equals(boolToString(true)); }
                set { SetParameter(keyName_, boolToString(value)); }
            }

            public StBoolParameter(string keyName, bool defaultValue)
            {
                keyName_ = keyName;
                defaultValue_ = defaultValue;
            }
        }

        /// <summary>
        /// Every default is "", so an absent key and a key set to an empty string read alike.
        /// </summary>
        public static StStringParameter updateState = new StStringParameter("State", "");
        public static StStringParameter newVersion = new StStringParameter("Version", "");
        public static StStringParameter urlUpdateServer = new StStringParameter("Server", "");
        public static StStringParameter remoteDirectory = new StStringParameter("DirRemote", "");
        public static StStringParameter locationUpdateInformation = new StStringParameter("UpdateInfo", "");
        public static StStringParameter downloadInformationSelnodorFile = new StStringParameter("DownInfo", "");
        public static StStringParameter locationDownloader = new StStringParameter("Downloader", "");
        public static StStringParameter idPcSoftware = new StStringParameter("UtilCode", "");
        public static StStringParameter executableName = new StStringParameter("ExecName", "");
        public static StStringParameter tmpDirectory = new StStringParameter("DirTemp", "");
        public static StStringParameter directoryElnozo = new StStringParameter("DirSelnodor", "");
        public static StStringParameter directoryProgramFiles = new StStringParameter("DirProg", "");

        /// <summary>
        /// Deletes all twelve keys one at a time with null writes, and each failed delete shows its
        /// own message box.
        /// </summary>
        public static void DeleteAll()
        {
            updateState.value = null;
            newVersion.value = null;
            urlUpdateServer.value = null;
            remoteDirectory.value = null;

            locationUpdateInformation.value = null;
            downloadInformationSelnodorFile.value = null;
            locationDownloader.value = null;

            idPcSoftware.value = null;
            executableName.value = null;

            tmpDirectory.value = null;
            directoryElnozo.value = null;
            directoryProgramFiles.value = null;
        }
    }
}
