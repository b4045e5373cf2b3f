/*
 * Checks a settings web service for a newer installer and, when there is one, shows an update
 * dialog on the UI thread. CheckUpdates drives the flow: it loads the saved version from
 * AppSettings.json into AppSettings, fetches the remote installer size, and measures the local
 * setup exe. It then asks the service to compare versions, which sets m_Status. The m_ fields are
 * state shared between these calls, so both sizes must be stored before CompareVersionApi runs. A
 * download reply, parsed as a query string, supplies the link and version. A matching or
 * first-seen version is written back to AppSettings.json on a background thread instead of
 * prompting.
 */
using System.Collections.Specialized;
using System.Net;
using System.Web;


namespace ST.Core.Lib
{
    using ST.Core.Lib;
    using System.IO;
    using System;
    using System.Windows;
    using LorroRen.Views.User;
    using LorroRen.Common;
    using BeldaZo.Common;
    using System.Diagnostics;
    using System.Windows.Threading;
    using System.Threading;
    using System.Net.Http;
    using System.Net.NetworkInformation;
    using System.Web.Script.Serialization;

    public class CheckNewUpdates
    {
        /// <summary>
        /// After CompareVersionApi this holds Start, Resume or None; it stays empty if that call
        /// fails.
        /// </summary>
        public string m_Status = string.Empty;
        /// <summary>
        /// Both sizes are kept as text and compared as strings, so the service reply must match the
        /// local byte count from long.ToString exactly.
        /// </summary>
        public string m_NewfileSize = string.Empty;
        public string m_CurrentfileSize = string.Empty;
        /// <summary>
        /// Trimmed ProductVersion of the local setup exe, set by getCurrentExeInfo.
        /// </summary>
        public string m_CurrentVersion = string.Empty;
        /// <summary>
        /// Appended to the temp folder path by installApplication.
        /// </summary>
        public string m_downloadfilename = "/updatersetup.exe";
        /// <summary>
        /// Shape of AppSettings.json; JavaScriptSerializer maps these three properties by name when
        /// saving and loading.
        /// </summary>
        public class VersionSettings
        {
            public string Company{ get; set; }
            public string Productname { get; set; }
            public string Version { get; set; }
        }

        /// <summary>
        /// Any exception along the way is logged and the check ends without a prompt.
        /// </summary>
        public void CheckUpdates()
        {
            try
            {
                // Must run first: it sets AppSettings.Version, which decides below whether the
                // user is prompted.
                LoadVersionDetails();
                string baseApiURL = CommonSettings.SettingsBaseURI;
                string api_url = "CompareVersions";
                string api_filesize = "getCurrentexeVersionInfo";
                string create_api_url = baseApiURL + api_url;
                string fileSize_api_url = baseApiURL + api_filesize;
                string downloadlink = string.Empty;
                string version = string.Empty;

                // Both sizes are stored before the comparison, because an Old answer is judged by
                // whether they differ.
                m_NewfileSize = GetFileInfo(fileSize_api_url);
                // This is 0 when the local setup exe is missing, so any remote size other than 0
                // counts as different.
                long Currentsize = getCurrentExeInfo();
                m_CurrentfileSize = Currentsize.ToString();

                CompareVersionApi(create_api_url);

                string curdir = Directory.GetCurrentDirectory();
                string currentfilename = @"/ExeFile/BeldaZoSetup.exe";
                string setupExePath = curdir + "//" + currentfilename;


                string baseVerisonApiURL = CommonSettings.SettingsBaseURI;
                string versionDownApi = "sendFileUrli";
                string AppName = CommonSettings.ApplicationName;
                string apikey = CommonSettings.ApiKey;

                string createSendURLApiUrl = baseVerisonApiURL + versionDownApi;

                // GetDownloadUrl returns null on failure, and then downloadlink and version stay
                // empty.
                string DownloadUrl = GetDownloadUrl(createSendURLApiUrl);
                if (!string.IsNullOrEmpty(DownloadUrl))
                {
                    // The reply is read as a query string; for example, url=a&version=2 gives
                    // downloadlink a and version 2.
                    NameValueCollection parseresponse = HttpUtility.ParseQueryString(DownloadUrl);
                    downloadlink = parseresponse["url"];
                    version = parseresponse["version"];
                }
              

                // There is no prompt when the server version equals the stored one, or when none
                // is stored yet. In both cases the server version is saved, so a first run records
                // it without offering an update. For example, stored 2 and server 2 returns here,
                // while stored 2 and server 3 goes on to the prompt check.
                if (version == LorroRen.Common.AppSettings.Version || string.IsNullOrEmpty(LorroRen.Common.AppSettings.Version))
                {
                    LorroRen.Common.AppSettings.Version = version;
                    // SaveSettingsHistory reads AppSettings when the thread runs, and the caller
                    // does not wait for the file write.
                    Thread settingsthread = new Thread(SaveSettingsHistory);
                    settingsthread.Start();

                    return;
                }
                // Prompts only when there is a link and a status other than None; an empty
                // m_Status left by a failed comparison also passes.
                if (!string.IsNullOrEmpty(downloadlink) && m_Status != "None")
                { 
                    // Dispatcher.Invoke runs the window on the UI thread and blocks this thread
                    // until the modal dialog closes.
                    Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, new Action(() =>
                    {
                        UpdateNotification updateWindow = new UpdateNotification(downloadlink, m_NewfileSize, m_Status);
                        updateWindow.ShowDialog();
                    }));
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "CheckUpdates");
            }
            
        }

