/*
 * Holds the ordered parameters of one command group for one model, along with the command texts
 * used to query the device. ParseXML reads the parameters from a ParameterGroup element, and
 * CreateXMLElement writes them back in the same shape. UpdateInitialValue asks the device for each
 * mode's initial values and stores them in the definitions. SetValues loads current values from a
 * "KEY=value|KEY=value" reply. Until ParseXML runs, the parameter array is null, so Count is 0 and
 * UpdateInitialValue reports failure.
 */
using System;
using System.Xml;
using System.Text.RegularExpressions;

namespace DATACONNECTION
{
	/// <summary>
	/// Collection of parameters
	/// </summary>
	public class ParameterCollection
	{
		private string modelName_;
		private string identifier_;
		public string identifier
		{
			get { return identifier_; }
		}
		
		private string getCommand_;
		public string getCommand
		{
			get { return getCommand_; }
		}
		
		private string setCommand_;
		public string setCommand
		{
			get { return setCommand_; }
		}
		
		private string version_;
		public string version
		{
			get { return version_; }
		}
		
		private ParameterItem[] parameters_;
		public ParameterItem[] parameters
		{
			get { return parameters_; }
		}
		
		public ParameterItem this[int index]
		{
			get { return parameters[index]; }
		}
		
		public int Count
		{
			get {
				if (parameters != null) {
					return parameters.Length;
				} else {
					return 0;
				}
			}
		}
		
		private bool isDefinitionUpdated_;
		public bool isDefinitionUpdated
		{
			get { return isDefinitionUpdated_; }
		}
		
		/// <summary>
		/// Constructor that sets the parameter values
		/// </summary>
		public ParameterCollection(string modelName, string[] commands) {
			// commands holds the identifier at index 0, the query command prefix at index 1 and
			// the set command at index 2. The model name later decides which fiber modes
			// UpdateInitialValue skips.
			this.modelName_ = modelName;
			this.identifier_ = commands[0];
			this.getCommand_ = commands[1];
			this.setCommand_ = commands[2];
			this.isDefinitionUpdated_ = false;
		}
		
		/// <summary>
		/// Parse XMLDocument
		/// </summary>
		/// <param name="paramClassElement">Element storing the constants for individual commands</param>
		public void ParseXML(XmlElement paramClassElement) {
			string identifier;
			int index;
			XmlNodeList parameterElements = paramClassElement.GetElementsByTagName("Parameter");
			// The array is sized to the number of Parameter elements, and each item goes to the
			// slot given by its Index attribute. Indexes must therefore run from 0 to count minus
			// 1: a gap leaves a null slot, and an index outside that range throws.
			parameters_ = new ParameterItem[parameterElements.Count];
			
			foreach (XmlElement paramElement in parameterElements) {
				identifier = paramElement.Attributes["Identifier"].Value;
				index = Int32.Parse( paramElement.Attributes["Index"].Value );
				parameters[index] = new ParameterItem(new ParameterDefinition(identifier, paramElement));
			}
		}
		
		/// <summary>
		/// Create XMLElement
		/// </summary>
		/// <param name="document">Document to apply</param>
		public XmlElement CreateXMLElement(XmlDocument document) {
			XmlElement element = document.CreateElement("ParameterGroup");
			XmlAttribute attribute;
			XmlComment comment;
			for (int index = 0; index < this.Count; index++) {
				ParameterDefinition definition = parameters[index].definition;
				comment = document.CreateComment(" ================ " + definition.identifier + " ================ ");
				element.AppendChild(comment);
				
				XmlElement paramElement = definition.CreateElement(document);
				attribute = document.CreateAttribute("Index");
				// Writing the array position as Index lets ParseXML restore the same order.
				attribute.Value = index.ToString();
				paramElement.Attributes.Append(attribute);
				
				attribute = document.CreateAttribute("Identifier");
				attribute.Value = definition.identifier;
				paramElement.Attributes.Append(attribute);

				element.AppendChild(paramElement);
			}
			
			return element;
		}
		
		public void SetVersion(string version) {
			version_ = version;
		}
		
