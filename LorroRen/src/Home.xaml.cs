/*
 * Starts two worker threads when the page is built. One runs an update check. The other runs
 * CheckDeviceSettings, which refreshes the user's settings list, turns the user's language name
 * into an id and asks the settings service for this device's default settings. If the service
 * returns nothing, it shows dialogs on the UI thread so the user can name the device and pick
 * settings, then assigns or creates a record and fetches again. The settings XML is downloaded
 * from S3 and parsed into lock data; the user id and email are then written to the registry and to
 * text files in the common application data folder. The click handlers navigate the main window's
 * container to admin or report pages, chosen by product code and free level.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using System.Windows;
using System.Web.Script.Serialization;
using Amazon.S3.Model;
using BeldaZoTree;
using Amazon.S3;
using Amazon.S3.Transfer;
using Amazon;

using System.Windows.Controls;
using LorroRen.Model;
using BeldaZo.Common;
using System.Drawing;
using ST.Core.Lib;
using ImageTools;
using BeldaZo.Views.Admin;

using LorroRen;
using System.Web.UI;
using Page = System.Windows.Controls.Page;
using LorroRen.Common;

namespace BELDAZO
{
    /// <summary>
    /// Interaction logic for Home.xaml
    /// </summary>
    public partial class Home : Page
    {
        #region Declaration
        /// <summary>
        /// Starts at 1. LoadLanguage overwrites it, and CheckDeviceSettings passes it as the
        /// settings id in its first request.
        /// </summary>
        int LanguageId = 1;
        /// <summary>
        /// Owning window, whose maincontainer frame is used by both click handlers to navigate.
        /// </summary>
        MainWindow m_main = null;
        #endregion
        #region Constructors
        public Home(MainWindow main)
        {
            InitializeComponent();
            m_main = main;
            // Runs after InitializeComponent. The worker threads start at once, so any UI work
            // they do has to go through the Dispatcher.
            RegisterHardware();
        }


        #endregion

        #region Main Functions
        /// <summary>
        /// Threads built with new Thread are foreground by default, so the process stays alive
        /// until both finish. This try only covers creating and starting them; exceptions inside
        /// them are handled by their own code.
        /// </summary>
        private void RegisterHardware()
        {
            try
            {
                Thread UpdateChecker = new Thread(new ThreadStart(new CheckNewUpdates().CheckUpdates));
                UpdateChecker.Start();

                Thread DevSettings = new Thread(new ThreadStart(CheckDeviceSettings));
                DevSettings.Start();
            }
            catch(Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "RegisterHardware");
            }
            
        }

        /// <summary>
        /// Returns null on any failure (network, JSON, S3 or a missing SettingID), and
        /// CheckDeviceSettings treats null as meaning no settings exist for the device.
        /// </summary>
        public SettingsForGUI GetDefaultSettingsForUserEx(int userid, int settid, bool creatnew, string devicename, string friendlyname, string description, string Language)
        {
            try
            {
                SettingsForGUI settingitem = new SettingsForGUI();

                string baseUrl = CommonSettings.AdvancedBaseUrl;
                string cmd = "CreateNewLanguageSettings";

                string sAppname = CommonSettings.ApplicationName;
                string sAppKey = CommonSettings.ApiKey;
                // Only the new name and description are URI-escaped. Device name and friendly name
                // are taken from CommonSettings, not from the arguments.
                String sUrl = baseUrl + cmd + "?appname=" + sAppname + "&apikey=" + sAppKey
                    + "&Userid=" + userid + "&Devicename=" + CommonSettings.AuthInfo.ComputerID + "&Friendlyname=" + CommonSettings.Devicename
                    + "&Createnew=" + creatnew.ToString() + "&Settingidtocopy=" + settid + "&Newname=" + Uri.EscapeDataString(friendlyname ?? "") + "&Newdesc=" + Uri.EscapeDataString(description ?? "") + "&Platform=1&LanguageCode="+Language;
                HttpWebRequest WebRequest = (HttpWebRequest)System.Net.WebRequest.Create(sUrl);
                string readString = new System.IO.StreamReader(WebRequest.GetResponse().GetResponseStream()).ReadToEnd();


                SettingsForDB customermodel = new SettingsForDB();
                AmazonS3Config S3Config = new AmazonS3Config();
                S3Credentials s3 = CommonSettings.LoadS3Details();
                S3Config.ServiceURL = s3.serviceURL;
                AmazonS3Client s3Client = new AmazonS3Client(s3.accessKey, s3.secretKey, S3Config);
                // The JSON is parsed only when the raw text contains "UserID"; otherwise the
                // freshly constructed SettingsForDB is checked below instead.
                if (readString.Contains("UserID"))
                {
                    JavaScriptSerializer js = new JavaScriptSerializer();
                    customermodel = js.Deserialize<SettingsForDB>(readString);
                }

                // A SettingID above zero is the only sign of success; anything else returns null
                // without touching S3.
                if (customermodel != null && customermodel.SettingID > 0)
                {


                    TransferUtility utility = new TransferUtility(s3Client);
                    GetObjectRequest request = new GetObjectRequest();
                    request.BucketName = s3.bucketName;
                    request.Key = customermodel.XmlFileName;
                    // The object key is the XmlFileName that the service returned, fetched from
                    // the bucket named in the stored S3 details.
                    GetObjectResponse response = s3Client.GetObject(request);

                    if (response != null)
                    {
                        // The whole object is copied into memory so the parser gets one byte
                        // array. If parsing fails, lockData stays null while the other fields are
                        // still filled.
                        MemoryStream memoryStream = new MemoryStream();
                        response.ResponseStream.CopyTo(memoryStream);
                        byte[] buffer = memoryStream.ToArray();
                        settingitem.lockData = LockDataFromStream(buffer);
                    }
                    settingitem.UserID = customermodel.UserID;
                    settingitem.SettingID = customermodel.SettingID;
                    settingitem.FriendlyName = customermodel.FriendlyName;
                    settingitem.Description = customermodel.Description;
                    settingitem.XmlFileName = customermodel.XmlFileName;
                    return settingitem;
                }
                else
                {
                    return null;
                }
            }
            catch(Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "GetDefaultSettingsForUserEx");
                return null;
            }
           
        }

        /// <summary>
        /// Parses XML bytes into lock data and returns null instead of throwing, so a bad file only
        /// leaves lockData empty.
        /// </summary>
        private BeldaZoData LockDataFromStream(byte[] lockdataStream)
        {
            try
            {
                return (BeldaZoData.LoadFromXMLData(ref lockdataStream));
            }
            catch(Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "LockDataFromStream");
                return null;
            }
            
        }

        /// <summary>
        /// Replaces CommonSettings.m_SettingsList only with a non-empty list. A null or empty
        /// response, or text without "ID", keeps the previous list.
        /// </summary>
        private void UpdateSettings(bool bRefresh)
        {
            try
            {
                int userid = CommonSettings.userInfo.userID;
                string usertoken = CommonSettings.Settingstocken;
                List<SettingItemComplete> settingitems = new List<SettingItemComplete>();
                string baseUrl = CommonSettings.SettingsBaseURI;
                string cmd = "GetSettingsListComplete";

                string sAppname = CommonSettings.ApplicationName;
                string sAppKey = CommonSettings.ApiKey;



                String sUrl = baseUrl + cmd + "?appname=" + sAppname + "&apikey=" + sAppKey
                    + "&Userid=" + userid;

                HttpWebRequest WebRequest = (HttpWebRequest)System.Net.WebRequest.Create(sUrl);
                string readString = new System.IO.StreamReader(WebRequest.GetResponse().GetResponseStream()).ReadToEnd();

                if (readString.Contains("ID"))
                {
                    JavaScriptSerializer js = new JavaScriptSerializer();
                    settingitems = js.Deserialize<List<SettingItemComplete>>(readString);
                }

                if (settingitems == null || settingitems.Count == 0)
                {
                    return;
                }


                CommonSettings.m_SettingsList = settingitems;
            }
            catch(Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "UpdateSettings");
            }
           
        }

        /// <summary>
        /// Keeps the stored machine identity only if LoadCFromRegistry succeeds and IsValid passes;
        /// in every other case CreateAsNew builds a fresh one. LoadUFromRegistry then runs in both
        /// cases.
        /// </summary>
        private void InitMachineID()
        {
            try
            {
                bool bIsOldVersion = true;
                if (!CommonSettings.AuthInfo.LoadCFromRegistry())
                {
                    bIsOldVersion = false;
                }
                if (bIsOldVersion && !CommonSettings.AuthInfo.IsValid())
                {
                    bIsOldVersion = false;
                }
                if (!bIsOldVersion)
                {
                    CommonSettings.AuthInfo.CreateAsNew();
                }
                CommonSettings.AuthInfo.LoadUFromRegistry();
            }
            catch (Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "InitMachineID");
            }
        }

        /// <summary>
        /// Maps the user's language name to a numeric id. A name matching none of the checks leaves
        /// LanguageId as it was (1 at first). Example: "French" sets 13.
        /// </summary>
        public void LoadLanguage()
        {
            try
       {
            if (CommonSettings.userInfo.language == "English")
            {
                LanguageId = 1;
            }
            if (CommonSettings.userInfo.language == "Hindi")
            {
                LanguageId = 2;
            }
            if (CommonSettings.userInfo.language == "Korean")
            {
                LanguageId = 3;
            }
            if (CommonSettings.userInfo.language == "Japanese")
            {
                LanguageId = 4;
            }
            if (CommonSettings.userInfo.language == "Russian")
            {
                LanguageId = 5;
            }
            if (CommonSettings.userInfo.language == "Arabic")
            {
                LanguageId = 6;
            }
            if (CommonSettings.userInfo.language == "Spanish")
            {
                LanguageId = 7;
            }
            if (CommonSettings.userInfo.language == "Italian")
            {
                LanguageId = 8;
            }
            if (CommonSettings.userInfo.language == "Bengali")
            {
                LanguageId = 9;
            }
            if (CommonSettings.userInfo.language == "Portuguese")
            {
                LanguageId = 10;
            }
            if (CommonSettings.userInfo.language == "Turkish")
            {
                LanguageId = 11;
            }
            if (CommonSettings.userInfo.language == "French")
            {
                LanguageId = 13;
            }
            if (CommonSettings.userInfo.language == "Chinese")
            {
                LanguageId = 14;
            }
            if (CommonSettings.userInfo.language == "German")
            {
                LanguageId = 15;
            }
        }
        catch (Exception err)
         {
            ErrorAnalytics.ErrorLogAnalytics(err, "LoadLanguageInHome");
        }
        }

        private void CheckDeviceSettings()
        {
            try
            {
                // Refreshes the settings list, then sets LanguageId, which the next call needs as
                // its settings id.
                UpdateSettings(false);
                LoadLanguage();
                SettingsForGUI settingitem = GetDefaultSettingsForUserEx(CommonSettings.userInfo.userID, LanguageId, false,"", "", "", CommonSettings.userInfo.language);
                if (settingitem == null)
                {
                    // Dispatcher.Invoke is synchronous, so this worker waits until the dialogs
                    // close. Only after that does it read the choices they left in CommonSettings.
                    System.Windows.Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, (Action)(() =>
                    {
                        DeviceName dialogue = new DeviceName();
                        dialogue.ShowDialog();

                        // If no device name was given, the user is told and the application shuts
                        // down.
                        if (string.IsNullOrEmpty(CommonSettings.Devicename))
                        {
                            MessageWindow message = new MessageWindow(LorroRen.Resources.Cannot_get_the_device_friendly);
                            message.ShowDialog();
                            System.Windows.Application.Current.Shutdown();
                        }

                        // Which configuration path runs depends on the product code; only "E"
                        // shows ConfigureSettings as a dialog.
                        if (CommonSettings.userInfo.product == "H")
                        {
                            ConfigureSettings cfg = new ConfigureSettings();
                        }
                        else if (CommonSettings.userInfo.product == "E")
                        {
                            ConfigureSettings cfg = new ConfigureSettings();
                            cfg.ShowDialog();
                        }
                    }));

                    int chosenSettingsId = CommonSettings.SelectedSettingsID;

                    // When reusing an existing setting, it is first assigned to this device. Only
                    // a response of exactly "Success" leads to a new fetch with id -1 in the
                    // selected language; any other reply leaves settingitem null.
                    if (CommonSettings.IsUseExisting)
                    {
                        string assignCmd = CommonSettings.SettingsBaseURI + "AssignSettingToDevice";
                        string appName = CommonSettings.ApplicationName;
                        string appKey = CommonSettings.ApiKey;
                        String assignUrl = assignCmd + "?appname=" + appName + "&apikey=" + appKey + "&Settingid=" + chosenSettingsId + "&Userid=" +
                            CommonSettings.userInfo.userID + "&Devicename=" + CommonSettings.AuthInfo.ComputerID + "&Friendlyname=" + CommonSettings.Devicename + "&Platform=1";
                        HttpWebRequest assignRequest = (HttpWebRequest)System.Net.WebRequest.Create(assignUrl);
                        string assignResponse = new StreamReader(assignRequest.GetResponse().GetResponseStream()).ReadToEnd();
                        if (assignResponse == "Success")
                        {
                            settingitem = GetDefaultSettingsForUserEx(CommonSettings.userInfo.userID,-1, false, "", "", "", CommonSettings.SelectedLanguageName);
                        }
                    }
                    else
                    {
                        // Creates a new record copying chosenSettingsId, under the chosen name,
                        // description and language.
                        settingitem = GetDefaultSettingsForUserEx(CommonSettings.userInfo.userID,
                            chosenSettingsId, true, CommonSettings.Devicename, CommonSettings.SelectedSettingName, CommonSettings.SelectedDescription, CommonSettings.SelectedLanguageName);
                    }

                }

                // DefaultSettingsID is set only when the XML was parsed into lock data. A null
                // result shows an error and shuts down through the UI thread, and this worker then
                // carries on.
                if (settingitem != null)
                {
                    if (settingitem.lockData != null)
                    {
                        CommonSettings.DefaultSettingsID = settingitem.SettingID;
                    }
                }
                else
                {
                    System.Windows.Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, (Action)(() =>
                    {
                        MessageWindow message = new MessageWindow(LorroRen.Resources.Cannot_get_the_default_setting);
                        message.ShowDialog();
                        System.Windows.Application.Current.Shutdown();

                    }));
                }

                // Runs a second time because a setting may have been assigned or created above.
                UpdateSettings(true);

                // "useridchanged" is checked second and so overrides "userfirsttime". Example:
                // stored Email empty, stored UserID 5 and current userID 7 gives "useridchanged".
                string msg = string.Empty;
                if (string.IsNullOrEmpty(CommonSettings.AuthInfo.Email))
                {
                    msg = "userfirsttime";
                }
                if (CommonSettings.AuthInfo.UserID > 0 && CommonSettings.userInfo.userID > 0 && CommonSettings.AuthInfo.UserID != CommonSettings.userInfo.userID)
                {
                    msg = "useridchanged";
                }

                // Only when a message was chosen are the stored id and email replaced by the
                // current user's, saved to the registry and announced through the message file.
                if (!string.IsNullOrEmpty(msg))
                {
                    CommonSettings.AuthInfo.UserID = CommonSettings.userInfo.userID;
                    CommonSettings.AuthInfo.Email = CommonSettings.userInfo.email;
                    CommonSettings.AuthInfo.SaveUIDToRegistry();
                    BroadCastUpdateMsg(msg);
                }

                // The user-info file is rewritten on every run with the stored email, whether or
                // not it changed.
                BroadCastUpdateUserMsg(CommonSettings.AuthInfo.Email);
            }
            catch(Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "CheckDeviceSettings");
            }
            
        }

        /// <summary>
        /// Resizes the image at impath to 300x300 with a "White" fill through
        /// ImageResize.FixedSize, encodes it as JPEG and uploads it to the photo bucket under
        /// filename. Returns true after Upload returns, or false after logging any exception.
        /// </summary>
        private bool UpdateImage(string filename, string impath)
        {
            try
            {
                System.Drawing.Image image = System.Drawing.Image.FromFile(impath);
                ImageConverter converter = new ImageConverter();
                byte[] imgbyte = (byte[])converter.ConvertTo(image, typeof(byte[]));

                System.Drawing.Image imageImage = new Bitmap(impath);
                ImageResize imageresize = new ImageResize();
                Bitmap bmpresize = imageresize.FixedSize(imageImage, 300, 300, "White");
                MemoryStream ms = new MemoryStream();
                bmpresize.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg);
                byte[] bytesThumb = ms.GetBuffer();

                S3Credentials s3 = CommonSettings.LoadS3Details();
                AmazonS3Config config1 = new AmazonS3Config();
                config1.ServiceURL = s3.serviceURL;
                TransferUtility transUtility = new TransferUtility(new AmazonS3Client("", "", config1));
                MemoryStream stream1 = new MemoryStream();
                stream1.Write(bytesThumb, 0, bytesThumb.Length);
                // The stream is rewound so the upload reads from the first byte.
                stream1.Position = 0;
                TransferUtilityUploadRequest uploadRequest = new TransferUtilityUploadRequest();
                uploadRequest.BucketName = s3.photoBucketName;
                uploadRequest.Key = filename;
                uploadRequest.InputStream = stream1;
                transUtility.Upload(uploadRequest);
                return true;
            }
            catch(Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "UpdateImageInHomePage");
                return false;
            }
           
        }

        /// <summary>
        /// Overwrites the whole message file each time. WriteAllText does not create folders, so a
        /// missing data folder makes it throw, and that is logged.
        /// </summary>
        private void BroadCastUpdateMsg(string msg)
        {
            try
            {
                File.WriteAllText(GetMessageFilePath(), msg);
            }
            catch(Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "BroadCastUpdateMsg");
            }
        }
        /// <summary>
        /// Same behaviour as BroadCastUpdateMsg, but writes the email to the user-info file.
        /// </summary>
        private void BroadCastUpdateUserMsg(string msg)
        {
            try
            {
                File.WriteAllText(GetUserInfoFilePath(), msg);
            }
            catch(Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "BroadCastUpdateUserMsg");
            }
        }

        /// <summary>
        /// Public and static so other code can find the file without a Home instance.
        /// CommonApplicationData is shared by all users of the machine.
        /// </summary>
        public static string GetMessageFilePath()
        {
            string dataFolder = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), @"Dratavex\BeldaZo");
            return Path.Combine(dataFolder, "BeldaZoMsgs.txt");
        }

        public static string GetUserInfoFilePath()
        {
            string dataFolder = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), @"Dratavex\BeldaZo");
            return Path.Combine(dataFolder, "BeldaZoUser.txt");
        }

        #endregion
        #region EventHandler
        /// <summary>
        /// Opens AdminHome inside the main window's frame, passing the window on so that page can
        /// navigate as well.
        /// </summary>
        private void Admin_Click_1(object sender, RoutedEventArgs e)
        {
            try
            {
                AdminHome adminHome = new AdminHome(m_main);
                m_main.maincontainer.Navigate(adminHome);
            }
            catch(Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "Admin_Click_1");
            }
            
        }

        /// <summary>
        /// Free level: "H" goes to SimpleReport and "E" to AdminFreeUsageReport. Paid: "H" goes to
        /// SimpleReport and "E" to ReportHome. Every path except ReportHome sets bHistoryreport.
        /// Any other product code does nothing.
        /// </summary>
        private void Report_Click_1(object sender, RoutedEventArgs e)
        {
            try
            {
                if (CommonSettings.bFreeLevel)
                {
                    if (CommonSettings.userInfo.product == "H")
                    {
                        LorroRen.Views.Report.SimpleReport simpleReport = new LorroRen.Views.Report.SimpleReport(m_main);
                        m_main.maincontainer.Navigate(simpleReport);
                        CommonSettings.bHistoryreport = true;
                    }
                    else if (CommonSettings.userInfo.product == "E")
                    {
                        LorroRen.Views.Report.AdminFreeUsageReport adminFreeUsageReport = new LorroRen.Views.Report.AdminFreeUsageReport(m_main);
                        m_main.maincontainer.Navigate(adminFreeUsageReport);
                        CommonSettings.bHistoryreport = true;
                    }

                   
                }
                else
                {
                    if (CommonSettings.userInfo.product == "H")
                    {
                        LorroRen.Views.Report.SimpleReport simpleReport = new LorroRen.Views.Report.SimpleReport(m_main);
                        m_main.maincontainer.Navigate(simpleReport);
                        CommonSettings.bHistoryreport = true;
                    }
                    else if (CommonSettings.userInfo.product == "E")
                    {
                        ReportHome reportHome = new ReportHome(m_main);
                        m_main.maincontainer.Navigate(reportHome);
                    }
                    
                }
            }
            catch (Exception err)
            {
                ErrorAnalytics.ErrorLogAnalytics(err, "Report_Click_1");
            }
           
        }

        #endregion
    }
}
