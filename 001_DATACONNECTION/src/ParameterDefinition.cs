/*
 * Holds the definition of one parameter, built either from an XML Parameter element or from one
 * pipe-separated text line, and can write itself back as XML. Tables keyed by mode name hold the
 * English value list, the Japanese value list and the initial value. The MODE_DEFAULT entry is
 * used whenever a mode has no entry of its own. The Replace methods convert among three forms:
 * command text (built from the English list), displayed text (from the Japanese or English list,
 * chosen by FsmText.isJapanese) and the stored value (an enum index or a scaled integer). The
 * visible and editable mode lists decide, per mode, whether the parameter is shown and whether it
 * can be changed.
 */
using System;
using System.Collections;
using System.Xml;
using System.Text.RegularExpressions; 

namespace DATACONNECTION
{
    /// <summary>
    /// パラメータ定義
    /// </summary>
    public class ParameterDefinition
    {
        /// <summary>
        /// MODE_ALL never covers this mode. IsVisible and IsEditable allow BLANK only when it is
        /// listed itself, and ReplaceCommandToText blanks every value in it except BLANK.
        /// </summary>
        private const string MODE_BLANK = "BLANK";           //!< ブランクモード
        private const string MODE_ALL = "ALL_MODE";          //!< ALLモード
        /// <summary>
        /// Fallback key in the value-list and initial-value tables, used for a null mode or for a
        /// mode with no entry.
        /// </summary>
        private const string MODE_DEFAULT = "MODE_DEFAULT";  //!< mode設定が無いパラメータのモード
        /// <summary>
        /// Command text for an infinite numeric value. ReplaceCommandToText shows it as "∞", and
        /// the text-to-command methods map "∞" back to it.
        /// </summary>
        private const string INFINITY = "INFINITY";          //!< 無限値

		//<!-- TYPE 	    inputType 	     --> <!-- Desctiption 			
		//STR 	        ACSII String 	 --> <!-- Any Character Strings(ASCII)	
		//ENUM 	        ENUMERATED 	     --> <!-- Enumerated Strings 			
		//ABS 	        ABSOLUTE 	     --> <!-- Absolute Value 			
		//REL 	        RELATIVE 	     --> <!-- Relative Value 			
		//DATE 	        DATE 	         --> <!-- Date(6 degit) MMDDYY 		
		//CAP 	        CAPTION 	     --> <!-- Caption(Firectory define name)	
		//NULL 	        NULL 	         --> <!-- Null				

        /// <summary>
        /// パラメータの状態
        /// </summary>
        public enum EnParamType
        {
            /// <summary>
            /// The members match the text tokens STR, ENUM, ABS, REL, DATE and CAP;
            /// ReplaceTextToEnum maps any other token to TYPE_NULL.
            /// </summary>
            TYPE_STRING = 0,    //!<文字列
            TYPE_ENUM,          //!<列挙型
            TYPE_ABSOLUTE,      //!<数値(絶対値)
            TYPE_RELATIVE,      //!<数値(相対値)
            /// <summary>
            /// IsNumeral counts DATE as numeric, so the unit and limits are read for it too. Its
            /// values are digit strings that get slashes after the fourth and sixth characters.
            /// </summary>
            TYPE_DATE,          //!<日時
            TYPE_CAPTION,       //!<Caption
            TYPE_NULL           //!<Null
        }

        private string identifier_;                               //!<識別名
        private string name_;                                     //!<英語名
        private string nameJp_;                                   //!<日本語名
        /// <summary>
        /// Null means the parameter is visible in no mode at all (see IsVisible).
        /// </summary>
        private string[] visibleModes_;                           //!<表示するモード
        private string[] editableModes_;                          //!<編集可能なモード
        /// <summary>
        /// Maps a mode name to a comma-separated English list. GetValueListEnglish reads it, and it
        /// serves as the command form in every conversion.
        /// </summary>
        private Hashtable valueListTable_ = new Hashtable();      //!<値リスト
        /// <summary>
        /// Has the same keys as valueListTable_ but holds Japanese lists. It is used for display
        /// only when the table as a whole is non-empty.
        /// </summary>
        private Hashtable valueListTableJp_ = new Hashtable();    //!<値リスト(日本語)
        /// <summary>
        /// Maps a mode name to a stored value (an enum index or a scaled integer, as text).
        /// UpdateIntialValue keeps only the entries that differ from MODE_DEFAULT.
        /// </summary>
        private Hashtable initialValueTable_ = new Hashtable();   //!<初期値
        private string unit_;                                     //!<単位
        private EnParamType type_;                                //!<パラメータタイプ
        private int min_;                                         //!<最小値
        private int increment_;                                   //!<増減値
        private int max_;                                         //!<最大値
        /// <summary>
        /// Number of implied decimal places in stored integers: with 1, the stored 15 means 1.5.
        /// </summary>
        private int decimalPoint_;                                //!<小数点位置
        /// <summary>
        /// Maps a sleeve code to its display text. It is filled only when the identifier is
        /// SLEEVETYPE and stays empty otherwise.
        /// </summary>
        Hashtable sleeveTable_ = new Hashtable();

        /// <summary>
        /// 日本語を使用するかどうか
        /// </summary>
        private bool isJapanese
        {
            get
            {
                return FsmText.isJapanese;
            }
        }

        #region プロパティ
        public string identifier
        {
            get { return identifier_; }
        }

        public string name
        {
            get
            {
                // A Japanese name that is set but empty still wins over the English name here;
                // only null falls back.
                if (isJapanese && nameJp_ != null)
                {
                    // 日本語名が設定されていたら日本語名を返す
                    return nameJp_;
                }

                // 日本語名が設定されていなければ英語名を返す
                return name_;
            }
        }

        public string unit
        {
            get { return unit_; }
        }

        public EnParamType type
        {
            get { return type_; }
        }

        private Hashtable displayValueListTable
        {
            get
            {
                // The choice covers the whole table, not each mode. If only some modes have
                // Japanese lists, a mode without one falls through in GetValueList to the Japanese
                // MODE_DEFAULT entry, not to its own English list.
                if (isJapanese && valueListTableJp_.Count > 0)
                {
                    // 表示する値リストが日本語であり、日本語値リストが設定されていたら日本語値リストを返す
                    return valueListTableJp_;
                }

                // 表示する値リストが日本語であるが、日本語値リストが設定されていない場合
                // ※ 日本語値リストが設定されていなくても、日本語表示の場合は英語名で表示したほうが良い。

                return valueListTable_;
            }
        }