		/// <summary>
		/// Returns true on failure and false on success. Only SPL (through FIBERTYPE) and HEAT
		/// (through SLEEVETYPE) have a mode parameter; any other collection, or one without that
		/// parameter, fails at once.
		/// </summary>
		public bool UpdateInitialValue() {
			if (parameters == null) {
				return true;
			}
			string targetIdentifier = "";
			ParameterItem modeParameter = null;
			foreach (ParameterItem param in parameters) {
				if (identifier == "SPL" && param.definition.identifier == "FIBERTYPE") {
					modeParameter = param;
					targetIdentifier = param.definition.identifier;
					break;
				}
				if (identifier == "HEAT" && param.definition.identifier == "SLEEVETYPE") {
					modeParameter = param;
					targetIdentifier = param.definition.identifier;
					break;
				}
			}
			if (modeParameter == null) {
				return true;
			}
			// Each listed mode is queried with its own command, and "BLANK" entries are skipped.
			string[] modes = modeParameter.definition.GetValueListEnglish("MODE_DEFAULT");
			foreach (string mode in modes) {
				if (mode == "BLANK") {
					continue;
				}
				// For 12R fiber types, modes starting with "MM" are skipped when the locale is
				// JAPAN, and modes starting with "GI" are skipped otherwise.
				if (modelName_ == "12R" && targetIdentifier == "FIBERTYPE") {
					if (FsmParam.locale == "JAPAN") {
						if (mode.IndexOf("MM") == 0) {
							continue;
						}
					} else if (mode.IndexOf("GI") == 0) {
						continue;
					}
				}
				
				string command = getCommand + "INITIAL-";
				if (identifier == "SPL") {
					// Splits a trailing one or two digits off with a hyphen, e.g. "SM1" becomes
					// "SM-1" and "SM12" "SM-12".
					command += Regex.Replace(mode, @"(.*?)(\d{1,2})$", "$1-$2");
				}
				if (identifier == "HEAT") {
					// Upper-cases the unit after a one- to three-digit length, so "60mm" becomes
					// "60MM".
					command +=Regex.Replace(mode, "([0-9]{1,3})mm", "$1MM");
				}
				string reply = FsmUSBComm.SendTextAndReceiveText(command, 5000);
				// An empty reply aborts with failure, but modes already processed keep their
				// updated initial values; FsmParam reloads the file on failure for this reason.
				if (reply == null || reply == "") {
					return true;
				}
				foreach (string setting in reply.Split('|'))
				{
					if( setting.IndexOf('=') >= 0 ){
						string[] keyAndValue = setting.Split('=');
						string replyIdentifier = keyAndValue[0].Trim();
						string value = keyAndValue[1].Trim();
						// The mode-selector keys themselves are not stored as initial values.
						if (replyIdentifier == "FIBERTYPE" || replyIdentifier == "SLEEVETYPE") {
							continue;
						}
						// Rejoins values that contain '=': "A=B=C" gives key "A" and value "B=C".
						// Only the first part was trimmed.
						if (keyAndValue.Length > 2) {
							for(int i=2;i<keyAndValue.Length;i++) {
								value += "=" + keyAndValue[i];
							}
						}
						for(int i=0;i<this.Count;i++) {
							// The reply key is upper-cased before comparison, so it matches only
							// definition identifiers written in upper case; keys with no match are
							// ignored.
							if(parameters[i].definition.identifier == replyIdentifier.ToUpper()){
								parameters[i].definition.UpdateIntialValue(mode, value);
							}
						}
					}
				}
			}
			// Reached only after every mode's reply has been processed.
			isDefinitionUpdated_ = true;
			return false;
		}

		/// <summary>
		/// Converts the stored value of the parameter at indexOfMode into text through its
		/// MODE_DEFAULT list. An index outside the array gives null.
		/// </summary>
		public string GetModeName(int indexOfMode) {
			if (0 <= indexOfMode && indexOfMode <= parameters.Length - 1) {
				return parameters[indexOfMode].definition.ReplaceValueToText(parameters[indexOfMode].value, "MODE_DEFAULT");
			} else {
				return null;
			}
		}
		
		/// <summary>
		/// Returns true for a null or empty reply and false otherwise. Every value is cleared
		/// first, so a parameter missing from the reply reads null afterwards instead of keeping
		/// its old value.
		/// </summary>
		public virtual bool SetValues(string strValue) {
			for(int i=0;i<Count;i++) {
				parameters[i].value = null;
			}
			if (strValue == null || strValue == "") {
				return true;
			}
			foreach (string line in strValue.Split('|'))
			{
				if( line.IndexOf('=') >= 0 ){
					string[] keyAndValue = line.Split('=');
					string replyIdentifier = keyAndValue[0].Trim();
					string value = keyAndValue[1];
					if (keyAndValue.Length > 2) {
						for(int i=2;i<keyAndValue.Length;i++) {
							value += "=" + keyAndValue[i];
						}
					}
					for(int i=0;i<this.Count;i++) {
						if(parameters[i].definition.identifier == replyIdentifier.ToUpper()){
							// Here the whole rejoined value is trimmed: "KEY= a=b " splits into
							// "KEY", " a" and "b ", and stores "a=b".
							parameters[i].value = value.Trim();
						}
					}
				}
			}
			return false;
		}

	}
}
