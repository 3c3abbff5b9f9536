/*
 * Constants for a separate namespace. It reuses the class names FsmUpdateInformation and FsmConst
 * from DATACONNECTION, with different members and values. Which set a file sees depends on its
 * namespace and using directives.
 */
namespace DATACONNECTION_70
{
    /// <summary>
    /// Fixed identifiers, file names and update locations for this namespace.
    /// </summary>
    static class FsmUpdateInformation
    {
        public const string MODEL_CODE = "FSM100MP";
        public const string UTILITY_CODE = "FSMDCH";

        public const string EXECUTE_NAME = "DataConnectionForFsm100.exe";
        public const string XML_URL = "http://www.elnozo.example/dev/splicers/fortest/UpdateInformation.xml";
        public const string REMOTE_DIRECTORY = "http://www.elnozo.example/dev/splicers/fortest/";
        public const string ELNOZO_DIRECTORY = @"C:\Elnozo\12Series\DataConnection\";
        public const string PRGRAM_FILES_NAME = @"C:\Program Files\Elnozo\DataConnectionForFSM100\";
        public const string INFROMATION_TEXT = "FSMDCHupg.txt";
    }

    /// <summary>
    /// Counts and data-block sizes. DATA_SIZE_SECRET and DATA_SIZE_FLUID differ from the constants
    /// of the same names in DATACONNECTION.FsmConst.
    /// </summary>
    static class FsmConst
    {
        public const int MAX_SPLICE_MODE_COUNT = 100;
        public const int MAX_HEAT_MODE_COUNT = 30;
        public const int MAX_MEMORY_COUNT = 2000;
        public const int MAX_IMAGE_COUNT = 100;
        //NO1024(Secret) (ShockSensorLevel)
        public const int DATA_SIZE_SECRET = 6144;
        //NO1027(FluidDetect)
        public const int DATA_SIZE_FLUID = 176;
        //NO1028(Arc Cal)
        public const int DATA_SIZE_ARC_CALIBRATION = 84;
        public const int DATA_SIZE_IPA = 4100;
        public const int DATA_SIZE_FIBER_DATA = 516;
        public const int ARC_CAL_COUNT = 301;
        public const int IPA_COUNT = 100;
        public const int FIBER_DATA_COUNT = 300;
    }
}