        private Hashtable initialValueTable
        {
            get { return initialValueTable_; }
        }
        public int min
        {
            get { return min_; }
        }
        public int increment
        {
            get { return increment_; }
        }
        public int max
        {
            get { return max_; }
        }
        public int decimalPoint
        {
            get { return decimalPoint_; }
        }

        #endregion

        /// <summary>
        /// クローンを作成する
        /// </summary>
        /// <returns></returns>
        public ParameterDefinition Clone()
        {
            // Hashtable.Clone and array Clone copy entries shallowly. The stored values are
            // strings, so later changes to the clone's tables, such as UpdateIntialValue, do not
            // reach the original.
            ParameterDefinition clone = new ParameterDefinition();
            clone.decimalPoint_ = decimalPoint_;
            if (editableModes_ != null)
            {
                clone.editableModes_ = (string[])editableModes_.Clone();
            }
            else
            {
                clone.editableModes_ = null;
            }
            clone.identifier_ = identifier_;
            clone.increment_ = increment_;
            if (initialValueTable_ != null)
            {
                clone.initialValueTable_ = (Hashtable)initialValueTable_.Clone();
            }
            else
            {
                clone.initialValueTable_ = null;
            }
            clone.max_ = max_;
            clone.min_ = min_;
            clone.name_ = name_;
            clone.nameJp_ = nameJp_;
            clone.type_ = type_;
            clone.unit_ = unit_;
            // sleeveTable_ is cloned without a null check because its field initializer creates it
            // and nothing here sets it to null.
            clone.sleeveTable_ = (Hashtable)sleeveTable_.Clone();
            if (valueListTable_ != null)
            {
                clone.valueListTable_ = (Hashtable)valueListTable_.Clone();
            }
            else
            {
                valueListTable_ = null;
            }
            if (valueListTableJp_ != null)
            {
                clone.valueListTableJp_ = (Hashtable)valueListTableJp_.Clone();
            }
            else
            {
                clone.valueListTableJp_ = null;
            }
            if (visibleModes_ != null)
            {
                clone.visibleModes_ = (string[])visibleModes_.Clone();
            }
            else
            {
                clone.visibleModes_ = null;
            }

            return clone;
        }

        #region コンストラクタ

        /// <summary>
        /// Used by Clone, which assigns every field afterwards; the field initializers still create
        /// empty tables first.
        /// </summary>
        private ParameterDefinition()
        {
        }

        /// <summary>
        /// Two codes may share one display text ("60MM" and "60MMD" both show as "60mmS"), so the
        /// reverse lookup in SleeveTextToCode has to pick one. The BLANK code maps to itself.
        /// </summary>
        private void CreateSleeveTable()
        {
            sleeveTable_[MODE_BLANK] = MODE_BLANK;
            sleeveTable_["60MM"] = "60mmS";
            sleeveTable_["40MMS"] = "40mmS";
            sleeveTable_["40MMR"] = "40mmR";
            sleeveTable_["15MMB"] = "15mmS";
            sleeveTable_["20MMC"] = "20mmS";
            sleeveTable_["60MMD"] = "60mmS";
            sleeveTable_["28MMF"] = "28mmS";
            sleeveTable_["45MMF"] = "45mmS";

        }

        /// <summary>
        /// Looks a display text up in the sleeve table. "60mmS" gives the shorter code "60MM"; a text
        /// the table lacks has its "mm" upper-cased.
        /// </summary>
        private string SleeveTextToCode(string text)
        {
            string code = null;
            foreach (DictionaryEntry sleeve in sleeveTable_)
            {
                // Hashtable enumeration order is unspecified, so the shortest key wins to keep the
                // choice fixed. Two codes of equal length sharing one text would still depend on
                // that order.
                if ((string)sleeve.Value == text && (code == null || ((string)sleeve.Key).Length < code.Length))
                {
                    code = (string)sleeve.Key;
                }
            }
            // The fallback upper-cases only an "mm" that follows one to three digits, so "45mmX"
            // becomes "45MMX".
            return code != null ? code : Regex.Replace(text, ("([0-9]{1,3})mm"), "$1MM");
        }
        /// <summary>
        /// コンストラクタ(XmlFileの定義用)
        /// </summary>
        /// <param name="ID">識別名</param>
        /// <param name="paramElement">識別名エレメント</param>
        public ParameterDefinition(string ID, XmlElement paramElement)
        {
            // 識別名
            identifier_ = ID;
            // Both constructors build the sleeve table from the identifier alone, before any other
            // field is read.
            if (identifier == "SLEEVETYPE")
            {
                CreateSleeveTable();
            }
            // 英語名
            name_ = XMLTag.GetValueFromName(paramElement, "Name");
            // 日本語名
            nameJp_ = XMLTag.GetValueFromName(paramElement, "NameJp");
            // パラメータタイプを文字列から列挙体に変換
            type_ = ReplaceTextToEnum(XMLTag.GetValueFromName(paramElement, "Type"));
            // 表示するモードのリスト
            visibleModes_
                = DivideString(XMLTag.GetValueFromName(paramElement, "ModesForVisible"));
            // 編集可能なモードのリスト
            editableModes_
                = DivideString(XMLTag.GetValueFromName(paramElement, "ModesForEditable"));

            // モード毎の値リスト
            valueListTable_ = new Hashtable();
            // GetElementsByTagName searches all descendants, so deeper nested ValueList elements
            // are read too. Each one must carry a Mode attribute and a text child, and a repeated
            // Mode keeps the last value.
            XmlNodeList nodes = paramElement.GetElementsByTagName("ValueList");
            foreach (XmlElement node in nodes)
            {
                valueListTable_[node.Attributes["Mode"].Value] = node.FirstChild.Value;
            }
            // モード毎の値リスト(日本語)
            valueListTableJp_ = new Hashtable();
            nodes = paramElement.GetElementsByTagName("ValueListJp");
            foreach (XmlElement node in nodes)
            {
                valueListTableJp_[node.Attributes["Mode"].Value] = node.FirstChild.Value;
            }
            // モード毎の初期値リスト
            initialValueTable_ = new Hashtable();
            nodes = paramElement.GetElementsByTagName("InitialValue");
            foreach (XmlElement node in nodes)
            {
                initialValueTable_[node.Attributes["Mode"].Value] = node.FirstChild.Value;
            }

            // For the numeric types (ABS, REL, DATE), the four limits must parse as integers, or
            // Int32.Parse throws out of the constructor.
            if (IsNumeral())
            {
                // 数値の場合のみ追加情報
                unit_ = XMLTag.GetValueFromName(paramElement, "Unit");
                min_ = Int32.Parse(XMLTag.GetValueFromName(paramElement, "Minimum"));
                increment_ = Int32.Parse(XMLTag.GetValueFromName(paramElement, "Increment"));
                max_ = Int32.Parse(XMLTag.GetValueFromName(paramElement, "Maximum"));
                decimalPoint_ = Int32.Parse(XMLTag.GetValueFromName(paramElement, "DecimalPoint"));
            }
        }

