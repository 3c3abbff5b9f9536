/*
 * Keeps splicer-wide state in static fields: the device identity read over USB, eight
 * configuration byte buffers, and two tables of parameter collections, one for model 12S and one
 * for 12R. DefineAllParametersFromFile rebuilds both tables and fills them from the XML definition
 * file. UpdateInitialValuesFromSplicer asks the device for initial values and, on success, writes
 * the tables back through ExportXML to the same file, so the next load reads the updated values.
 * ExportXML records whatever model name, firmware version and serial number GetInformation last
 * stored.
 */
using System;
using System.IO;
using System.Collections;
using System.Xml;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

namespace DATACONNECTION
{
	internal static class FsmParam
	{
		#region Public member variables
		private static string modelName_;
		private static string firmVersion_;
		private static string serialNum_;
		private static string locale_;
		public static Hashtable parametersTable12S_;
		public static Hashtable parametersTable12R_;
		private static string parameterVersionOf12S_;
		private static string parameterVersionOf12R_;
		#endregion
		
		#region Properties
		public static string modelName
		{
			get { return modelName_; }
		}
		public static string firmVersion
		{
			get { return firmVersion_; }
		}
		public static string serialNum
		{
			get { return serialNum_; }
		}
		public static string locale
		{
			get { return locale_; }
		}
		public static Hashtable parametersTable12S
		{
			get { return parametersTable12S_; }
		}
		public static Hashtable parametersTable12R
		{
			get { return parametersTable12R_; }
		}
		#endregion Properties
		
		#region @(PT)Configを通信
		/// <summary>
		/// ResetConfig sets all eight buffers to null. ConfigCheck accepts them only when each one
		/// is non-null and has its FsmConst length.
		/// </summary>
		public static byte[] SecretBytBuf;
		public static byte[] FluidBytBuf;
		public static byte[] LensCompXMBytBuf;
		public static byte[] LensCompXLBytBuf;
		public static byte[] LensCompXHBytBuf;
		public static byte[] LensCompYMBytBuf;
		public static byte[] LensCompYLBytBuf;
		public static byte[] LensCompYHBytBuf;
		// Axis and range of the lens compensation blocks, as ?SETOFFSETCOMP|X|0 writes them.
		public const string X = "X";
		public const string Y = "Y";
		public const string LensCompM = "0";
		public const string LensCompL = "1";
		public const string LensCompH = "2";
		#endregion
		
		#region Get Information
		private static bool isUpdated_;
		public static bool isUpdated
		{
			get { return isUpdated_; }
		}
		
		/// <summary>
		/// Returns true on failure and false on success. The reply must look like
		/// "=INF|MODELNAME=a|FIRMVER=b|SERNUM=c|LICENSEDAREA=d". Fields are checked in that order
		/// and stored as each one passes, so a mismatch at SERNUM keeps the new model name and
		/// firmware version but leaves the old serial number and locale in place.
		/// </summary>
		public static bool GetInformation() {
			string response;
			string[] fields;
			FsmUSBComm.ResetConnection();
			response = FsmUSBComm.SendTextAndReceiveText("=INF|MODELNAME|FIRMVER|SERNUM|LICENSEDAREA", 1000);
			if (response == null || response.Equals("")) {
				return true;
			}
			
			fields = response.Split('|');
			if (fields[0] != "=INF") {
				return true;
			}
			if (fields[1].Split('=')[0] == "MODELNAME"){
				modelName_ = fields[1].Split('=')[1];
			} else {
				return true;
			}
			if (fields[2].Split('=')[0] == "FIRMVER") {
				firmVersion_ = fields[2].Split('=')[1];
			} else {
				return true;
			}
			if (fields[3].Split('=')[0] == "SERNUM") {
				serialNum_ = fields[3].Split('=')[1];
			} else {
				return true;
			}
			if (fields[4].Split('=')[0] == "LICENSEDAREA") {
				locale_ = fields[4].Split('=')[1];
			} else {
				return true;
			}
			return false;
		}

		/// <summary>
		/// Only the model name is blanked; the firmware version, serial number and locale keep
		/// their values.
		/// </summary>
		public static void ClearInformation() {
			modelName_ = "";
		}
		#endregion
		