        /// <summary>
        /// Reports the user's version to the advanced API with every value in the query string,
        /// where Platform is fixed at 1 and InsertOrUpdate at 0. The reply is read but not used,
        /// and failures are only logged.
        /// </summary>
        public void InsertIntoVersionTable(int UserId,string Version)
        {
            try
            {

                string baseVerisonApiURL = CommonSettings.AdvancedBaseUrl;
                string InsertApi = "InsertUpdateUserProVer";
                string AppName = CommonSettings.ApplicationName;
                string apikey = CommonSettings.ApiKey;


                string createInsertApiUrl = baseVerisonApiURL + InsertApi + "?Apikey=" + apikey + "&Appname=" + AppName + "&Userid=" + UserId + "&Platform=" + 1 + "&Version=" + Version + "&InsertOrUpdate=" + 0;
                string insertResult = new System.IO.StreamReader(System.Net.WebRequest.Create(createInsertApiUrl).GetResponse().GetResponseStream()).ReadToEnd();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "InsertIntoVersionTableInRegistration");
            }
            
        }

        /// <summary>
        /// Runs on the thread started by CheckUpdates and replaces AppSettings.json in the working
        /// directory with the current three AppSettings values, in the format LoadVersionDetails
        /// reads.
        /// </summary>
        private void SaveSettingsHistory()
        {
            try
            {
                VersionSettings objVersion = new VersionSettings();
                JavaScriptSerializer js = new JavaScriptSerializer();

                objVersion.Company = LorroRen.Common.AppSettings.Company;
                objVersion.Productname = LorroRen.Common.AppSettings.Productname;
                objVersion.Version = LorroRen.Common.AppSettings.Version;
                string json = js.Serialize(objVersion);
                File.WriteAllText(Directory.GetCurrentDirectory() + "//AppSettings.json", json);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "SaveSettingsHistory");
            }

            
        }

        /// <summary>
        /// Only starts the installer and does not download it. The file must already be in the temp
        /// folder; otherwise Process.Start throws and the error is only logged.
        /// </summary>
        public void installApplication()
        {
            try
            {
                string installerpath = System.IO.Path.GetTempPath() + m_downloadfilename;
                Process installapp = new Process();
                installapp.StartInfo.FileName = installerpath;
                installapp.Start();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "installApplication");
            }
            
        }

        /// <summary>
        /// Returns the byte length of ExeFile/BeldaZoSetup.exe under the working directory and
        /// records its product version. It returns 0 when the file is missing or reading fails,
        /// including a null ProductVersion, which makes Trim throw.
        /// </summary>
        public long getCurrentExeInfo()
        {
            try
            {
                string curdir = Directory.GetCurrentDirectory();
                string currentfilename = @"/ExeFile/BeldaZoSetup.exe";
                string setupExePath = curdir + currentfilename;
                if (File.Exists(setupExePath))
                {
                    FileInfo f = new FileInfo(setupExePath);
                    long fsize = f.Length;
                    FileVersionInfo fv = FileVersionInfo.GetVersionInfo(setupExePath);
                    m_CurrentVersion = fv.ProductVersion.Trim();
                    return fsize;
                }
                else
                {
                    return 0;
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "getCurrentExeInfo");
                return 0;
            }
            
        }


        /// <summary>
        /// Sends a GET and maps the whole reply text to m_Status. New gives Start, and Old gives
        /// Resume only when the size strings differ, for example local 500 and remote 1000.
        /// Anything else, including Old with equal sizes, gives None. On failure m_Status keeps its
        /// previous value.
        /// </summary>
        public void CompareVersionApi(string api_url)
        {
            try
            {
                string readStreamData = string.Empty;

                HttpWebRequest request = WebRequest.Create(api_url) as HttpWebRequest;
                request.Method = "GET";
                request.ContentType = "application/x-www-form-urlencoded";
                request.KeepAlive = true; ;
                using (HttpWebResponse response = request.GetResponse() as HttpWebResponse)
                {
                    using (StreamReader streamReader = new StreamReader(response.GetResponseStream()))
                    {
                        readStreamData = streamReader.ReadToEnd();
                    }
                }

                if (readStreamData == "New")
                {
                    m_Status = "Start";
                }
                else if (readStreamData == "Old" && m_CurrentfileSize != m_NewfileSize)
                {
                    m_Status = "Resume";
                }
                else
                {
                    m_Status = "None";
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "CompareVersionApi");
            }
            
        }

        /// <summary>
        /// Returns the raw reply body, or null after logging a failure; CheckUpdates parses it as a
        /// query string.
        /// </summary>
        public string GetDownloadUrl(string api_url)
        {
            try
            {
                string readStreamData = string.Empty;

                HttpWebRequest request = WebRequest.Create(api_url) as HttpWebRequest;
                request.Method = "GET";
                request.ContentType = "application/x-www-form-urlencoded";
                request.KeepAlive = true; ;
                using (HttpWebResponse response = request.GetResponse() as HttpWebResponse)
                {
                    using (StreamReader streamReader = new StreamReader(response.GetResponseStream()))
                    {
                        readStreamData = streamReader.ReadToEnd();
                    }
                }
                return readStreamData;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "GetDownloadUrl");
                return null;
            }
        }

        /// <summary>
        /// Copies Company, Productname and Version from AppSettings.json into AppSettings. Without
        /// the file it sets defaults with an empty Version, which CheckUpdates treats as no stored
        /// version.
        /// </summary>
        public void LoadVersionDetails()
        {
            try
            {
                string fileName = Directory.GetCurrentDirectory() + "//AppSettings.json";


                if (File.Exists(fileName))
                {

                    JavaScriptSerializer jsz = new JavaScriptSerializer();
                    VersionSettings objVersionSettings = new VersionSettings();

                    string data = File.ReadAllText(fileName);
                    // A property missing from the JSON comes back null and is copied into
                    // AppSettings as null.
                    objVersionSettings = jsz.Deserialize<VersionSettings>(data);

                    LorroRen.Common.AppSettings.Company = objVersionSettings.Company;
                    LorroRen.Common.AppSettings.Productname = objVersionSettings.Productname;
                    LorroRen.Common.AppSettings.Version = objVersionSettings.Version;


                }
                else
                {
                    LorroRen.Common.AppSettings.Company = "Dratavex";
                    LorroRen.Common.AppSettings.Productname = "BeldaZo Windows";
                    LorroRen.Common.AppSettings.Version = string.Empty;
                }

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadVersionDetails");
            }

            
        }

        /// <summary>
        /// Returns the remote installer size as raw reply text, or null on failure; CheckUpdates
        /// stores it unchanged in m_NewfileSize for string comparison.
        /// </summary>
        public string GetFileInfo(string api_url)
        {
            try
            {
                string readStreamData = string.Empty;

                HttpWebRequest request = WebRequest.Create(api_url) as HttpWebRequest;
                request.Method = "GET";
                request.ContentType = "application/x-www-form-urlencoded";
                request.KeepAlive = true; ;
                using (HttpWebResponse response = request.GetResponse() as HttpWebResponse)
                {
                    using (StreamReader streamReader = new StreamReader(response.GetResponseStream()))
                    {
                        readStreamData = streamReader.ReadToEnd();
                    }
                }
                return readStreamData;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "GetFileInfo");
                return null;
            }
        }

      
    }
}