        /// <summary>
        /// 要素生成
        /// </summary>
        /// <param name="document">親エレメント</param>
        /// <returns></returns>
        public XmlElement CreateElement(XmlDocument document)
        {
            // Writes the same child tags the XML constructor reads, so the element can be read
            // back. The identifier is not written here; that constructor takes it as a separate
            // argument.
            XmlElement element = document.CreateElement("Parameter");

            XmlElement childElement = document.CreateElement("Name");
            XmlText textNode = document.CreateTextNode(name_);
            childElement.AppendChild(textNode);
            element.AppendChild(childElement);

            childElement = document.CreateElement("NameJp");
            textNode = document.CreateTextNode(nameJp_);
            childElement.AppendChild(textNode);
            element.AppendChild(childElement);

            childElement = document.CreateElement("Type");
            textNode = document.CreateTextNode(ReplaceEnumToText(type));
            childElement.AppendChild(textNode);
            element.AppendChild(childElement);

            // A null mode list is left out instead of being written as empty.
            if (visibleModes_ != null)
            {
                childElement = document.CreateElement("ModesForVisible");
                textNode = document.CreateTextNode(CombineString(visibleModes_));
                childElement.AppendChild(textNode);
                element.AppendChild(childElement);
            }

            if (editableModes_ != null)
            {
                childElement = document.CreateElement("ModesForEditable");
                textNode = document.CreateTextNode(CombineString(editableModes_));
                childElement.AppendChild(textNode);
                element.AppendChild(childElement);
            }

            string[] keys = new String[valueListTable_.Count];
            XmlAttribute attribute;
            valueListTable_.Keys.CopyTo(keys, 0);
            // Keys are sorted so the output order does not depend on Hashtable order, and repeated
            // saves give the same XML.
            Array.Sort(keys);
            foreach (string key in keys)
            {
                childElement = document.CreateElement("ValueList");
                attribute = document.CreateAttribute("Mode");
                attribute.Value = key;
                childElement.Attributes.Append(attribute);
                textNode = document.CreateTextNode((string)valueListTable_[key]);
                childElement.AppendChild(textNode);
                element.AppendChild(childElement);
            }
            keys = new String[valueListTableJp_.Count];
            valueListTableJp_.Keys.CopyTo(keys, 0);
            Array.Sort(keys);
            foreach (string key in keys)
            {
                childElement = document.CreateElement("ValueListJp");
                attribute = document.CreateAttribute("Mode");
                attribute.Value = key;
                childElement.Attributes.Append(attribute);
                textNode = document.CreateTextNode((string)valueListTableJp_[key]);
                childElement.AppendChild(textNode);
                element.AppendChild(childElement);
            }

            keys = new String[initialValueTable_.Count];
            initialValueTable_.Keys.CopyTo(keys, 0);
            Array.Sort(keys);
            foreach (string key in keys)
            {
                childElement = document.CreateElement("InitialValue");
                attribute = document.CreateAttribute("Mode");
                attribute.Value = key;
                childElement.Attributes.Append(attribute);
                textNode = document.CreateTextNode((string)initialValueTable_[key]);
                childElement.AppendChild(textNode);
                element.AppendChild(childElement);
            }

            // Unit is written only when it is set. The four limits are written for every numeric
            // type, even when they still hold 0.
            if (IsNumeral())
            {
                if (unit != null)
                {
                    childElement = document.CreateElement("Unit");
                    textNode = document.CreateTextNode(unit);
                    childElement.AppendChild(textNode);
                    element.AppendChild(childElement);
                }

                childElement = document.CreateElement("Minimum");
                textNode = document.CreateTextNode(min.ToString());
                childElement.AppendChild(textNode);
                element.AppendChild(childElement);

                childElement = document.CreateElement("Increment");
                textNode = document.CreateTextNode(increment.ToString());
                childElement.AppendChild(textNode);
                element.AppendChild(childElement);

                childElement = document.CreateElement("Maximum");
                textNode = document.CreateTextNode(max.ToString());
                childElement.AppendChild(textNode);
                element.AppendChild(childElement);

                childElement = document.CreateElement("DecimalPoint");
                textNode = document.CreateTextNode(decimalPoint.ToString());
                childElement.AppendChild(textNode);
                element.AppendChild(childElement);
            }

            return element;
        }