		#region Initialize
		/// <summary>
		/// Replaces both tables with new collections keyed SPL, HEAT, UTY and MEM. Their parameter
		/// arrays stay null (Count 0) until ParseXML fills them. These keys must match the
		/// Identifier attributes in the XML file, because ParseXML looks each group up by that
		/// value.
		/// </summary>
		public static void Initialize() {
			parametersTable12S_ = new Hashtable();
			parametersTable12S_["SPL"]  = new ParameterCollection( "12S", FsmCommand.COMMANDS_SPLICE);
			parametersTable12S_["HEAT"] = new ParameterCollection( "12S", FsmCommand.COMMANDS_HEAT);
			parametersTable12S_["UTY"]  = new ParameterCollection( "12S", FsmCommand.COMMANDS_UTILITY);
			parametersTable12S_["MEM"]  = new ParameterCollection( "12S", FsmCommand.COMMANDS_MEMORY);
			
			parametersTable12R_ = new Hashtable();
			parametersTable12R_["SPL"]  = new ParameterCollection( "12R", FsmCommand.COMMANDS_SPLICE);
			parametersTable12R_["HEAT"] = new ParameterCollection( "12R", FsmCommand.COMMANDS_HEAT);
			parametersTable12R_["UTY"]  = new ParameterCollection( "12R", FsmCommand.COMMANDS_UTILITY);
			parametersTable12R_["MEM"]  = new ParameterCollection( "12R", FsmCommand.COMMANDS_MEMORY);
		}
		#endregion
		
		#region コンフィグ
		public static void ResetConfig() {
			SecretBytBuf = null;
			FluidBytBuf = null;
			LensCompXMBytBuf = null;
			LensCompXLBytBuf = null;
			LensCompXHBytBuf = null;
			LensCompYMBytBuf = null;
			LensCompYLBytBuf = null;
			LensCompYHBytBuf = null;
		}
		
		/// <summary>
		/// Returns true only if all eight buffers are present and each has its expected size; a
		/// single missing or wrongly sized buffer fails the whole check.
		/// </summary>
		public static bool ConfigCheck()
		{
			if ((SecretBytBuf == null) || (FluidBytBuf == null) || 
				(LensCompXMBytBuf == null) || (LensCompXLBytBuf == null) || (LensCompXHBytBuf == null) ||
				(LensCompYMBytBuf == null) || (LensCompYLBytBuf == null) || (LensCompYHBytBuf == null) ||
				SecretBytBuf.Length != FsmConst.DATA_SIZE_SECRET || FluidBytBuf.Length != FsmConst.DATA_SIZE_FLUID ||
				LensCompXMBytBuf.Length != FsmConst.DATA_SIZE_LENS_COMP || LensCompXLBytBuf.Length != FsmConst.DATA_SIZE_LENS_COMP || LensCompXHBytBuf.Length != FsmConst.DATA_SIZE_LENS_COMP ||
				LensCompYMBytBuf.Length != FsmConst.DATA_SIZE_LENS_COMP || LensCompYLBytBuf.Length != FsmConst.DATA_SIZE_LENS_COMP || LensCompYHBytBuf.Length != FsmConst.DATA_SIZE_LENS_COMP)
			{
				// ★コンフィグサイズエラー
				return false;
			}
			return true;
		}
		
		#endregion コンフィグ
		
		#region Define parameters from file
		/// <summary>
		/// Initialize runs first, so earlier definitions and any initial values updated from the
		/// device are discarded even if the file then turns out to be missing. In that case an
		/// error message is shown and the tables stay empty.
		/// </summary>
		public static void DefineAllParametersFromFile() {
			Initialize();
			
			XmlDocument document = new XmlDocument();
			// A null resolver stops the loader from fetching external resources, such as a DTD the
			// file refers to.
			document.XmlResolver = null;
			
			if (!File.Exists(XMLTag.FILE_NAME)) {
				FsmText.ShowErrorMessage(FsmText.ERROR_FILE_CANNOT_OPEN(Path.GetFileName(XMLTag.FILE_NAME)), "Data Connection");
				return;
			}
			using (StreamReader reader = new StreamReader(new FileStream(XMLTag.FILE_NAME, FileMode.Open), XMLTag.CHAR_CODE))
			{
				document.Load(reader);
			}
			ParseXML(document);
			// The tables now match the file, so the flag is cleared.
			// UpdateInitialValuesFromSplicer sets it again after a successful export.
			isUpdated_ = false;
		}
		/// <summary>
		/// Reads both version attributes from the root, then routes each ParameterGroup by its
		/// Model attribute: "12R" goes to the 12R table and any other value goes to the 12S table.
		/// The group's Identifier attribute then picks the collection within that table.
		/// </summary>
		private static void ParseXML(XmlDocument document) {
			XmlElement rootElement = document.DocumentElement;
			XmlNodeList classList = document.GetElementsByTagName("ParameterGroup");
			parameterVersionOf12S_ = rootElement.Attributes["VersionS"].Value;
			parameterVersionOf12R_ = rootElement.Attributes["VersionR"].Value;
			foreach(XmlElement paramClassElement in classList) {
				string identifier = paramClassElement.Attributes["Identifier"].Value;
				if(paramClassElement.Attributes["Model"].Value == "12R") {
					((ParameterCollection)parametersTable12R[identifier]).ParseXML(paramClassElement);
				} else {
					((ParameterCollection)parametersTable12S[identifier]).ParseXML(paramClassElement);
				}
			}
		}
		#endregion
		
