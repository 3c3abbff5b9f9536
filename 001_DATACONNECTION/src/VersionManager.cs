/*
 * Tracks the current and latest versions of the firmware and the PC software. GetUpdateInformation
 * loads an XML update list, fills one StUpdateInformation per known model and reports through the
 * ShowUpdateInformation callback, which must be assigned first. The current firmware version comes
 * from SetCurrentFirmwareVersion or from RequestSplicerVersion over USB. The isNewer properties
 * compare the two sides through CompareVersion. Methods that can fail return true for failure and
 * false for success.
 */
using System;
using System.Windows.Forms;
using System.Xml;

namespace DATACONNECTION
{
    static class VersionManager
    {
        // サーバから得られるアップデート情報を格納する構造体
        public struct StUpdateInformation
        {
            public bool isChecked;
            
            public string date;        // yyyy/mm/dd
            public string version;
            public string fileSize;

            public string directory;
            public string fileName;
            public string filenameMsg;
            
            public string notice;
            
            /// <summary>
            /// Returns true, leaving isChecked unchanged, when the date attribute or the version
            /// element is missing; fields read before that point stay set. The other elements are
            /// optional and default to empty strings. Because this changes the struct, it must be
            /// called on the stored field, not on a copy returned by a property.
            /// </summary>
            public bool PerseXML(XmlNode node, XmlNamespaceManager nameSpaceManager)
            {
                XmlNode target;
                
                // The attribute has no prefix; the element queries below need the mk prefix bound
                // in nameSpaceManager.
                target = node.SelectSingleNode("@date", nameSpaceManager);
                if (target != null)
                {
                    date = target.InnerText;
                }
                else return true;
                
                target = node.SelectSingleNode("mk:file-name", nameSpaceManager);
                if (target != null)
                {
                    fileName = target.InnerText;
                }
                else fileName = "";

                target = node.SelectSingleNode("mk:file-name-fjm", nameSpaceManager);
                if (target != null)
                {
                    filenameMsg = target.InnerText;
                }
                else filenameMsg = "";

                target = node.SelectSingleNode("mk:directory", nameSpaceManager);
                if (target != null)
                {
                    directory = target.InnerText;
                }
                else directory = "";

                target = node.SelectSingleNode("mk:version", nameSpaceManager);
                if (target != null)
                {
                    version = target.InnerText;
                }
                else return true;

                target = node.SelectSingleNode("mk:file-size", nameSpaceManager);
                if (target != null)
                {
                    fileSize = target.InnerText;
                }
                else fileSize = "";

                target = node.SelectSingleNode("mk:information", nameSpaceManager);
                if (target != null)
                {
                    notice = target.InnerText;
                }
                else notice = "";

                // Set only when every required item was found.
                isChecked = true;
                return false;
            }
        }

        // サーバから得られるアップデート情報を保持する構造体
        static StUpdateInformation latestFirmware_;
        /// <summary>
        /// Both are value types and the public getters return copies, so changes must go through
        /// these fields.
        /// </summary>
        static StUpdateInformation latestPcSoftware_;

        // 本体ソフトのバージョン情報 getter/setterは分けている
        static bool isCheckedCurrent_ = false;

        static string currentFirmwareVersion_;
        static string modelName_;
        
        public static StUpdateInformation latestFirmware { get { return latestFirmware_; } }
        public static StUpdateInformation latestPcSoftware { get { return latestPcSoftware_; } }

        public static string currentFirmwareVersion { get { return currentFirmwareVersion_; } }
        public static string modelName { get { return modelName_; } }

        static string currentPcSoftwareVersion
        {
            get { return Application.ProductVersion; }
        }
        public static bool isCheckedCurrent { get { return isCheckedCurrent_; } }
        /// <summary>
        /// Reflects only the firmware entry, not the PC software entry.
        /// </summary>
        public static bool isCheckedLatest { get { return latestFirmware_.isChecked; } }

        public static bool isNewerPcSoftwareFound
        {
            get
            {
                if (!latestPcSoftware_.isChecked) return false;
                // The latest version is compared with the running application's ProductVersion.
                return (CompareVersion(latestPcSoftware_.version, currentPcSoftwareVersion) > 0);
            }
        }
        public static bool isNewerFirmwareFound
        {
            get
            {
                if (!latestFirmware_.isChecked) return false;
                // Without a known current version there is nothing to compare, so no update is
                // reported.
                if (currentFirmwareVersion_ == null || currentFirmwareVersion_.Equals("")) return false;
                return CompareVersion(latestFirmware_.version, currentFirmwareVersion_) > 0;
            }
        }
        public static bool isLatestFirmware
        {
            // Exact string equality, unlike CompareVersion: "V1.20" and "1.20" are not equal here.
            get { return string.CompareOrdinal(latestFirmware_.version, currentFirmwareVersion_) == 0; }
        }
        public static string firmwareLocation
        {
            // Plain concatenation, so directory must end with a separator if one is needed.
            get { return latestFirmware_.directory + latestFirmware_.fileName; }
        }
        public static string messageLocation
        {
            get { return latestFirmware_.directory + latestFirmware_.filenameMsg; }
        }
        static bool isNetworkUnavailable { get { return !System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable(); } }
        public static string lastFirmwareUpdateDate { get { return latestFirmware_.date; } }
        public static string lastPcApllicationUpdateDate { get { return latestPcSoftware_.date; } }