        /// <summary>
        /// コンストラクタ(EXEファイルの定義用)
        /// </summary>
        /// <param name="definition"></param>
        public ParameterDefinition(string definition)
        {
            // パイプライン(|)でパラメータを分割する
            string[] fields = definition.Split('|');

            //ワードID
            identifier_ = fields[0].Trim().ToUpper();
            // After splitting on '|', the fields are: 0 identifier (upper-cased), 1 name, 2
            // Japanese name, 3 type token, 4 visible modes, 5 editable modes, 6 value lists, 7
            // Japanese value lists, 8 initial values, 9 unit, 10 minimum, 11 increment, 12
            // maximum, 13 decimal point.
            if (identifier == "SLEEVETYPE")
            {
                CreateSleeveTable();
            }
            //ワード名
            name_ = fields[1].Trim();
            //ワード説明：日本語表示
            nameJp_ = fields[2].Trim();
            //パラメータタイプ
            type_ = ReplaceTextToEnum(fields[3].Trim());

            //入力タイプキャプションは以下の入力がない
            if (type == EnParamType.TYPE_CAPTION)
            {
                // A caption stops after its type. Its mode lists stay null, so IsVisible and
                // IsEditable return false for it.
                return;
            }

            //使用用途別リストの有無：8パターン
            if (fields.Length <= 4)
            {
                // When there are more than four fields, fields 5 to 8 must all exist, because they
                // are indexed without a length check.
                return;
            }
            if (fields[4].Trim() != "")
            {
                // Spaces around commas are removed before splitting, so " A , B" trims to "A , B"
                // and becomes ["A", "B"].
                visibleModes_ = System.Text.RegularExpressions.Regex.Replace(fields[4].Trim(), "\\s*,\\s*", ",").Split(',');
            }
            if (fields[5].Trim() != "")
            {
                editableModes_ = System.Text.RegularExpressions.Regex.Replace(fields[5].Trim(), "\\s*,\\s*", ",").Split(',');
            }
            //ワードリスト初期値
            valueListTable_ = CreateTable(fields[6].Trim());
            //ワードリスト初期値（日本語）
            valueListTableJp_ = CreateTable(fields[7].Trim());
            //ワード初期値
            initialValueTable_ = CreateTable(fields[8].Trim());

            // Non-numeric types keep the unit null and the limits at 0; numeric types need fields
            // 9 to 13.
            if (!IsNumeral())
            {
                // 数値でない場合は追加情報は無し
                return;
            }
            //単位
            if (fields[9].Trim() != "")
            {
                // An empty unit field leaves unit_ null, and CreateElement then leaves Unit out.
                unit_ = fields[9].Trim();
            }
            //最小値
            min_ = Int32.Parse(fields[10]);
            //増減値
            increment_ = Int32.Parse(fields[11]);
            //最大値
            max_ = Int32.Parse(fields[12]);
            //小数点位置
            decimalPoint_ = Int32.Parse(fields[13]);
        }

        /// <summary>
        /// ハッシュテーブルを作成します。
        /// </summary>
        /// <param name="keyAndValue">キーと値</param>
        /// <returns>キー、値,</returns>
        private Hashtable CreateTable(string keyAndValue)
        {
            // Entries are separated by ';' and each has the form "modes:list", with the modes
            // comma-separated. For example, "MODE_DEFAULT:OFF,ON;M1, M2:LOW,HIGH" maps
            // MODE_DEFAULT to "OFF,ON" and both M1 and M2 to "LOW,HIGH". Entries without ':' are
            // skipped, so an empty field gives an empty table. Text after a second ':' is dropped,
            // and a later entry for the same mode replaces an earlier one.
            Hashtable hashTable = new Hashtable();

            foreach (string entry in keyAndValue.Split(';'))
            {

                //指定したmodeに":(分割文字)"が存在する場合
                if (entry.IndexOf(':') >= 0)
                {
                    //modeから":"の前後で分割
                    string[] modesAndList = entry.Split(':');
                    string[] modes = modesAndList[0].Split(',');
                    string wordList = modesAndList[1].Trim();
                    //識別用
                    foreach (string mode in modes)
                    {
                        //keyに":"で分割したmodeの値を格納する
                        hashTable[mode.Trim()] = wordList;
                    }
                }
            }

            return hashTable;
        }

        #endregion

        #region メソッド

        /// <summary>
        /// Takes a value in command form, turns it into display text with ReplaceCommandToText and
        /// then into the stored form with ReplaceTextToValue. It stores the result for mode only
        /// when it differs from the MODE_DEFAULT entry. Example: an ENUM with English list "OFF,ON"
        /// and default initial value "0". Updating M1 with "ON" finds index 1 and stores "1".
        /// Updating with "OFF" gives "0", which leaves M1 without an entry, so GetInitial falls
        /// back to the default.
        /// </summary>
        public void UpdateIntialValue(string mode, string text)
        {
            //ModeにてIntialValueが取得できるかどうか
            if (initialValueTable[mode] != null)
            {
                //既に格納されているMODEを削除する
                initialValueTable_.Remove(mode);
            }

            //入力値を取得
            String inputValue = ReplaceTextToValue(ReplaceCommandToText(text, mode), mode);

            // An empty result, such as any value other than BLANK in BLANK mode, leaves the mode
            // with no entry of its own.
            if (inputValue == "")
            {
                return;
            }
            else if (inputValue != (string)initialValueTable[MODE_DEFAULT])
            {
                // When mode is MODE_DEFAULT itself, its entry was just removed, so the comparison
                // is against null and a non-null result is added back.
                initialValueTable_.Add(mode, inputValue);
            }
        }

        /// <summary>
        /// パラメータタイプを文字列から列挙体に変換
        /// </summary>
        /// <param name="value">パラメータタイプ(text)</param>
        /// <returns>パラメータタイプ(enum)</returns>
        private EnParamType ReplaceTextToEnum(String value)
        {
            switch (value)
            {
                case "STR":
                    return EnParamType.TYPE_STRING;
                case "ENUM":
                    return EnParamType.TYPE_ENUM;
                case "ABS":
                    return EnParamType.TYPE_ABSOLUTE;
                case "REL":
                    return EnParamType.TYPE_RELATIVE;
                case "DATE":
                    return EnParamType.TYPE_DATE;
                case "CAP":
                    return EnParamType.TYPE_CAPTION;
                default:
                    return EnParamType.TYPE_NULL;
            }
        }

        /// <summary>
        /// パラメータタイプを列挙体から文字列に変換
        /// </summary>
        /// <param name="value">パラメータタイプ(enum)</param>
        /// <returns>パラメータタイプ(text)</returns>
        private string ReplaceEnumToText(EnParamType value)
        {
            switch (value)
            {
                case EnParamType.TYPE_STRING:
                    return "STR";
                case EnParamType.TYPE_ENUM:
                    return "ENUM";
                case EnParamType.TYPE_ABSOLUTE:
                    return "ABS";
                case EnParamType.TYPE_RELATIVE:
                    return "REL";
                case EnParamType.TYPE_DATE:
                    return "DATE";
                case EnParamType.TYPE_CAPTION:
                    return "CAP";
                // TYPE_NULL gives null here, so an unknown type token does not round-trip to its
                // original text.
                default:
                    return null;
            }
        }

