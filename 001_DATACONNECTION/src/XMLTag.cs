using System;
using System.Text;
using System.Xml;

namespace DATACONNECTION
{
    /// <summary>
    /// XMLタグ名・文字コード定数
    /// </summary>
    public static class XMLTag
    {
        public static string FILE_NAME
        {
            get
            {
                // This is a fixed absolute path, so the definition file has to be at this
                // location.
                return @"C:\Elnozo\12Series\DataConnection\definition.xml";
            }
        }

        ///<summary>
        ///XMLのバージョン
        ///</summary>
        public const string VERSION = "1.0";

        ///<summary>
        ///XMLの文字コード
        ///</summary>
        public const string CODE_NAME = "UTF-8";

        ///<summary>
        ///XMLの文字コード（System.Text.Encoding形式）
        ///</summary>
        public static readonly System.Text.Encoding CHAR_CODE = System.Text.Encoding.Unicode;

        ///<summary>
        ///Parameter定義タグ
        ///</summary>
        public const string TAG_PARAMETER_DEFINITION = "ParameterDefinition";

        ///<summary>
        ///適用機種タグ
        ///</summary>
        public const string TAG_MODEL_NAME = "ModelName";

        ///<summary>
        ///適用ファームバージョンタグ
        ///</summary>
        public const string TAG_FIRM_VERSION = "FirmwareVersion";

        ///<summary>
        ///適用シリアルナンバータグ
        ///</summary>
        public const string TAG_SERIAL_NUMBER = "SerialNumber";

        ///<summary>
        ///Parameterバージョンタグ
        ///</summary>
        public const string TAG_PARAMETER_VERSION = "ParameterVersion";

        ///<summary>
        ///Parameterバージョン（S）タグ
        ///</summary>
        public const string TAG_VERSION_S = "VersionS";

        ///<summary>
        ///Parameterバージョン（R）タグ
        ///</summary>
        public const string TAG_VERSION_R = "VersionR";

        ///<summary>
        ///Parameterグループタグ
        ///</summary>
        public const string TAG_PARAMETER_GROUP = "ParameterGroup";

        ///<summary>
        ///モードリストタグ
        ///</summary>
        public const string TAG_MODE_LIST = "ModeList";

        ///<summary>
        ///各パラメータ定義タグ
        ///</summary>
        public const string TAG_PARAMETER = "Parameter";

        ///<summary>
        ///名称タグ
        ///</summary>
        public const string TAG_NAME = "Name";

        ///<summary>
        ///日本語名称タグ
        ///</summary>
        public const string TAG_NAME_JP = "NameJp";

        ///<summary>
        ///表示形式タグ
        ///</summary>
        public const string TAG_TYPE = "Type";

        ///<summary>
        ///表示可能モードタグ
        ///</summary>
        public const string TAG_VISIBLE = "ModesForVisible";

        ///<summary>
        ///編集可能モードタグ
        ///</summary>
        public const string TAG_EDITABLE = "ModesForEditable";

        ///<summary>
        ///項目値タグ
        ///</summary>
        public const string TAG_VALUE_LIST = "ValueList";

        ///<summary>
        ///項目値のうち日本語表記のもの;
        ///</summary>
        public const string TAG_VALUE_LIST_JP = "ValueListJp";

        ///<summary>
        ///初期値タグ
        ///</summary>
        public const string TAG_INITIAL_VALUE = "InitialValue";

        ///<summary>
        ///単位タグ
        ///</summary>
        public const string TAG_UNIT = "Unit";

        ///<summary>
        ///範囲：最小タグ
        ///</summary>
        public const string TAG_MINUMUM = "Minimum";

        ///<summary>
        ///範囲：増分タグ
        ///</summary>
        public const string TAG_INCREMENT = "Increment";

        ///<summary>
        ///範囲：最大タグ
        ///</summary>
        public const string TAG_MAXIMUM = "Maximum";

        ///<summary>
        ///文字列型パラメータの小数点位置タグ
        ///</summary>
        public const string TAG_DECIMAL_POINT = "DecimalPoint";

        ///<summary>
        ///モード属性名
        ///</summary>
        public const string ATTR_MODE = "Mode";

        ///<summary>
        ///項目の位置属性名
        ///</summary>
        public const string ATTR_INDEX = "Index";

        ///<summary>
        ///区別文字属性名
        ///</summary>
        public const string ATTR_IDENTIFIER = "Identifier";

        /// <summary>
        /// モデル名属性名
        /// </summary>
        public const string ATTR_MODELNAME = "Model";

        ///<summary>
        ///文字列型指定文字列
        ///</summary>
        public const string STR_TYPE_STRING = "STR";

        ///<summary>
        ///列挙型の指定文字列
        ///</summary>
        public const string STR_TYPE_ENUM = "ENUM";

        ///<summary>
        ///整数型（絶対値）の指定文字列
        ///</summary>
        public const string STR_TYPE_ABSOLUTE = "ABS";

        ///<summary>
        ///整数型（変化量）の指定文字列
        ///</summary>
        public const string STR_TYPE_RELATIVE = "REL";

        ///<summary>
        ///日付型の指定文字列
        ///</summary>
        public const string STR_TYPE_DATE = "DATE";

        ///<summary>
        ///見出し行の指定文字列
        ///</summary>
        public const string STR_TYPE_CAPATION = "CAP";

        ///<summary>
        ///区切り行の指定文字列
        ///</summary>
        public const string STR_TYPE_VOID = "VOID";

        ///<summary>
        ///要素分解で使用する文字種
        ///</summary>
        public static readonly char[] DIVIDER = new char[] { ',' };

        ///<summary>
        ///指定されたタグのノードから指定されたタグ内の値を取り出します．
        ///直下のタグ以外は参照しません．存在しない場合はnullを返します．
        ///</summary>
        ///<param name="element">指定されたタグのノード</param>
        ///<param name="name">直下のタグからX値を取り出す</param>
        public static string GetValueFromName(XmlElement element, string name)
        {
            // Only direct children are searched; an empty element gives null.
            XmlNodeList children = element.SelectNodes(name);
            if (children.Count > 0 && children[0].FirstChild != null)
            {
                return children[0].FirstChild.Value;
            }
            else
            {
                return null;
            }
        }
    }
}
