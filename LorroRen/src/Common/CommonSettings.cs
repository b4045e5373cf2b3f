/*
 * Holds process-wide static state for the app: tokens, the chosen settings and device details, the
 * GUI settings object m_settGUI, and base addresses for the web APIs built from
 * GlobalSettings.ApiURLSetting. The Find methods scan the lists in m_settGUI.lockData by
 * CategoryID, so that data must be loaded before any lookup runs. LoadS3Details sends a GET to the
 * settings API and turns the JSON reply into S3Credentials. CompareCategories orders categories by
 * their text. Errors in CompareCategories and LoadS3Details are logged to ErrorAnalytics and not
 * rethrown; each returns a fallback value instead.
 */
namespace BeldaZo.Common
{
    using ST.Core.Lib;
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.IO;
    using System.Web.Script.Serialization;
    using System.Net;
    using LorroRen.Common;
    using LorroRen.Model;
    using BeldaZo.Model;
    using BeldaZoTree;

    public class CommonSettings
    {
        public static string Settingstocken = "<SETTINGS_TOKEN>";
        public static string tocken = "<DATA_TOKEN>";
        public static string Reporttocken = "<DEV_TOKEN>";
        public static string BeldaZoLoginToken = "<LOGIN_TOKEN>";
        public static string DevToken = "<DEV_TOKEN>";
        public static string Apikey = "<API_KEY>";
        public static string SelectedLanguageName = "";
        public static int settingsId = 0;
        public static int SelectedSettingsID = 0;
        public static bool IsUseExisting = false;
        public static string SelectedSettingName = string.Empty;
        public static string SelectedDescription = string.Empty;
        public static int DefaultSettingsID = -1;
        public static SettingsForGUI m_settGUI = new SettingsForGUI();
        public static string DeviceId;
        public static string Devicename;
        public static Device m_objDevice = new Device();
        public static string DevicePlatform = string.Empty;
        public static bool IsUpdated = false;
        public static BeldaZoUserInfo userInfo;
        public static MachineUniqueIDs AuthInfo = new MachineUniqueIDs();

        public static string BackObject = string.Empty;
        public static string PurchaseOperation = string.Empty;
        public static bool bFreeLevel = false;
        public static bool bHistoryreport = false;

        public static List<SettingItemComplete> m_SettingsList;

        /// <summary>
        /// These addresses are built once, by static initializers, when the class is first used, so
        /// a later change to GlobalSettings.ApiURLSetting does not reach them; when that setting is
        /// null, a fixed default host is used in its place.
        /// </summary>
        public static string SettingsBaseURI = (GlobalSettings.ApiURLSetting ?? "https://api.contentlock.example/") + "BeldaZoSettingsWebApi/";
        public static string UserBaseURI = (GlobalSettings.ApiURLSetting ?? "https://api.contentlock.example/") + "BeldaZoUserWebApi/";
        public static string ReportBaseURI = (GlobalSettings.ApiURLSetting ?? "https://api.contentlock.example/") + "BeldaZoReportWebApi/";
        public static string AdvancedBaseUrl = (GlobalSettings.ApiURLSetting ?? "https://api.contentlock.example/") + "BeldaZoAdvancedSettings/";
        public static string AdvancedUserBaseUrl = (GlobalSettings.ApiURLSetting ?? "https://api.contentlock.example/") + "IMLAdvancedUserSettings/";
        /// <summary>
        /// Unlike the lines above, this one has its own fallback host and adds a version segment
        /// rather than a service name.
        /// </summary>
        public static string NewVersionBaseUrl = (GlobalSettings.ApiURLSetting ?? "http://apibeta.contentlock.example/") + "v2.1/";

        public static string WhichPopUp;
        #region "Version Compatibility"
        public static string ApplicationName = "BeldaZoWindows";
        public static string ApiKey = "<API_KEY>";

       
        public static int CategoryId = 0;
        #endregion

        /// <summary>
        /// Property used to get and set the Records for settings pages.
        /// </summary>
        static ObservableCollection<SiteData> _SiteKeyList; 
        public static ObservableCollection<SiteData> SiteKeyList
        {
            get
            {
                return _SiteKeyList;
            }
            set { _SiteKeyList = value; }
        } 
        #region "Methods for comparing and finding categories"