        /// <summary>
        /// 文字列を分割する
        /// </summary>
        /// <param name="sourceString">分割前</param>
        /// <returns>分割後</returns>
        private string[] DivideString(string sourceString)
        {
            if (sourceString == null)
            {
                return null;
            }

            // Items are not trimmed, so "A, B" gives "A" and " B", unlike the text constructor's
            // mode parsing.
            return sourceString.Split(',');
        }

        /// <summary>
        /// 文字列を結合する
        /// </summary>
        /// <param name="stringArray">結合前</param>
        /// <returns>結合後</returns>
        private string CombineString(string[] stringArray)
        {
            if (stringArray == null)
            {
                return null;
            }

            return string.Join(",", stringArray);
        }

        /// <summary>
        /// パラメータを表示するかどうか
        /// </summary>
        /// <param name="mode">現在の用途モード</param>
        /// <returns>表示するかどうか</returns>
        public bool IsVisible(string mode)
        {
            // 表示要求モードが設定されていないので表示しない
            if (visibleModes_ == null)
            {
                return false;
            }

            if (mode == null)
            {
                // モード指定なしなら表示
                return true;
            }

            // MODE_ALL covers every named mode except BLANK. With ["ALL_MODE"], mode "M1" is
            // visible, but "BLANK" is not unless "BLANK" is also listed.
            if (mode != MODE_BLANK
                && Array.IndexOf(visibleModes_, MODE_ALL) >= 0)
            {
                // modesForVisible に MODE_ALL が設定されていて、
                // 現在の用途モードがブランクでなければ表示
                return true;
            }

            // modesForVisible に現在の用途モードがあれば表示
            return ((Array.IndexOf(visibleModes_, mode) >= 0));
        }

        /// <summary>
        /// パラメータを編集できるかどうか
        /// </summary>
        /// <param name="mode">現在の用途モード</param>
        /// <returns>編集できるかどうか</returns>
        public bool IsEditable(string mode)
        {

            if (editableModes_ == null)
            {
                return false;
            }

            if (mode == null)
            {
                // モード指定なしなら編集可能
                return true;
            }

            // The same rules as IsVisible, applied to the editable list.
            if (mode != MODE_BLANK
                && Array.IndexOf(editableModes_, MODE_ALL) >= 0)
            {
                // modesForEditable に MODE_ALL が設定されていて、
                // 現在の用途モードがブランクでなければ編集可能
                return true;
            }

            // modesForEditable に現在の用途モードがあれば編集可能
            return ((Array.IndexOf(editableModes_, mode) >= 0));

        }

        /// <summary>
        /// 数値入力タイプかどうか
        /// </summary>
        /// <returns>数値入力タイプかどうか</returns>
        public bool IsNumeral()
        {
            // DATE counts here, so DATE parameters also read and write the unit and limits.
            return ((type == EnParamType.TYPE_ABSOLUTE)
                || (type == EnParamType.TYPE_RELATIVE)
                || (type == EnParamType.TYPE_DATE));
        }

        /// <summary>
        /// モード別の値リストを取得する
        /// </summary>
        /// <param name="mode">指定する用途モード</param>
        /// <returns>モード別の値リスト</returns>
        public string[] GetValueList(string mode)
        {
            string valueList;
            // Returns null when neither mode nor MODE_DEFAULT has a list. The list follows the
            // display language.
            if (mode == null || displayValueListTable[mode] == null)
            {
                // 用途モード不明 or 指定した用途モードがリストに未登録なら、共通モードを使用
                valueList = (string)displayValueListTable[MODE_DEFAULT];
            }
            else
            {
                // 指定した用途モードの値リストを返す
                valueList = (string)displayValueListTable[mode];
            }

            return DivideString(valueList);
        }

        public string[] GetValueListEnglish(string mode)
        {
            string[] sleeveTypeList;
            // For SLEEVETYPE the mode is ignored and every sleeve code is returned, in Hashtable
            // order, so that order is not fixed.
            if (identifier == "SLEEVETYPE")
            {
                sleeveTypeList = new String[sleeveTable_.Count];
                sleeveTable_.Keys.CopyTo(sleeveTypeList, 0);
                return sleeveTypeList;
            }
            string valueList;
            // Always uses the English table, whatever the display language, because this is the
            // command form the conversions rely on.
            if (mode == null || valueListTable_[mode] == null)
            {
                // 用途モード不明 or 指定した用途モードがリストに未登録なら、共通モードを使用
                valueList = (string)valueListTable_[MODE_DEFAULT];
            }
            else
            {
                // 指定した用途モードの値リストを返す
                valueList = (string)valueListTable_[mode];
            }

            return DivideString(valueList);
        }

        /// <summary>
        /// ロケールの値リストを取得する
        /// </summary>
        /// <param name="locale">指定するロケール</param>
        /// <returns>ロケールの値リスト</returns>
        public string[] GetLanguageList(string locale)
        {
            // Only the LANGUAGE parameter has per-locale lists. The locale is used as the key into
            // the display table in place of a mode, with no MODE_DEFAULT fallback. Every failure
            // case returns an empty array, never null.
            if (identifier != "LANGUAGE")
            {
                // LANGUAGEパラメータではない
                return new string[] { };
            }

            if (locale == null || locale == "")
            {
                // ロケールが指定されていない
                return new string[] { };
            }

            string valueList = (string)displayValueListTable[locale];
            if (valueList == null || valueList == "")
            {
                // ロケールに対するリストが定義されていない
                return new string[] { };
            }

            return DivideString(valueList);
        }

