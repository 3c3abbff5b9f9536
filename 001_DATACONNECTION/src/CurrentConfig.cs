/*
 * Process-wide mutable state holding the current user type and an upgrade-in-progress flag.
 */
namespace DATACONNECTION
{
    static class CurrentConfig
    {
        public enum EnUserType { USER_NORMAL, USER_AGENT };
        public static EnUserType userType_;
        public static bool isDoingUpgrade = false;
    }
}
