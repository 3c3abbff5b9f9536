namespace DATACONNECTION_70
{
	/// <summary>
	/// SS-70　PC upgrade設定値(DTU-60SSの流用)
	/// </summary>
	internal static class FsmPCUGConst
	{
		public const string SERIES_NAME = "SS-70";
		/// <summary>
		/// USB VenderID
		/// </summary>
		public const short USB_VENDER_ID = 4675;
		/// <summary>
		/// USB ProductID
		/// </summary>
		public const short USB_PRODUCT_ID = 6;
		/// <summary>
		/// PCUGモードにする
		/// </summary>
		public const byte COMMAND_UPGRADE_MODE = 0x00;
		public const byte COMMAND_ERASE = 0x22;
		public const byte COMMAND_WRITE = 0x20;
		public const byte COMMAND_READ  = 0x21;
		/// <summary>
		/// 再起動
		/// </summary>
		public const byte COMMAND_RESTART   = 0xFF;

		/// <summary>
		/// モデル名読み込み
		/// </summary>
		public const byte COMMAND_FOR_MODELNAME = 0x23;
		/// <summary>
		/// バージョン番号読み込み
		/// </summary>
		public const byte COMMAND_FOR_VERSION = 0x24;
		/// <summary>
		/// USBコマンド部分のサイズ
		/// </summary>
		public const int COMMAND_LENGTH = 8;
		/// <summary>
		/// アドレスオフセット
		/// </summary>
		public const uint ADDRESS_OFFSET = 0x00000000;
		/// <summary>
		/// ROM始まりアドレス
		/// </summary>
		public const uint ADDRESS_ROM_START = 0x00000000;
		/// <summary>
		/// ROMサイズ( バイト単位,8M)
		/// </summary>
		public const uint ADDRESS_ROM_SIZE  = 0x00800000;
		/// <summary>
		/// ROM終わりアドレス
		/// </summary>
		public const uint ADDRESS_ROM_END = 0x007FFFFF;
		/// <summary>
		/// 0x10000 = 64 KiB, so the program region starts right after sector 0.
		/// </summary>
		public const uint ADDRESS_PROGRAM_START = 0x00010000;	//実行プログラム開始→64K
		public const uint ADDRESS_PROGRAM_END = 0x7FFFFF;	// 実行プログラム終了

		public const uint ADDRESS_OF_MODEL = 0x007F0000;
		/// <summary>
		/// The version block sits INFORMATION_LENGTH (16) bytes after the model block: 0x7F0000 +
		/// 0x10 = 0x7F0010.
		/// </summary>
		public const uint ADDRESS_OF_VERSION = 0x007F0010;
		/// <summary>
		/// モデル、バージョン情報レングス
		/// </summary>
		public const int INFORMATION_LENGTH = 16;
		/// <summary>
		/// バージョン情報中の位置
		/// </summary>
		public const int TEST_VERSION_POSITION = 8;

		/// <summary>
		/// セクタ番号のスタート番号(実行領域)
		/// </summary>
		public const int SECTOR_PROGRAM_START = 1;
		/// <summary>
		/// セクタ番号のエンド番号(実行領域)
		/// </summary>
		public const int SECTOR_PROGRAM_END= 134;

		/// <summary>
		/// Romファイルの拡張子
		/// </summary>
		public const string ROM_FILE_EXTENTION =".run";
		/// <summary>
		/// Both letter cases are listed so upper-case .RUN files also show in the dialog.
		/// </summary>
		public const string ROM_FILE_FILTER ="run Files (*.run;*.RUN)|*.run;*.RUN";



		/// <summary>
		/// セクタ情報の取得
		/// </summary>
		/// <param name="sectorNumber">セクタ番号</param>
		/// <param name="sectorInfo">セクタ情報</param>
		/// <returns>取得：false　不正値：true</returns>
		public static bool GetSectorInformation(int sectorNumber ,out DATACONNECTION.Pcug.StSectorInformation sectorInfo)
		{
			// sectorNumber is recorded even when the range check below rejects it.
			sectorInfo.sectorNumber =sectorNumber;
			// Sectors 0..126 are 64 KiB each, using ADDRESS_PROGRAM_START as the size. Sector 1
			// gives 0x10000..0x1FFFF.
			if(0<=sectorNumber && sectorNumber<=127-1)
			{
				sectorInfo.sectorSize = FsmPCUGConst.ADDRESS_PROGRAM_START;
				sectorInfo.startAddress = sectorInfo.sectorSize * (uint)(sectorNumber);
				sectorInfo.endAddress = (sectorInfo.sectorSize * (uint)(sectorNumber+1)) - 1;
				return false;
			}
			else if(127<=sectorNumber && sectorNumber<=FsmPCUGConst.SECTOR_PROGRAM_END)
			{
				// Sectors 127..134 are 8 KiB each, based at 0x7F0000 right after sector 126. Sector
				// 127 gives 0x7F0000..0x7F1FFF and sector 134 gives 0x7FE000..0x7FFFFF.
				sectorInfo.sectorSize = 0x2000;
				sectorInfo.startAddress = (sectorInfo.sectorSize * (uint)(sectorNumber-127)) + 0x7F0000;
				sectorInfo.endAddress = (sectorInfo.sectorSize * (uint)(sectorNumber-127+1)) -1 +0x7F0000;
				return false;
			}
			else
			{
				// The return is inverted: true means the number was rejected, and every field is
				// zeroed.
				sectorInfo.sectorSize =0;
				sectorInfo.startAddress =0;
				sectorInfo.endAddress = 0;
				return true;
			}
		}
	}

	internal struct FsmCommnad
	{
		//======================================================================
		//マニュアルより
		//=FIRMVER
		//バージョン文字列返却
		//（31文字”V”+xxxx+’_’+yy+’_’+zz+’_’+aaa+’_’+bb＋）

		//ｘｘｘｘ　４桁のアルファベット
		//ｙｙ　　　　　　　　　　　　　　　　　　　　２桁の数字
		//ｚｚ　　　　　　　　　　　　　　　　　　　　２桁の数字
		//ａａａ　　　　　　　　　　　　　　　　　　　３桁の数字
		//ｂｂ　　　　　　　　　　　　　　　　　　　　２桁の数字
		//======================================================================
		//=MODELNAME
		//モデル文字列返却
		//（２０文字‘SD-368DX－2セット’ ）
		//======================================================================
		//=SERNUM
		//シリアルナンバ返却
		//（4桁を半角カナにして送る）
		//======================================================================
		//=MEMCOUNT
		//=MEMxx\rを送信したときの「　xx　」の最大値
		//======================================================================
		public const string GET_INFORMATION  = "=INF";
		public const string MODELNAME = "MODELNAME";	//返ってくる文字列
		public const string SERIAL_NUMBER = "SERNUM";	//返ってくる文字列
		public const string FIRMWARE_VERSION = "FIRMVER";//返ってくる文字列
		public const string ID_SPLICE = "SPL";			//本体中TYPE指定用
		public const string ID_HEAT = "HEAT";			//本体中TYPE指定用
		public const string ID_UTILITY = "UTY";			//本体中TYPE指定用
		public const string ID_MEMORY = "MEM";
		public const string MEMORY_COUNT = "=MEMCOUNT";
		public const string ENTER_PCUG_MODE = "?UPG";		//ビルトインのPCUGに入る

		public static string[] COMMANDS_SPLICE {
			// A new array is built on each get, so a caller changing it does not affect other
			// callers.
			get { return new string[]{ID_SPLICE, "%"+ID_SPLICE, "#"+ID_SPLICE}; }
		}
		public static string[] COMMANDS_HEAT{
			get { return new string[]{ID_HEAT, "%"+ID_HEAT, "#"+ID_HEAT}; }
		}
		public static string[] COMMANDS_UTILITY {
			get { return new string[]{ID_UTILITY, "%"+ID_UTILITY, "#"+ID_UTILITY}; }
		}
		public static string[] COMMANDS_MEMORY {
			// The third slot is null here, where the other sets hold a '#'-prefixed command.
			// Callers that take index 2 must allow for null.
			get { return new string[]{ID_MEMORY, "="+ID_MEMORY, null}; }
		}
	}
}