        /// <summary>
        /// モード別の初期値を取得する
        /// </summary>
        /// <param name="mode">指定する用途モード</param>
        /// <returns>モード別の初期値</returns>
        public string GetInitial(string mode)
        {
            string initial;
            // Looks up the initial value with the same fallback as GetValueList and returns it as
            // display text. A null mode is passed on, and GetValueList again falls back to
            // MODE_DEFAULT.
            if (mode == null || initialValueTable[mode] == null)
            {
                // 用途モード不明 or 指定した用途モードがリストに未登録なら、共通モードを使用
                initial = (string)initialValueTable[MODE_DEFAULT];
            }
            else
            {
                // 指定した用途モードの初期値を返す
                initial = (string)initialValueTable[mode];
            }

            return ReplaceValueToText(initial, mode);
        }

        /// <summary>
        /// 数値から文字に変換する
        /// </summary>
        /// <param name="value">変換前(英語の値を保存しているわけではない"数値")</param>
        /// <returns>変換後(日本語、英語が表示される)</returns>
        public string ReplaceCommandToText(string value, string mode)
        {
            // Turns a command-form value into display text. Numbers go through ConvertLangage
            // (English list in, display list out), enums map by position from the English list to
            // the display list, and dates gain slashes.
            if (value == null)
            {
                return "";
            }

            if (mode == MODE_BLANK && value != MODE_BLANK)
            {
                return "";
            }

            //無限値の文字を判断がつかない為、個別に変更する
            switch (type)
            {
                case EnParamType.TYPE_ABSOLUTE:
                    //無限値の取得
                    if (value == INFINITY)
                        return "∞";
                    // Example with English list "0,CENTER,L,R", display list "0,MID,LEFT,RIGHT"
                    // and decimalPoint 1: "L1.5" parses to -15 and is shown as "LEFT1.5".
                    return ConvertLangage(value, mode, false);
                case EnParamType.TYPE_RELATIVE:
                    //無限値の取得
                    if (value == INFINITY)
                        return "∞";
                    return ConvertLangage(value, mode, false);
                case EnParamType.TYPE_ENUM:
                    //スリーブタイプ
                    if (identifier == "SLEEVETYPE")
                    {
                        // A code that is missing from the sleeve table gives null here, not the
                        // value.
                        return (string)sleeveTable_[value];
                    }
                    if (identifier == "LANGUAGE")
                    {
                        // LANGUAGE lists are keyed by the current locale, so the locale replaces
                        // the mode for both lookups below.
                        mode = FsmParam.locale;
                    }
                    String result;
                    try
                    {
                        //値リスト毎にインデックスを取得
                        int index = Array.IndexOf(GetValueListEnglish(mode), value);

                        //インデックス毎に日本語値or英語値を変換
                        result = GetValueList(mode)[index];
                    }
                    catch
                    {
                        result = value;
                    }
                    return result;
                case EnParamType.TYPE_DATE:
                    // Inserting at 6 first keeps position 4 pointing into the original string:
                    // "12345678" becomes "123456/78" and then "1234/56/78". A value shorter than
                    // six characters throws.
                    return value.Insert(6, "/").Insert(4, "/");
                default:
                    return value;
            }

        }
        /// <summary>
        /// 数値から文字に変換する
        /// </summary>
        /// <param name="value">変換前(英語の値を保存しているわけではない"数値")</param>
        /// <returns>変換後(日本語、英語が表示される)</returns>
        public string ReplaceValueToText(string value, string mode = MODE_DEFAULT)
        {
            // Turns a stored value into display text. Stored enums are indices into the display
            // list. Stored numbers are integers scaled by decimalPoint and shaped by a list of the
            // form "base,baseText[,minusPrefix,plusPrefix]".
            if (value == null)
            {
                return "";
            }

            // 入力タイプがストリング
            if (type == EnParamType.TYPE_STRING)
            {
                // 何も変換しない
                return value;
            }

            if (type == EnParamType.TYPE_DATE)
            {
                // 0999/12/31保持、9999/99/99表示
                return value.Insert(6, "/").Insert(4, "/");
            }

            // 上記以外では、Enum値かSign付数値以外はありえないはず(変換不可能なため、一旦ここでreturn)
            int valueInt;
            try
            {
                // For the types that reach this point, anything that is not an integer, such as
                // "INFINITY", comes back unchanged.
                valueInt = Int32.Parse(value);
            }
            catch
            {
                return value;
            }

            // Enum
            if (type == EnParamType.TYPE_ENUM)
            {
                // インデックス毎に日本語値or英語値を変換
                return GetValueList(mode)[valueInt];
            }

            // 数値
            string result = null;
            // Example with list "0,CENTER,L,R" and decimalPoint 1: 0 gives "CENTER", -15 gives
            // "L1.5" and 20 gives "R2.0". The printed number is the absolute value, not the
            // distance from base. A list with fewer than two items leaves the result null.
            string[] splitList = GetValueList(mode);
            if (splitList != null)
            {
                if (splitList.Length >= 4)
                {
                    int base_ = Int32.Parse(splitList[0]);
                    string baseStr = splitList[1];
                    string minusStr = splitList[2];
                    string plusStr = splitList[3];
                    if (valueInt == base_)
                    {
                        result = baseStr;
                    }
                    else if (valueInt < base_)
                    {
                        result = minusStr + IntToStrDecimal(Math.Abs(valueInt));
                    }
                    else if (valueInt > base_)
                    {
                        result = plusStr + IntToStrDecimal(Math.Abs(valueInt));
                    }
                }
                else if (splitList.Length >= 2)
                {
                    // With only "base,baseText", values other than base print as plain signed
                    // decimals, so -15 gives "-1.5".
                    int base_ = Int32.Parse(splitList[0]);
                    string baseStr = splitList[1];
                    if (valueInt == base_)
                    {
                        result = baseStr;
                    }
                    else
                    {
                        result = IntToStrDecimal(valueInt);
                    }
                }
            }
            else
            {
                // With no list at all, the value prints as a plain scaled decimal, so 1230 with
                // decimalPoint 2 gives "12.30".
                result = IntToStrDecimal(valueInt);
            }

            return result;
        }

