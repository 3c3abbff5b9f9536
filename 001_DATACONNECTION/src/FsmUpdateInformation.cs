/*
 * Identifiers and default paths for update checks. ID_FIRMWARE and ID_PC_SOFTWARE equal the model
 * strings that VersionManager.GetUpdateInformation matches as literals, so a change here must be
 * repeated there. The default locations begin with a slash, and DEFAULT_SERVER has none at its
 * end.
 */
namespace DATACONNECTION
{
    static class FsmUpdateInformation
    {
        public const string ID_FIRMWARE = "12SR";
        public const string ID_PC_SOFTWARE = "DC12";

        public const string DIRECTORY_PRGRAM_FILES = @"C:\Program Files\Elnozo\Data Connection For 12 Series\";
        public const string DIRECTORY_ELNOZO = @"C:\Elnozo\12Series\DataConnection\";
        public const string EXECUTABLE_NAME = "DataConnection12.exe";
        public const string DEFAULT_SERVER = "http://www.elnozo.example";
        public const string DEFAULT_LOCATION_UPDATE_INFORMATION = @"/dev/splicers/12Series/Update/UpdateInformation12Series.xml";
        public const string DEFAULT_LOCATION_DOWNLOADER = @"/dev/splicers/12Series/Update/DataConnection/DC_dlr.selnodor";
    }
}