        public static DelShowUpdateInformation ShowUpdateInformation;

        /// <summary>
        /// Compares versions such as "V1.20" or "1.0.0.0" part by part as numbers, the leading "V"
        /// left out, so "V1.10" is newer than "V1.9". A part that is not a number compares the
        /// whole strings ordinally.
        /// </summary>
        public static int CompareVersion(string left, string right)
        {
            // Missing trailing parts count as 0, so "1.0" and "1.0.0" compare equal, and "V2" is
            // newer than "1.9.9" at the first part. An empty or null string yields one empty part
            // that fails to parse. The whole-string ordinal compare then decides, and null orders
            // first.
            string[] leftParts = (left ?? "").TrimStart('V').Split('.');
            string[] rightParts = (right ?? "").TrimStart('V').Split('.');
            for (int i = 0; i < Math.Max(leftParts.Length, rightParts.Length); i++)
            {
                int leftNumber = 0, rightNumber = 0;
                if ((i < leftParts.Length && !int.TryParse(leftParts[i], out leftNumber))
                    || (i < rightParts.Length && !int.TryParse(rightParts[i], out rightNumber)))
                {
                    return string.CompareOrdinal(left, right);
                }
                if (leftNumber != rightNumber)
                {
                    return leftNumber.CompareTo(rightNumber);
                }
            }
            return 0;
        }

        public static bool GetUpdateInformation(string xmlUrl)
        {
            // Cleared first, so a failed fetch leaves both entries marked unchecked.
            latestFirmware_.isChecked = false;
            latestPcSoftware_.isChecked = false;

            XmlDocument xmlDoc = new XmlDocument();
            // Returns before any callback, so the display is not told about this failure.
            if (isNetworkUnavailable) return true;    // errormessage

            try
            {
                // 問合せ中
                ShowUpdateInformation("", FsmText.STATUS_CHECKING, "");
                
                // XMLファイルをロード、
                XmlNamespaceManager ns = new XmlNamespaceManager(xmlDoc.NameTable);
                XmlReaderSettings settings = new XmlReaderSettings();
                // DTDs are ignored rather than processed.
                settings.DtdProcessing = DtdProcessing.Ignore;
                using (XmlReader reader = XmlReader.Create(xmlUrl, settings))
                    xmlDoc.Load(reader);
                // Binding after Load is enough, since the manager is used only by the queries that
                // follow.
                ns.AddNamespace("mk", "elnozo");

                XmlNodeList xmlNodelist = xmlDoc.SelectNodes("/mk:UpdateInformation/mk:Update", ns);
                foreach( XmlNode node in xmlNodelist )
                {
                    XmlNode target = node.SelectSingleNode("@model", ns);
                    // One Update node without a model attribute ends the whole check as failed.
                    // Entries parsed from earlier nodes keep their isChecked.
                    if (target == null)
                    {
                        ShowUpdateInformation("", FsmText.LABEL_RECEIVE_ERROR, "");
                        return true;
                    }
                    // Unknown models are skipped. A later node for the same model overwrites the
                    // earlier one, and a failed parse is not reported.
                    switch (target.InnerText)
                    {
                        case "12SR":
                            latestFirmware_.PerseXML(node, ns);
                            break;
                        case "DC12":
                            latestPcSoftware_.PerseXML(node, ns);
                            break;
                        default:
                            break;
                    }
                }
            }
            catch (Exception){
                ShowUpdateInformation("", FsmText.LABEL_RECEIVE_ERROR, "");
                return true; }

            // Reports only the firmware entry. If no firmware node was found, its fields keep
            // whatever an earlier call left, null at first.
            ShowUpdateInformation(latestFirmware_.version, latestFirmware_.date, latestFirmware_.fileSize);
            return false;
        }

        public static void SetModelName(string modelName)
        {
            modelName_ = modelName;
        }
        public static void SetCurrentFirmwareVersion(string version)
        {
            currentFirmwareVersion_ = version;
            // Only the empty string marks the version as unknown; null counts as checked.
            isCheckedCurrent_ = version != "";
        }
    
        public static bool RequestSplicerVersion( Pcug pcugObj = null)
        {
            // Fails at once when no USB connection is available.
            if (!FsmUSBComm.isAvailable) {
                return true;
            }
            
            if (FsmUSBComm.isUpgradeMode)
            {
                // Upgrade mode needs the Pcug object to query; without it the call fails.
                if (pcugObj == null) return true;
                byte[] responseDevicePara = pcugObj.GetInformation(FsmPCUGConst.COMMAND_FOR_VERSION);

                if (responseDevicePara == null) return true;
                // The version is decoded from the response bytes starting at offset 0.
                currentFirmwareVersion_ = pcugObj.ByteToVersion(responseDevicePara,0);


            }
            else
            {
                // Normal mode sends the FIRMVER request and takes the first item of the reply.
                string[] responseDevicePara = FsmUSBComm.RequestSplicerOnNormalMode(new string[] { "FIRMVER" });
                if (responseDevicePara == null) return true;
                currentFirmwareVersion_ = responseDevicePara[0];
            }
            // Set on both paths once a reply arrives, even if the version text is empty, unlike
            // SetCurrentFirmwareVersion.
            isCheckedCurrent_ = true;

            return false;
        }

    }
}
