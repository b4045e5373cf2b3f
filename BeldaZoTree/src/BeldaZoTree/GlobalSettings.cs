/*
 * Holds fixed file paths, a registry key and service addresses as static members, and picks the
 * settings XML file at run time. GetXMLPath calls QueryValue, which reads named values from the
 * registry key given by RegistryLoc, and caches the results in private static fields. All members
 * are static, so every caller in the process shares this state.
 */
using System;
using System.IO;
using Microsoft.Win32;
using System.Windows.Forms;

namespace BeldaZoTree
{
    public class GlobalSettings
    {
        public const string portal = "0";
        public const string homeloc = @"c:\temploc\temp\iml.xml";
        public const string clientxml = "c:/program files/rclient/imlshare.xml";
        public const string sys32 = "c:/windows/system32/";
        public const string sys64 = "c:/windows/sysWOW64/";
        public const string regvalue = "HKEY_LOCAL_MACHINE\\Software\\Microsoft\\CMU";
        public const string commondata = "HKEY_LOCAL_MACHINE\\Software\\Microsoft\\CMU";
        public const string appdata = "HKEY_LOCAL_MACHINE\\Software\\Microsoft\\CMU";
        public const string installdir32 = @"C:\Program Files\IM_Lock\";
        public const string installdir64 = @"C:\Program Files (x86)\IM_Lock\";
        public const string logpath = @"c:\imlockdata\log";
        public static string xmlloc()
        {
            return "C:/ProgramData/iml/iml.xml";
        }
        public static string ShareLoc()
        {
            
            return "C:/ProgramData/imlshare.xml";

        }
        public static string RegistryLoc()
        {

            return "HKEY_LOCAL_MACHINE\\Software\\Microsoft\\CMU";
        }
        
        public static string tag = "";
        public static string username = "";
        public static MachineUniqueIDs AuthInfo = new MachineUniqueIDs();

        public static string SettingsName = "";
        public static string ServerConnString = "server=203.0.113.10;database=imlockreports;uid=dbuser;password=<db-password>;port=3307;pooling=true;";
        public static string DefaultRedirectURL = "http://www.redirect.example/site_blocked.html";

        public static int NoofLogsforBulk = 25;
        public static int LogMinHistorytoKeep = 20;

        private static string BeldaZoMessagesFileName = "BeldaZoMsgs.txt";
        private static string BeldaZoLogFileFolder = "Logs";

        public static string GetMessageFilePath()
        {

            // Joins the common application data folder, the program's own subfolder and the file
            // name; the subfolder string holds its own backslash, so one argument adds two path
            // levels.
            return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Dratavex\\BeldaZo"), BeldaZoMessagesFileName);

        }

        public static string GetLogFolderPath()
        {
            return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Dratavex\\BeldaZo"), BeldaZoLogFileFolder);

        }

        // The API server from the program's .config (appSettings key "ApiURL"), or null: it replaces the
        // built-in hosts here and in MachineUniqueIDs.
        public static string ApiURLSetting = System.Configuration.ConfigurationManager.AppSettings["ApiURL"];
        /// <summary>
        /// Static field initializers run in the order written, so ApiURLSetting must stay above
        /// this line; placed below it, it would still be null here and the default would always be
        /// used.
        /// </summary>
        public static string ApiURL = ApiURLSetting ?? "https://api.service.example/";

        private static string version = "";
        private static string mode = "";

        /// <summary>
        /// Registry.GetValue returns null both when the value is missing and when the key itself
        /// does not exist.
        /// </summary>
        public static string QueryValue(string strSetting)
        {
            return (string)Registry.GetValue(RegistryLoc(), strSetting, null);
        }

        public static string GetXMLPath()
        {
            // Null is not equal to the empty string, so a missing registry value is cached as null
            // and not queried again.
            if (version == "") { version = QueryValue("version"); }
            if (mode == "") { mode = QueryValue("mode"); }
            // Version "E" with mode "C" gives clientxml; version "E" with any other mode, or any
            // missing value, gives homeloc.
            if (version == "E" && mode == "C")
            {
                return clientxml;
            } else {
                return homeloc;
            }
        }
    }
}
