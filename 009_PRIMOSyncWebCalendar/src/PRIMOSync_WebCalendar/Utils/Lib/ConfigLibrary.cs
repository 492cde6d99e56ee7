/*
 * Exposes fixed build and environment settings. The two environment strings are read once from
 * appSettings when the class is first used and fall back to "Not Found" when a key is missing.
 */
using System.Configuration;

namespace PRIMOSync_WebCalendar.Utils.Lib
{
    public class ConfigLibrary
    {
        public ConfigLibrary()
        { }

        public static bool IsDebugRelease
        {
            get
            {
                return false;
            }
        }

        public static string TEST_ENV = ConfigurationManager.AppSettings["TEST_Env"] ?? "Not Found";
        public static string DEPLOY_ENV = ConfigurationManager.AppSettings["DEPL_Env"] ?? "Not Found";
        public static string PUBLIC_ENV = "";
    }
}