        /// <summary>
        /// 文字から数値に変換する
        /// </summary>
        /// <param name="text">数値(英語の値を保存しているわけではない"数値")</param>
        /// <returns>文字(日本語、英語が表示される)</returns>
        public string ReplaceTextToCommand_(string text, string mode)
        {
            // Turns display text back into command form. Unlike ReplaceTextToCommand, it maps "∞"
            // for both ABS and REL, does not switch LANGUAGE to the locale, and checks for null or
            // empty before anything else.
            if (text == null || text == "")
            {
                return text;
            }

            //無限値の文字を判断がつかない為、個別に変更する
            switch (type)
            {
                case EnParamType.TYPE_ABSOLUTE:
                    //無限値の取得
                    if (text == "∞")
                        return INFINITY;
                    return ConvertLangage(text, mode, true);
                case EnParamType.TYPE_RELATIVE:
                    //無限値の取得
                    if (text == "∞")
                        return INFINITY;
                    return ConvertLangage(text, mode, true);
                case EnParamType.TYPE_ENUM:
                    if (identifier == "SLEEVETYPE")
                    {
                        return SleeveTextToCode(text);
                    }
                    String result;
                    // Text missing from the display list makes the English lookup throw, and the
                    // catch keeps the text as the command.
                    try
                    {
                        //値リスト毎にインデックスを取得
                        int index = Array.IndexOf(GetValueList(mode), text);
                        //インデックス毎に日本語値or英語値を変換
                        result = GetValueListEnglish(mode)[index];
                    }
                    catch
                    {
                        result = text;
                    }
                    return result;
                case EnParamType.TYPE_DATE:
                    // Every non-digit is dropped, so "1234/56/78" becomes "12345678".
                    return Regex.Replace(text, "[^0-9]", "");
                default:
                    return text;
            }
        }
        /// <summary>
        /// 文字から数値に変換する
        /// </summary>
        /// <param name="text">数値(英語の値を保存しているわけではない"数値")</param>
        /// <returns>文字(日本語、英語が表示される)</returns>
        public string ReplaceTextToCommand(string text, string mode)
        {
            // Turns display text into command form, and the order of checks matters. SLEEVETYPE is
            // handled before the type and before the null check, and STRING is returned unchanged.
            // Only ABS maps "∞" to INFINITY, so a REL "∞" goes on to ConvertLangage.
            if (identifier == "SLEEVETYPE")
            {
                return SleeveTextToCode(text);
            }
            // 入力タイプがストリング
            if (type == EnParamType.TYPE_STRING)
            {
                // 何も変換しない
                return text;
            }

            if (text == null || text == "")
            {
                return text;
            }

            if (type == EnParamType.TYPE_DATE)
            {
                return Regex.Replace(text, "[^0-9]", "");
            }

            // Enum
            if (type == EnParamType.TYPE_ENUM)
            {
                if (identifier == "LANGUAGE")
                {
                    // Uses the same locale switch as ReplaceCommandToText, so both directions use
                    // the same LANGUAGE list.
                    mode = FsmParam.locale;
                }
                String result;

                try
                {
                    //値リスト毎にインデックスを取得
                    int index = Array.IndexOf(GetValueList(mode), text);
                    //インデックス毎に日本語値or英語値を変換
                    result = GetValueListEnglish(mode)[index];
                }
                catch
                {
                    //変換後の値を取得できない場合は、
                    //同定していた値を返して、コマンドを設定する
                    result = text;
                }
                return result;
            }
            else // 数値
            {
                if (type == EnParamType.TYPE_ABSOLUTE)
                {
                    //無限値の取得
                    if (text == "∞")
                        return INFINITY;
                }
                // With toCommand true, the text is parsed with the display list and rendered with
                // the English list. Using the lists from ReplaceCommandToText's example, "LEFT1.5"
                // gives "L1.5".
                return ConvertLangage(text, mode, true);
            }
        }

        /// <summary>
        /// 文字から値に変換する
        /// </summary>
        /// <param name="text">数値(日本語、英語が表示される)</param>
        /// <returns>文字(英語の値を保存しているわけではない"数値")</returns>
        public string ReplaceTextToValue(string text, string mode)
        {
            // The inverse of ReplaceValueToText: turns display text into the stored value.
            // UpdateIntialValue uses it to build initial values.
            if (text == null || text == "")
            {
                return text;
            }

            // 入力タイプがストリング
            if (type == EnParamType.TYPE_STRING)
            {
                // 何も変換しない
                return text;
            }

            if (type == EnParamType.TYPE_DATE)
            {
                return Regex.Replace(text, "[^0-9]", "");
            }

            // Enum
            if (type == EnParamType.TYPE_ENUM)
            {
                // 値リスト毎にインデックスを取得
                int index = Array.IndexOf(GetValueList(mode), text);
                // インデックスを文字列に変換して返す(リストにない文字は空文字)
                return index >= 0 ? index.ToString() : "";
            }

            // 数値
            int result = 0;
            // Checks for an exact match with baseText first, then looks for the minus prefix
            // before the plus prefix anywhere in the text and strips it. With list "0,CENTER,L,R"
            // and decimalPoint 1, "L1.5" gives "-15" and "CENTER" gives "0". Text with neither
            // prefix is parsed as it stands. A one-item list leaves the result at 0.
            string[] splitList = GetValueList(mode);
            if (splitList != null)
            {
                if (splitList.Length >= 4)
                {
                    int base_ = Int32.Parse(splitList[0]);
                    string baseStr = splitList[1];
                    string minusStr = splitList[2];
                    string plusStr = splitList[3];
                    if (text == baseStr)
                    {
                        result = base_;
                    }
                    else if (text.IndexOf(minusStr) >= 0)
                    {
                        result = -StrDecimalToInt(text.Replace(minusStr, ""));
                    }
                    else if (text.IndexOf(plusStr) >= 0)
                    {
                        result = StrDecimalToInt(text.Replace(plusStr, ""));
                    }
                    else
                    {
                        result = StrDecimalToInt(text);
                    }
                }
                else if (splitList.Length >= 2)
                {
                    int base_ = Int32.Parse(splitList[0]);
                    string baseStr = splitList[1];
                    if (text == baseStr)
                    {
                        result = base_;
                    }
                    else
                    {
                        result = StrDecimalToInt(text);
                    }
                }
            }
            else
            {
                result = StrDecimalToInt(text);
            }

            return result.ToString();
        }