        /// <summary>
        /// method to check for changes in Child Categories.
        /// </summary>
        /// <param name="cat1"></param>
        /// <param name="cat2"></param>
        /// <returns></returns>
        public static int CompareCategories(Category cat1, Category cat2)
        {
            // Returns the culture-sensitive string order of the two categories' GetText(-1)
            // results, so "Alpha" against "Beta" gives a negative number. If the second text is
            // null, the result is 1. Any exception, such as cat1 being null, is logged and gives
            // -1, so the failed category sorts first.
            try
            {
                string testString = cat1.GetText(-1);
                return testString.CompareTo(cat2.GetText(-1));
            }
            catch (Exception ex)
            {
              ErrorAnalytics.ErrorLogAnalytics(ex, "CompareCategories");
                return -1;
            }
        }

        /// <summary>
        /// Method to find the categories
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public static Category FindCategory(int id)
        {
            // Linear search of the Blocked list: if two entries share an id, the first one wins.
            // Returns null when no entry matches, and throws if lockData or Blocked is null.
            Category catFound = null;
            foreach (Category cat in m_settGUI.lockData.Blocked)
            {
                if (cat.CategoryID == id)
                {
                    catFound = cat;
                    break;
                }
            }
            return catFound;
        }

        /// <summary>
        /// Same first-match search as FindCategory, over the WhiteList list; returns null when no
        /// entry matches.
        /// </summary>
        public static Category FindWhitelistCategory(int id)
        {
            Category catFound = null;
            foreach (Category cat in m_settGUI.lockData.WhiteList)
            {
                if (cat.CategoryID == id)
                {
                    catFound = cat;
                    break;
                }
            }
            return catFound;

        }

        public static S3Credentials LoadS3Details()
        {
            // Made before the request so that a failure, or a reply without credentials, still
            // returns an empty object and never null.
            S3Credentials objResults = new S3Credentials();
            try

            {
              
                string BaseURL =  SettingsBaseURI;
                string GetService = "GetAmazonCredentials";
              
                string AppName = ApplicationName;
                string apikey = ApiKey;
                // The API key and application name go as query parameters on the
                // GetAmazonCredentials call.
                string url = BaseURL + GetService+ "?Apikey="+apikey+"&AppName="+AppName;

                HttpWebRequest request = (HttpWebRequest)HttpWebRequest.Create(url);
                // GetResponse throws a WebException on an error status or a network failure, and
                // the catch below handles it.
                HttpWebResponse response = (HttpWebResponse)request.GetResponse();
                StreamReader sr = new StreamReader(response.GetResponseStream());
                string data = sr.ReadToEnd();
                // A quick text check on the raw reply: only a body that contains "serviceURL" is
                // deserialized. Any other body leaves objResults as the empty instance.
                if (data.Contains("serviceURL"))
                {
                   
                    JavaScriptSerializer jsz = new JavaScriptSerializer();
                    objResults = jsz.Deserialize<S3Credentials>(data);
                }

                return objResults;
            }
            catch (Exception ex)
            {
                // Logs under its own tag and returns objResults, which is still the empty instance
                // unless deserialization had already finished.
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadS3DetailsInCommonSettingsPage");
                return objResults;
            }
        }

        /// <summary>
        /// Same first-match search over the PornSites list; returns null when no entry matches.
        /// </summary>
        public static Category FindPornCategory(int id)
        {
            Category catFound = null;
            foreach (Category cat in m_settGUI.lockData.PornSites)
            {
                if (cat.CategoryID == id)
                {
                    catFound = cat;
                    break;
                }
            }
            return catFound;
        }

        /// <summary>
        /// Same first-match search over the CallsBlocked list; returns null when no entry matches.
        /// </summary>
        public static Category FindCallsCategory(int id)
        {
            Category catFound = null;

            foreach (Category cat in m_settGUI.lockData.CallsBlocked)
            {
                if (cat.CategoryID == id)
                {
                    catFound = cat;
                    break;
                }
            }
            return catFound;
        }

        /// <summary>
        /// Same first-match search over the Programs list; returns null when no entry matches.
        /// </summary>
        public static Category FindApplicationCategory(int id)
        {
            Category catfound = null;
            foreach (Category cat in m_settGUI.lockData.Programs)
            {
                if (cat.CategoryID == id)
                {
                    catfound = cat;
                    break;
                }
            }
            return catfound;
        }

        #endregion

    }
}
