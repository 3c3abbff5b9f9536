/*
 * Typed access to persisted settings. The startup-check flag lives in IniFile, and the last-used
 * directories live in the application settings.
 */
namespace DATACONNECTION
{
    static class SavedConfiguration
    {
        /// <summary>
        /// This setter only changes IniFile's value; nothing here writes it out.
        /// </summary>
        public static bool isEnabledStartUpCheck
        {
            get { return IniFile.startupCheck.value; }
            set { IniFile.startupCheck.value = value; }
        }
        public static string DirectorySetting
        {
            get { return DATACONNECTION.Properties.Settings.Default.DirectorySetting; }
            // Each directory setter saves right away, so every assignment writes to storage.
            set { DATACONNECTION.Properties.Settings.Default.DirectorySetting = value;
                  SaveConfiguration(); }
        }
        public static string DirectoryMemory
        {
            get { return DATACONNECTION.Properties.Settings.Default.DirectoryMemory;}
            set { DATACONNECTION.Properties.Settings.Default.DirectoryMemory = value;
                  SaveConfiguration(); }
        }
        public static string DirectoryImage
        {
            get { return DATACONNECTION.Properties.Settings.Default.DirectoryImage;
                }
            set { DATACONNECTION.Properties.Settings.Default.DirectoryImage = value;
                SaveConfiguration(); }
        }
        public static string DirectoryFirmware
        {
            get { return DATACONNECTION.Properties.Settings.Default.DirectoryFirmware; }
            set 
            { 
                DATACONNECTION.Properties.Settings.Default.DirectoryFirmware = value;
                SaveConfiguration();
            }
        }

        /// <summary>
        /// Saves every application setting, not only the one just changed.
        /// </summary>
        static void SaveConfiguration()
        {
            DATACONNECTION.Properties.Settings.Default.Save();
        }

    }
}
