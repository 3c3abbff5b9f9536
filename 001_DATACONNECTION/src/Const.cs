/*
 * Collects the constants shared by the data-connection code. These are text command strings,
 * per-step progress weights, a percent scale, and the USB IDs, byte commands, ROM bounds and
 * sector numbers for firmware upgrade. GetSectorInformation turns a sector number into an address
 * range. Sectors 0–62 are 0x10000 bytes each from address 0, and sectors 63–70 are 0x2000 bytes
 * each from 0x3F0000, which fills the ROM to ADDRESS_ROM_END. It returns false for those numbers
 * and true, with zeroed fields, for any other.
 */
using System;

namespace DATACONNECTION
{
    //FSMLIB.DLL垀衄腔茼＇腔俇芞?
    //茼＇腔俇芞釬唅隅坻冞囮啖輾盓Μ硉繫
    struct FsmCommand
    {
        public const string GET_INFORMATION = "=INF";
        public const string PARAMETER_MODEL_NAME = "MODELNAME";
        public const string PARAMETER_SERIAL_NUMBER = "SERNUM";
        public const string PARAMETER_FIRMWARE_VERSION = "FIRMVER";
        public const string PARAMETER_LOCALE = "LICENSEDAREA";
        public const string ENTER_UPGRADE_MODE = "?PCUG";
        public const string ID_SPLICE = "SPL";
        public const string ID_HEAT = "HEAT";
        public const string ID_UTILITY = "UTY";
        public const string ID_MEMORY = "MEM";
        public const string MEMORY_COUNT = "=MEM|COUNT";
        public const string UNLOCK = "!BPSLC";
        public const string GET_CONFIG_SECRET = "?GETCONFIGSECRET";
        public const string GET_CONFIG_FLUID = "?GETCONFIGFLUID";
        public const string GET_OFFSETCOMP = "?GETOFFSETCOMP";

        /// <summary>
        /// Each of these properties builds a new three-entry array on every read: the bare ID
        /// followed by two prefixed forms. A caller that changes its copy therefore affects no
        /// other caller.
        /// </summary>
        public static string[] COMMANDS_SPLICE
        {
            get { return new string[] { ID_SPLICE, "%SPL", "#SPL" }; }
        }
        public static string[] COMMANDS_HEAT
        {
            get { return new string[] { ID_HEAT, "%HEAT", "#HEAT" }; }
        }
        public static string[] COMMANDS_UTILITY
        {
            get { return new string[] { ID_UTILITY, "%UTY", "#UTY" }; }
        }
        public static string[] COMMANDS_MEMORY
        {
            // Unlike the other three sets, the memory set ends in null, so code that walks these
            // arrays must allow a null entry.
            get { return new string[] { ID_MEMORY, "=MEM|DATA", null }; }
        }
    }
    // The eight steps of the config download, one share of the progress bar each.
    static class StateConfig
    {
        /// <summary>
        /// All eight weights are 1, so every step counts equally and the total is 8.
        /// </summary>
        public const int SECRET = 1;
        public const int FLUID = 1;
        public const int LENS_COMP_XM = 1;
        public const int LENS_COMP_XL = 1;
        public const int LENS_COMP_XH = 1;
        public const int LENS_COMP_YM = 1;
        public const int LENS_COMP_YL = 1;
        public const int LENS_COMP_YH = 1;
    }
    static class ConstantValue
    {
        public const int PERCENT_100 = 100;
    }
    //PCUGLIB腔丬?
    static class FsmPCUGConst
    {
        // USB憲. 腹弇IDsㄛDLL諦菰腑勤朜腹弇IDsㄛ濬倰菰硒俴
        public const Int16 USB_VENDER_ID    = 0x1243;  // Vender ID
        public const Int16 USB_PRODUCT_ID   = 0x0006;  // Product ID

        // 米儂
        public const Byte COMMAND_UPGRADE_MODE  = 0x00;    // 葵褐(擁湫)耋婓
        public const Byte COMMAND_ERASE         = 0x22;    // 囀
        public const Byte COMMAND_WRITE         = 0x20;    // 亟
        public const Byte COMMAND_READ          = 0x21;    // 啣
        public const Byte COMMAND_VERIFY_INTERNAL = 0x30;  // 囀昹
        public const Byte COMMAND_RESTART       = 0xFF;    // 郜瘍
        public const Byte COMMAND_FOR_MODELNAME = 0x23;    // (諉か堤め)煦茼﹝陔崝
        public const Byte COMMAND_FOR_VERSION   = 0x24;    // (諉か堤め)檣敦陔崝

        public const Int32  COMMAND_LENGTH      = 0x08;    // 米儂腔場部