        /// <summary>
        /// Passes one number through two lists: the first parses text into a scaled integer and the
        /// second renders that integer as text. toCommand true parses with the display list and
        /// renders with the English one; false does the reverse. Empty text or a null parsing list
        /// returns the text as given. A parsing list with fewer than two items makes the number 0.
        /// A rendering list with fewer than two items returns the original text.
        /// </summary>
        private string ConvertLangage(string text, string mode, bool toCommand)
        {
            int result = 0;
            string[] splitList = toCommand ? GetValueList(mode) : GetValueListEnglish(mode);
            if (text == "" || splitList == null)
            {
                return text;
            }
            if (splitList.Length >= 4)
            {
                int base_ = Int32.Parse(splitList[0]);
                string baseStr = splitList[1];
                string minusStr = splitList[2];
                string plusStr = splitList[3];
                if (text == baseStr)
                {
                    result = base_;
                }
                else if (text.IndexOf(minusStr) >= 0)
                {
                    result = -StrDecimalToInt(text.Replace(minusStr, ""));
                }
                else if (text.IndexOf(plusStr) >= 0)
                {
                    result = StrDecimalToInt(text.Replace(plusStr, ""));
                }
                else
                {
                    result = StrDecimalToInt(text);
                }
            }
            else if (splitList.Length >= 2)
            {
                int base_ = Int32.Parse(splitList[0]);
                string baseStr = splitList[1];
                if (text == baseStr)
                {
                    result = base_;
                }
                else
                {
                    result = StrDecimalToInt(text);
                }
            }

            splitList = toCommand ? GetValueListEnglish(mode) : GetValueList(mode);
            if (splitList.Length >= 4)
            {
                int base_ = Int32.Parse(splitList[0]);
                string baseStr = splitList[1];
                string minusStr = splitList[2];
                string plusStr = splitList[3];
                if (result == base_)
                {
                    text = baseStr;
                }
                else if (result < base_)
                {
                    text = minusStr + IntToStrDecimal(Math.Abs(result));
                }
                else if (result > base_)
                {
                    text = plusStr + IntToStrDecimal(Math.Abs(result));
                }
            }
            else if (splitList.Length >= 2)
            {
                int base_ = Int32.Parse(splitList[0]);
                string baseStr = splitList[1];
                if (result == base_)
                {
                    text = baseStr;
                }
                else
                {
                    text = IntToStrDecimal(result);
                }
            }

            return text;
        }

        /// <summary>
        /// int型から小数点を考慮したStirng型に変換する
        /// </summary>
        /// <param name="value">変換前</param>
        /// <returns>変換後</returns>
        private string IntToStrDecimal(int value)
        {
            // Divides by 10 to the power of decimalPoint and prints exactly that many decimals: 15
            // with decimalPoint 1 gives "1.5", and 1230 with 2 gives "12.30". The text uses the
            // current culture's decimal separator, as StrDecimalToInt's parsing does.
            double scaled = value * Math.Pow(0.1, decimalPoint);
            return scaled.ToString("F" + decimalPoint.ToString());
        }

        /// <summary>
        /// String型からから小数点を考慮したint型に変換する
        /// </summary>
        /// <param name="value">変換前</param>
        /// <returns>変換後</returns>
        private int StrDecimalToInt(string value)
        {
            // With no decimals, the text must be a plain integer, so "1.5" throws. Otherwise
            // Convert.ToInt32 rounds halves to even, so "1.25" with decimalPoint 1 gives 12.
            if (decimalPoint == 0)
            {
                return Int32.Parse(value);
            }
            // Scales by decimalPoint places, so "12.3" and "12.30" both give 1230 for decimalPoint 2.
            return Convert.ToInt32(Double.Parse(value) * Math.Pow(10, decimalPoint));
        }

        /// <summary>
        /// データを受け取り、Hashtableに格納されているModeに従って変換する
        /// </summary>
        /// <param name="strArray"></param>
        /// <returns></returns>
		public string[] ReceiveDataToStr(string[] strArray, string mode = MODE_DEFAULT)
        {
            // Maps each input through the display list for mode, whose items have the form
            // "key=text". With "01=LOW,02=HIGH", ["02","01"] gives ["HIGH","LOW"]. The table must
            // hold an entry for that exact mode, because there is no MODE_DEFAULT fallback here.
            // If any input matches no key, the whole result is null; if a key repeats, the last
            // item wins. An empty input gives an empty array.
            string[] resultArray = new string[strArray.Length];
            for (int i = 0; i < resultArray.Length; i++)
            {
                resultArray[i] = null;
            }
            string[] valueArray = ((string)displayValueListTable[mode]).Split(',');
            try
            {
                for (int i = 0; i < strArray.Length; i++)
                {
                    for (int j = 0; j < valueArray.Length; j++)
                    {
                        string[] valueData = valueArray[j].Split('=');
                        if (strArray[i] == valueData[0])
                        {
                            resultArray[i] = valueData[1];
                        }
                    }
                }
            }
            catch
            {
                // Index 1 is read only for an item that matches, so an item without '=' fails only
                // when its text equals an input.
                return null;
            }
            for (int i = 0; i < resultArray.Length; i++)
            {
                if (resultArray[i] == null)
                {
                    return null;
                }
            }
            return resultArray;
        }

        public string[] StrToReceiveData(string[] strArray, string mode = MODE_DEFAULT)
        {

            // The inverse of ReceiveDataToStr: finds each text on the right of '=' and returns its
            // key, so ["HIGH"] gives ["02"] with the list above. Here every item's right side is
            // read, so any item without '=' makes the whole call return null.
            string[] resultArray = new string[strArray.Length];
            for (int i = 0; i < resultArray.Length; i++)
            {
                resultArray[i] = null;
            }

            string[] valueArray = ((string)displayValueListTable[mode]).Split(',');
            try
            {
                for (int i = 0; i < strArray.Length; i++)
                {
                    for (int j = 0; j < valueArray.Length; j++)
                    {
                        string[] valueData = valueArray[j].Split('=');
                        if (strArray[i] == valueData[1])
                        {
                            resultArray[i] = valueData[0];
                        }
                    }
                }
            }
            catch
            {
                return null;
            }
            for (int i = 0; i < resultArray.Length; i++)
            {
                if (resultArray[i] == null)
                {
                    return null;
                }
            }
            return resultArray;
        }

        #endregion
    }
}
