/*
 * Reads and writes settings in the fsmdc section of a fixed INI file through the Win32
 * private-profile calls. Each public static field is a small struct holding only a key name and a
 * default. Reading its value goes to the file every time through GetParameter, and assigning
 * writes through SetParameter, so nothing is cached and a write is seen by the next read. Create
 * calls the writer only when the file is missing.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.IO;
using System.Windows.Forms;

namespace DATACONNECTION
{   

    static class IniFile
    {
        /// <summary>
        /// IniFileForUpdate.FILE_NAME names the same file, and the two classes are kept apart only
        /// by section name, so keys such as Server or Downloader in both do not collide.
        /// </summary>
        private const string INI_FILE_NAME = "C:\\Elnozo\\12Series\\DataConnection\\fsmdc.ini";
        private const string INI_SECTION_NAME = "fsmdc";	//キーワード

        private const string WIN32_API_DLL = "kernel32.dll";

        /// <summary>
        /// Strings are marshalled as ANSI by default, matching the A entry points chosen here.
        /// </summary>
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

        /// <summary>
        /// Folder that holds INI_FILE_NAME, kept as its own literal rather than derived from it.
        /// </summary>
        private static string PATH
        {
            get { return "C:\\Elnozo\\12Series\\DataConnection"; }
        }

        public static void Create()
        {
            // Only a missing file triggers the write; an existing file is left as is, even if it
            // lacks the section.
            if (!System.IO.File.Exists(INI_FILE_NAME))
            {
                // Goes straight to SetParameter because StStringParameter.value would drop a null;
                // a null key makes the Win32 write act on the whole section rather than on one
                // key.
                SetParameter(null, null);
            }
        }

        /// <summary>
        /// ini file から、文字列を読み込み
        /// </summary>
        private static string GetParameter(string keyName, string defaults)
        {
            // The API returns the number of characters copied, so 0 means either failure or an
            // empty result, such as a missing key with an empty default; values longer than the
            // 1024-character buffer come back truncated.
            System.Text.StringBuilder result = new System.Text.StringBuilder(1024);
            if (0 == GetPrivateProfileString(INI_SECTION_NAME, keyName, defaults, result, result.Capacity, INI_FILE_NAME))
            {
                // With an empty default, 0 is an expected result, so the box shows only when a
                // non-empty default was given; the text read is returned either way.
                if (defaults != "") MessageBox.Show("Error : GetPrivateProfileString");
            }
            // Trailing whitespace is dropped, so "True " in the file still reads as true in
            // StBoolParameter.
            return result.ToString().TrimEnd();
        }

        /// <summary>
        /// ini file へ、文字列を書き込み
        /// </summary>
        private static void SetParameter(string keyName, string param)
        {
            // The user is told of a failed write, but the caller gets nothing back and cannot tell
            // failure from success.
            if (0 == WritePrivateProfileString(INI_SECTION_NAME, keyName, param, INI_FILE_NAME))
            {
                MessageBox.Show("Error : WritePrivateProfileString");
            }
        }

        /// <summary>
        /// All copies of this struct address the same file entry, because it holds only a key and a
        /// default.
        /// </summary>
        public struct StStringParameter
        {
            private string keyName_;
            private string defaultValue_;

            public string value
            {
                get { return GetParameter(keyName_, defaultValue_); }
                set
                {
                    // A null is ignored rather than passed on, so this setter can never delete a
                    // key, unlike the setter in IniFileForUpdate.
                    if (value != null)
                    {
                        SetParameter(keyName_, value);
                    }
                }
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

            /// <summary>
            /// Writes and comparisons use exactly "True" and "False", the same text bool.ToString
            /// gives.
            /// </summary>
            private string boolString(bool value)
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
                // The match is exact and case-sensitive. With a default of true, a missing key
                // yields "True" and reads as true, while a stored "true" or "1" reads as false.
                get { return GetParameter(keyName_, boolString(defaultValue_)).Equals(boolString(true)); }
                set { SetParameter(keyName_, boolString(value)); }
            }

            public StBoolParameter(string keyName, bool defaultValue)
            {
                keyName_ = keyName;
                defaultValue_ = defaultValue;
            }
        }

        /// <summary>
        /// With an empty default, a missing Language key reads as "" without any message box.
        /// </summary>
        static public StStringParameter language = new StStringParameter("Language", "");
        static public StStringParameter SelnodorServerName = new StStringParameter("Server", "http://www.splicer-vendor.example");

        static public StStringParameter locationUpdateInformation = new StStringParameter("UpdateInformation", "/dev/splicers/12Series/Update/UpdateInformation12Series.xml");
        static public StStringParameter locationDownloader = new StStringParameter("Downloader", "/dev/splicers/12Series/Update/DataConnection/DC_dlr.selnodor");

        static public StStringParameter cancelDate = new StStringParameter("CancelDate", "");

        static public StBoolParameter startupCheck = new StBoolParameter("StartupCheck", true);
    }
}