        // 腔硌睿ㄛROM/堤め兩腴衾艉扂袪0
        public const UInt32 ADDRESS_OFFSET              = 0x07000000;// 僅屾腔潰脤(?) / 乖嶲潰脤
        /// <summary>
        /// ROM_START plus ROM_SIZE minus one gives ROM_END: 0x00000000 + 0x00400000 - 1 =
        /// 0x003FFFFF. The program range repeats the same bounds.
        /// </summary>
        public const UInt32 ADDRESS_ROM_START           = 0x00000000;// 全腔諉か   / ROM冞囮潰脤
        public const UInt32 ADDRESS_ROM_SIZE            = 0x00400000;// 諉か湮苤   / ROM湮苤
        public const UInt32 ADDRESS_ROM_END             = 0x003FFFFF;// 唳   / ROM冱潰脤
        public const UInt32 ADDRESS_PROGRAM_START       = 0x00000000;// 諉か濬倰 / 悜耀濬倰ROM冞囮潰脤
        public const UInt32 ADDRESS_PROGRAM_END         = 0x003FFFFF;// 諉か侚 / 悜耀濬倰ROM冱潰脤
        /// <summary>
        /// The model and version addresses are 0x10 bytes apart, the same as INFORMATION_LENGTH.
        /// Both lie in sector 58, which spans 0x3A0000 to 0x3AFFFF.
        /// </summary>
        public const UInt32 ADDRESS_OF_MODEL            = 0x003AFFD0;// 煦茼腔潰脤 / ROM硌砦腔潰脤
        public const UInt32 ADDRESS_OF_VERSION          = 0x003AFFE0;// 檣敦腔潰脤 / ROM檣敦潰脤

        // 陔崝堤め腔郔羲暱
        // 煦TEST0001THERMAL_3.88.141檣茼ㄐ8弇離狟
        public const Int32  INFORMATION_LENGTH          = 0x10;      // 煦茼(8烦) + 檣敦(8烦)
        public const Int32  TEST_VERSION_POSITION       = 0x08;      // 擁?00"忥諳ㄛ

        // 象弇腔硌睿
        public const Int32  SECTOR_PROGRAM_START        = 0;
        /// <summary>
        /// Message sectors 21–54 sit inside program sectors 0–58. By GetSectorInformation they
        /// cover 0x150000 to 0x36FFFF.
        /// </summary>
        public const Int32  SECTOR_PROGRAM_END          = 58;
        public const Int32  SECTOR_MESSAGE_START        = 21;
        public const Int32  SECTOR_MESSAGE_END          = 54;

        // *.mot恅璃腔跡宒
        public const string ROM_FILE_EXTENTION          = ".mot";  // 逄脹罈?
        public const string ROM_FILE_FILTER             = "mot Files (*.mot;*.MOT)|*.mot;*.MOT";  // 跤諳ㄛщ腔跡宒怀懅

        // 俴跡陔崝
        public static bool GetSectorInformation(Int32 sectorNumber, out Pcug.StSectorInformation sectorInfo)
        {
            // Set first because every field of an out struct must be assigned on each return path,
            // including the out-of-range one.
            sectorInfo.sectorNumber = sectorNumber;

            if ((0 <= sectorNumber) && (sectorNumber <= 62))
            {
                // Example: sector 5 gives start 5 × 0x10000 = 0x50000 and end 6 × 0x10000 - 1 =
                // 0x5FFFF.
                sectorInfo.sectorSize = 0x10000;
                sectorInfo.startAddress = sectorInfo.sectorSize * (uint)sectorNumber;
                sectorInfo.endAddress = (sectorInfo.sectorSize * (uint)(sectorNumber + 1)) - 1;
                return false;
            }
            else if ((63 <= sectorNumber) && (sectorNumber <= 70))
            {
                // Sectors 0–62 end at 0x3EFFFF, so the small sectors begin at 0x3F0000. Sector 70
                // gives start 7 × 0x2000 + 0x3F0000 = 0x3FE000 and end 0x3FFFFF, the last ROM
                // byte.
                sectorInfo.sectorSize = 0x02000;
                sectorInfo.startAddress = (sectorInfo.sectorSize * (uint)(sectorNumber - 63)) + 0x3F0000;
                sectorInfo.endAddress = (sectorInfo.sectorSize * (uint)(sectorNumber - 63 + 1)) - 1 + 0x3F0000;
                return false;
            }
            else
            {
                // 諉遣湔湮苤隅滘
                sectorInfo.sectorSize = 0;
                sectorInfo.startAddress = 0;
                sectorInfo.endAddress = 0;
                return true;
            }
        }
    }
}