		#region Update definition
		/// <summary>
		/// Returns true only when the given version is strictly newer than the one recorded for
		/// that model. Equal versions, and model names other than 12S or 12R, give false.
		/// </summary>
		public static bool CheckNewDefinition(string modelName, string version) {
			bool isNewer = false;
			switch (modelName) {
				case "12S":
					// Compared part by part as numbers, so "V10.00" is newer than "V9.00".
					isNewer = (VersionManager.CompareVersion(version, parameterVersionOf12S_) > 0);
					break;
				case "12R":
					isNewer = (VersionManager.CompareVersion(version, parameterVersionOf12R_) > 0);
					break;
			}
			return isNewer;
		}
		
		/// <summary>
		/// Queries the splicer for SPL initial values, then HEAT, for the given model; HEAT is
		/// tried only if SPL succeeded. The model's version becomes the current firmware version
		/// only when both succeed. Other model names return at once with nothing changed.
		/// </summary>
		public static void UpdateInitialValuesFromSplicer(string modelName) {
			bool failed = false;
			switch (modelName) {
				case "12S":
					if((parametersTable12S["SPL"] as ParameterCollection).UpdateInitialValue()) failed = true;
					if(!failed){
						if((parametersTable12S["HEAT"] as ParameterCollection).UpdateInitialValue()) failed = true;
					}
					if(!failed) {
						parameterVersionOf12S_ = VersionManager.currentFirmwareVersion;
					}
					break;
				case "12R":
					if((parametersTable12R["SPL"] as ParameterCollection).UpdateInitialValue()) failed = true;
					if(!failed){
						if((parametersTable12R["HEAT"] as ParameterCollection).UpdateInitialValue()) failed = true;
					}
					if(!failed) {
						parameterVersionOf12R_ = VersionManager.currentFirmwareVersion;
					}
					break;
				default:
					return;
			}
			// On failure, reloading from the file discards initial values already changed in
			// memory, so the tables never keep a half-updated set. On success, the file is
			// rewritten and the flag is set.
			if (failed) {
				DefineAllParametersFromFile();
			} else {
				ExportXML();
				isUpdated_ = true;
			}
		}
		
		/// <summary>
		/// Writes a root element holding the device identity and both parameter versions, then one
		/// ParameterGroup per collection of each table, each preceded by a banner comment. The
		/// Model and Identifier attributes added here let ParseXML route each group back on the
		/// next load. Groups follow the Hashtable's key order, which is not defined, but loading
		/// does not depend on that order.
		/// </summary>
		public static void ExportXML() {
			XmlDocument document = new XmlDocument();
			document.AppendChild(document.CreateXmlDeclaration("1.0", "UTF-8", null));
			XmlElement rootElement = document.CreateElement("ParameterDefinition");
			document.AppendChild(rootElement);
			XmlAttribute attribute;
			attribute = document.CreateAttribute("ModelName");
			attribute.Value = FsmParam.modelName;
			rootElement.Attributes.Append(attribute);
			attribute = document.CreateAttribute("FirmwareVersion");
			attribute.Value = FsmParam.firmVersion;
			rootElement.Attributes.Append(attribute);
			attribute = document.CreateAttribute("SerialNumber");
			attribute.Value = FsmParam.serialNum;
			rootElement.Attributes.Append(attribute);
			attribute = document.CreateAttribute("VersionS");
			attribute.Value = parameterVersionOf12S_;
			rootElement.Attributes.Append(attribute);
			attribute = document.CreateAttribute("VersionR");
			attribute.Value = parameterVersionOf12R_;
			rootElement.Attributes.Append(attribute);
			foreach(string identifier in parametersTable12S.Keys){
				XmlComment comment = document.CreateComment(" ================================ " + identifier + " ================================ ");
				rootElement.AppendChild(comment);
				
				XmlElement paramClassElement = (parametersTable12S[identifier] as ParameterCollection).CreateXMLElement(document);
				attribute = document.CreateAttribute("Model");
				attribute.Value = "12S";
				paramClassElement.Attributes.Append(attribute);
				attribute = document.CreateAttribute("Identifier");
				attribute.Value = identifier;
				paramClassElement.Attributes.Append(attribute);
				rootElement.AppendChild(paramClassElement);
			}
			foreach(string identifier in parametersTable12R.Keys){
				XmlComment comment = document.CreateComment(" ================================ " + identifier + " ================================ ");
				rootElement.AppendChild(comment);

				XmlElement paramClassElement = (parametersTable12R[identifier] as ParameterCollection).CreateXMLElement(document);
				attribute = document.CreateAttribute("Model");
				attribute.Value = "12R";
				paramClassElement.Attributes.Append(attribute);
				attribute = document.CreateAttribute("Identifier");
				attribute.Value = identifier;
				paramClassElement.Attributes.Append(attribute);
				rootElement.AppendChild(paramClassElement);
			}
			// Overwrites the same file that DefineAllParametersFromFile reads.
			document.Save(XMLTag.FILE_NAME);
		}
		#endregion
	}
}
