/*
 * Edits a two-level list of categories and the sites inside each one, held in the shared
 * CommonSettings.m_settGUI.lockData.Programs, on behalf of an admin view bound through
 * INotifyPropertyChanged. Command handlers change that shared model in place and then rebuild the
 * bound SiteData rows: ApplicationList has one row per category and SiteKeyList has the sites of
 * the selected category. Selection is kept in m_categoryid and m_siteid, which the edit and delete
 * handlers set and the add/update handlers later read. The captions EditCaption and EditKeyCaption
 * switch between "Add" and "Update", and they choose whether OnCategoryAdd and OnSiteAdd insert a
 * new item or change the selected one. A separate loading path fetches a settings record and S3
 * credentials over HTTP, then reads an XML object from S3 into lockData. Each command handler
 * catches its own exceptions and passes them to ErrorAnalytics, so a failed command does nothing
 * visible except what it already changed.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.IO;
using System.ComponentModel;
using BeldaZoTree;
using System.Windows.Controls;
using GalaSoft.MvvmLight.Command;
using System.Windows;
using BeldaZo.Model;
using System.Net;
using System.Web.Script.Serialization;
using Amazon.S3;
using Amazon.Runtime;
using LorroRen;
using LorroRen.Model;
using Amazon.S3.Model;
using LorroRen.Common;
using BeldaZo.Common;
using Amazon.S3.Transfer;

namespace BeldaZo.ViewModel.Admin
{
    /// <summary>
    /// Holds no copy of the model, so its lists are views of lockData and can go stale whenever
    /// lockData changes outside a Load call.
    /// </summary>
    public class ApplicationViewModel : INotifyPropertyChanged
    {

        #region private variables
        /// <summary>
        /// Backing store for ApplicationList; LoadApplicationList replaces it with a new collection
        /// on each call instead of editing it.
        /// </summary>
        private ObservableCollection<SiteData> _lstApplicationlist;
        /// <summary>
        /// Holds either "Add" or "Update"; OnSiteAdd compares it to the literal "Add" to pick its
        /// branch, so any other text acts as update.
        /// </summary>
        private string _EditKeyCaption;
        private bool _EditKey;
        /// <summary>
        /// Hidden at construction and by OnEditSettings, and shown only by OnEditAllSetting once a
        /// category's sites are loaded.
        /// </summary>
        private Visibility _VisibleKeyGrid;
        /// <summary>
        /// Backing store for SiteKeyList, the rows for the sites of the category in m_categoryid.
        /// </summary>
        private ObservableCollection<SiteData> _SiteKeyList;
        private string _SiteName;
        public string _CategoryName;
        /// <summary>
        /// Holds either "Add" or "Update"; OnCategoryAdd compares it to "Add", so any other value
        /// sends the form to the update branch.
        /// </summary>
        private string _EditCaption;
        private bool _SiteEnableChecked;
        private bool _EnableChecked;
        //Master enable disable
        private bool _CatEnabled;
        /// <summary>
        /// Read only by OnEnableAllSites, which copies it onto every site of the selected category.
        /// </summary>
        private bool _KeywordEnabled;
        /// <summary>
        /// OnEditSettings writes this directly for default categories and raises the change event
        /// itself.
        /// </summary>
        public bool _isEditable;
        /// <summary>
        /// ID of the selected category, set by OnEditAllSetting and OnEditSettings; it stays 0
        /// until one of them runs, and the handlers skip their site reloads while it is not above
        /// 0.
        /// </summary>
        public int m_categoryid;
        /// <summary>
        /// ID of the site chosen by OnEditkeySettings or OnDeletekeySettings; the update branch of
        /// OnSiteAdd matches on it within m_categoryid.
        /// </summary>
        public int m_siteid;
        /// <summary>
        /// Set by the update branch of OnCategoryAdd to the category's new Checked value and read
        /// right after by EnableCatAllKeyword.
        /// </summary>
        public bool m_bCatEnable;
        #endregion
        #region Properties

        /// <summary>
        /// Assigning a new collection raises the change event, so the bound grid is rebound to the
        /// new rows rather than tracking single changes.
        /// </summary>
        public ObservableCollection<SiteData> ApplicationList
        {
            get
            {
                return this._lstApplicationlist;
            }
            set
            {
                this._lstApplicationlist = value;
                OnPropertyChanged("ApplicationList");
            }
        }
        /// <summary>
        /// Label for the site form button; set to "Update" by OnEditkeySettings and back to "Add"
        /// once OnSiteAdd finishes an update or OnEditAllSetting selects a category.
        /// </summary>
        public string EditKeyCaption
        {
            get
            {
                return this._EditKeyCaption;
            }
            set
            {
                this._EditKeyCaption = value;
                OnPropertyChanged("EditKeyCaption");
            }
        }

        public bool EditKey
        {
            get
            {
                return this._EditKey;
            }
            set
            {
                this._EditKey = value;
                OnPropertyChanged("EditKey");
            }
        }

        /// <summary>
        /// Controls whether the site grid is shown; OnEditSettings hides it because it also empties
        /// SiteKeyList.
        /// </summary>
        public Visibility VisibleKeyGrid
        {
            get
            {
                return this._VisibleKeyGrid;
            }
            set
            {
                this._VisibleKeyGrid = value;
                OnPropertyChanged("VisibleKeyGrid");
            }
        }

        /// <summary>
        /// Rows for the sites of the selected category, each holding SiteID, the first description
        /// text, and "Yes" or "No" from Site.Checked.
        /// </summary>
        public ObservableCollection<SiteData> SiteKeyList
        {
            get
            {
                return _SiteKeyList;
            }
            set
            {
                _SiteKeyList = value;
                OnPropertyChanged("SiteKeyList");
            }
        }
        /// <summary>
        /// Command properties bound by the view; the constructor creates each one, and each passes
        /// the clicked item, expected to be a SiteData, to its handler.
        /// </summary>
        public RelayCommand<object> CategoryAdd { get; set; }
        public RelayCommand<object> EditSettings { get; set; }
        public RelayCommand<object> DeleteSettings { get; set; }
        public RelayCommand<object> EditAll { get; set; }
        public RelayCommand<object> EditKeySettings { get; set; }
        public RelayCommand<object> DeleteKeySettings { get; set; }
        public RelayCommand<object> SiteAdd { get; set; }

        /// <summary>
        /// Text of the site form; cleared after each successful add or update in OnSiteAdd.
        /// </summary>
        public string SiteName
        {
            get
            {
                return this._SiteName;
            }
            set
            {
                this._SiteName = value;
                OnPropertyChanged("SiteName");
            }
        }


        /// <summary>
        /// Text of the category form; OnCategoryAdd reads it as the new or changed name and clears
        /// it afterwards.
        /// </summary>
        public string CategoryName
        {
            get
            {
                return this._CategoryName;
            }
            set
            {
                this._CategoryName = value;
                OnPropertyChanged("CategoryName");
            }
        }


        /// <summary>
        /// Label for the category form button; OnEditSettings sets it to "Update", and
        /// OnCategoryAdd sets it back to "Add" after an update.
        /// </summary>
        public string EditCaption
        {
            get
            {
                return this._EditCaption;
            }
            set
            {
                this._EditCaption = value;
                OnPropertyChanged("EditCaption");
            }
        }

        /// <summary>
        /// Checkbox state for the site form, written to Site.Checked by OnSiteAdd.
        /// </summary>
        public bool SiteEnableChecked
        {
            get
            {
                return this._SiteEnableChecked;
            }
            set
            {
                this._SiteEnableChecked = value;
                OnPropertyChanged("SiteEnableChecked");
            }
        }

        /// <summary>
        /// Checkbox state for the category form, written to Category.Checked by OnCategoryAdd.
        /// </summary>
        public bool EnableChecked
        {
            get
            {
                return this._EnableChecked;
            }
            set
            {
                this._EnableChecked = value;
                OnPropertyChanged("EnableChecked");
            }
        }

        /// <summary>
        /// Global switch read by OnEnableAll, EnableAllKeyword and DisableAllKeyword to choose true
        /// or false for all categories and sites.
        /// </summary>
        public bool CatEnabled
        {
            get
            {
                return this._CatEnabled;
            }
            set
            {
                _CatEnabled = value;
                OnPropertyChanged("CatEnabled");
            }
        }

        /// <summary>
        /// Switch read by OnEnableAllSites to set all sites of the selected category on or off.
        /// </summary>
        public bool KeywordEnabled
        {
            get { return _KeywordEnabled; }
            set
            {
                _KeywordEnabled = value;
                OnPropertyChanged("KeywordEnabled");
            }
        }

        /// <summary>
        /// Bound flag that OnEditSettings sets to true for default categories and false for the
        /// rest.
        /// </summary>
        public bool IsEditable
        {
            get
            {
                return _isEditable;
            }
            set
            {
                _isEditable = value;
                OnPropertyChanged("IsEditable");
            }
        }

        /// <summary>
        /// Commands for the two bulk switches: EnableAllSites acts on the selected category's
        /// sites, EnableAll on every category and site.
        /// </summary>
        public RelayCommand<object> EnableAllSites { get; set; }
        public RelayCommand<object> EnableAll { get; set; }

        #endregion

        /// <summary>
        /// Builds the category rows first, then sets the form to add mode with the site grid
        /// hidden, then wires each command to its handler.
        /// </summary>
        public ApplicationViewModel()
        {
            try
            {
                // LoadApplicationList has its own catch, so if lockData cannot be read the error
                // is logged there, ApplicationList is left as an empty collection, and the
                // constructor goes on to create the commands.
                LoadApplicationList();
                EditCaption = "Add";
                EditKeyCaption = "Add";
                EditKey = false;
                VisibleKeyGrid = Visibility.Hidden;
                CategoryAdd = new RelayCommand<object>((obj) => OnCategoryAdd(obj));
                EditSettings = new RelayCommand<object>((obj) => OnEditSettings(obj));
                DeleteSettings = new RelayCommand<object>((obj) => OnDeleteSettings(obj));
                EditAll = new RelayCommand<object>((obj) => OnEditAllSetting(obj));
                EditKeySettings = new RelayCommand<object>((obj) => OnEditkeySettings(obj));
                SiteAdd = new RelayCommand<object>((obj) => OnSiteAdd(obj));
                DeleteKeySettings = new RelayCommand<object>((obj) => OnDeletekeySettings(obj));
                EnableAll = new RelayCommand<object>((obj) => OnEnableAll(obj));
                EnableAllSites = new RelayCommand<object>((obj) => OnEnableAllSites(obj));
            }
            catch (Exception ex)
            {
                // Reached only if something after the list load throws; any commands not yet
                // assigned then stay null.
                ErrorAnalytics.ErrorLogAnalytics(ex, "ApplicationViewModel");
            }
        }

        #region OnEnableAllSites
        /// <summary>
        /// Copies KeywordEnabled onto Checked for each site of every category whose ID equals
        /// m_categoryid, then reloads SiteKeyList; does nothing when no category is selected.
        /// </summary>
        private void OnEnableAllSites(object obj)
        {
            try
            {
                if (m_categoryid > 0)
                {
                    if (KeywordEnabled == true)
                    {
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                        {
                            if (CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == m_categoryid)
                            {
                                // The site count is read once per category; the loop only changes
                                // Checked, so the count does not change during it.
                                int Count = CommonSettings.m_settGUI.lockData.Programs[i].Sites.Count;
                                for (int j = 0; j < Count; j++)
                                {
                                    CommonSettings.m_settGUI.lockData.Programs[i].Sites[j].Checked = true;
                                }
                            }
                        }
                    }
                    else
                    {
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                        {
                            if (CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == m_categoryid)
                            {
                                int Count = CommonSettings.m_settGUI.lockData.Programs[i].Sites.Count;
                                for (int j = 0; j < Count; j++)
                                {
                                    CommonSettings.m_settGUI.lockData.Programs[i].Sites[j].Checked = false;
                                }
                            }
                        }
                    }
                    // Rebuilds the rows so the grid shows the new "Yes" or "No" values.
                    LoadSiteKeyList(m_categoryid);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEnableAllSitesInApplicationViewModel");
            }
        }
        #endregion
        #region OnEnableAll
        /// <summary>
        /// Sets Checked on every category to CatEnabled, cascades the same value to every site of
        /// every category, and then rebuilds both bound lists; the two branches call these in a
        /// different order but end in the same state.
        /// </summary>
        private void OnEnableAll(object obj)
        {
            try
            {
                // The category count is cached because the loops change only flags, never the list
                // size.
                int Count = CommonSettings.m_settGUI.lockData.Programs.Count;
                if (CatEnabled)
                {
                    for (int i = 0; i < Count; i++)
                    {
                        CommonSettings.m_settGUI.lockData.Programs[i].Checked = true;
                    }
                    // Runs after the category flags are set; it checks CatEnabled again, which is
                    // true here, so all sites become checked.
                    EnableAllKeyword();
                    if (m_categoryid > 0)
                    {
                        LoadSiteKeyList(m_categoryid);
                    }
                    // Category rows are rebuilt last so ApplicationList shows the new flags.
                    LoadApplicationList();
                }
                else
                {
                    for (int i = 0; i < Count; i++)
                    {
                        CommonSettings.m_settGUI.lockData.Programs[i].Checked = false;
                    }
                    LoadApplicationList();
                    // DisableAllKeyword checks that CatEnabled is false, which holds in this
                    // branch, then clears Checked on all sites.
                    DisableAllKeyword();
                    if (m_categoryid > 0)
                    {
                        LoadSiteKeyList(m_categoryid);
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEnableAllInApplicationViewModel");
            }
        }
        #endregion

        #region EnableAllKeyword
        /// <summary>
        /// Sets Checked on all sites of all categories, but only while CatEnabled is true; if it is
        /// false the call does nothing.
        /// </summary>
        private void EnableAllKeyword()
        {
            try
            {
                if (CatEnabled == true)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                    {
                        int Count = CommonSettings.m_settGUI.lockData.Programs[i].Sites.Count;
                        for (int j = 0; j < Count; j++)
                        {
                            CommonSettings.m_settGUI.lockData.Programs[i].Sites[j].Checked = true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "EnableAllKeywordInApplicationViewModel");
            }
        }
        #endregion
        #region DisableAllKeyword
        /// <summary>
        /// Clears Checked on all sites of all categories, but only while CatEnabled is false; if it
        /// is true the call does nothing.
        /// </summary>
        private void DisableAllKeyword()
        {
            try
            {
                if (CatEnabled == false)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                    {
                        int Count = CommonSettings.m_settGUI.lockData.Programs[i].Sites.Count;
                        for (int j = 0; j < Count; j++)
                        {
                            CommonSettings.m_settGUI.lockData.Programs[i].Sites[j].Checked = false;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "DisableAllKeywordInApplicationViewModel");
            }
        }
        #endregion
        #region DisableCatAllKeyword
        private void DisableCatAllKeyword(int id)
        {
            try
            {
                if (m_bCatEnable == false)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == id)
                        {
                            int Count = CommonSettings.m_settGUI.lockData.Programs[i].Sites.Count;
                            for (int j = 0; j < Count; j++)
                            {
                                CommonSettings.m_settGUI.lockData.Programs[i].Sites[j].Checked = true;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "DisableCatAllKeywordInApplicationViewModel");
            }
        }
        #endregion

        #region EnableCatAllKeyword
        /// <summary>
        /// Copies m_bCatEnable onto Checked for each site in categories whose CategoryID equals id;
        /// for example, turning off a category with three sites leaves all three unchecked.
        /// </summary>
        private void EnableCatAllKeyword(int id)
        {
            try
            {
                // Both branches go over the same categories and differ only in the value they
                // write.
                if (m_bCatEnable == true)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == id)
                        {
                            int Count = CommonSettings.m_settGUI.lockData.Programs[i].Sites.Count;
                            for (int j = 0; j < Count; j++)
                            {
                                CommonSettings.m_settGUI.lockData.Programs[i].Sites[j].Checked = true;
                            }
                        }
                    }
                }
                else
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == id)
                        {
                            int Count = CommonSettings.m_settGUI.lockData.Programs[i].Sites.Count;
                            for (int j = 0; j < Count; j++)
                            {
                                CommonSettings.m_settGUI.lockData.Programs[i].Sites[j].Checked = false;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "EnableCatAllKeywordInApplicationViewModel");
            }
        }

        #endregion

        #region LoadS3Details
        /// <summary>
        /// Requests SettingsBaseURI + "GetAmazonCredentials" with the API key and application name
        /// as query parameters and deserializes the JSON reply into S3Credentials.
        /// </summary>
        private S3Credentials LoadS3Details()
        {
            // Created before the request so that both the non-matching reply path and the catch
            // path return this default instance rather than null.
            S3Credentials cred = new S3Credentials();
            try
            {
                string baseURL = CommonSettings.SettingsBaseURI;
                string controller = "GetAmazonCredentials";
                string appname = CommonSettings.ApplicationName;
                string apikey = CommonSettings.ApiKey;
                WebRequest r1 = WebRequest.Create(baseURL + controller + "?Apikey=" + apikey + "&Appname=" + appname);
                HttpWebResponse res1 = (HttpWebResponse)r1.GetResponse();
                Stream st1 = res1.GetResponseStream();
                StreamReader sr1 = new StreamReader(st1);
                string s1 = sr1.ReadToEnd();
                // A body without "serviceURL" is not parsed, and the default credentials are
                // returned unchanged.
                if (s1.Contains("serviceURL"))
                {
                    JavaScriptSerializer ser = new JavaScriptSerializer();
                    cred = ser.Deserialize<S3Credentials>(s1);
                }
                return cred;
            }
            catch (Exception er)
            {
                // Network, HTTP error status and JSON failures all end here, and the caller gets
                // the default credentials.
                ErrorAnalytics.ErrorLogAnalytics(er, "LoadS3DetailsInApplicationViewModel");
                return cred;
            }
        }
        #endregion

        #region LoadBeldaZoData
        /// <summary>
        /// Loads the current user's settings record, then the XML file it names from S3, into
        /// CommonSettings.m_settGUI; it returns early when there is no user ID above 0 and does
        /// nothing when settingsId is not above 0.
        /// </summary>
        private void LoadBeldaZoData()
        {
            try
            {
                int UserID = CommonSettings.userInfo.userID;
                if (UserID <= 0)
                    return;
                int SettingId = CommonSettings.settingsId;
                if (SettingId > 0)
                {
                    string baseURL = CommonSettings.SettingsBaseURI;
                    string controller = "GetSettingsObject";
                    string appname = CommonSettings.ApplicationName;
                    string apikey = CommonSettings.ApiKey;
                    // The query carries the app name, API key, user ID and setting ID; the reply
                    // is read in full as text before any check.
                    WebRequest r = WebRequest.Create(baseURL + controller + "?appname=" + appname + "&apikey=" + apikey + "&userid=" + UserID + "&settingid=" + SettingId);
                    HttpWebResponse response = (HttpWebResponse)r.GetResponse();
                    Stream stream = response.GetResponseStream();
                    StreamReader streamReader = new StreamReader(stream);
                    string jsonResp = streamReader.ReadToEnd();
                    SettingsForDB settingsobject = new SettingsForDB();
                    AmazonS3Config config = new AmazonS3Config();
                    // Credentials are fetched and the S3 client is built before the settings reply
                    // is checked, so this request is made even when no record follows.
                    S3Credentials creden = LoadS3Details();
                    config.ServiceURL = creden.serviceURL;
                    AmazonS3Client client = new AmazonS3Client(creden.accessKey, creden.secretKey, config);
                    // Only a reply containing "UserID" is deserialized; any other reply leaves the
                    // freshly built SettingsForDB, and the SettingID check below decides on it.
                    if (jsonResp.Contains("UserID"))
                    {
                        JavaScriptSerializer ser = new JavaScriptSerializer();
                        settingsobject = ser.Deserialize<SettingsForDB>(jsonResp);
                    }
                    // The null test covers the deserializer producing null; a record needs a
                    // SettingID above 0 to be loaded.
                    if (settingsobject != null && settingsobject.SettingID > 0)
                    {
                        TransferUtility transferUtility = new TransferUtility(client);
                        GetObjectRequest request = new GetObjectRequest();
                        request.BucketName = creden.bucketName;
                        // The S3 object key is the record's XmlFileName, read from the bucket
                        // named in the credentials.
                        request.Key = settingsobject.XmlFileName;
                        GetObjectResponse response1 = client.GetObject(request);
                        if (response1 != null)
                        {
                            // The response stream is copied into memory because LockDataFromStream
                            // takes a byte array.
                            MemoryStream stream1 = new MemoryStream();
                            response1.ResponseStream.CopyTo(stream1);
                            byte[] bytes = stream1.ToArray();
                            // If the XML cannot be parsed, LockDataFromStream returns null and
                            // lockData becomes null.
                            CommonSettings.m_settGUI.lockData = this.LockDataFromStream(bytes);
                        }

                        // The record's metadata is copied into m_settGUI even when no object
                        // response came back.
                        CommonSettings.m_settGUI.UserID = settingsobject.UserID;
                        CommonSettings.m_settGUI.SettingID = settingsobject.SettingID;
                        CommonSettings.m_settGUI.FriendlyName = settingsobject.FriendlyName;
                        CommonSettings.m_settGUI.Description = settingsobject.Description;
                        CommonSettings.m_settGUI.XmlFileName = settingsobject.XmlFileName;
                    }
                }
            }
            catch (Exception er)
            {
                ErrorAnalytics.ErrorLogAnalytics(er, "LoadBeldaZoDataInApplicationViewModel");
            }
        }

        /// <summary>
        /// Parses XML bytes into a BeldaZoData; LoadFromXMLData takes its argument by ref, so the
        /// local parameter is passed. On any parse error it logs and returns null.
        /// </summary>
        private BeldaZoData LockDataFromStream(byte[] lockdataStream)
        {
            try
            {
                return BeldaZoData.LoadFromXMLData(ref lockdataStream);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LockDataFromStreamInApplicationViewModel");
                return null;
            }
        }
        #endregion

        #region OnEditAllSetting
        /// <summary>
        /// Selects the clicked category for site editing: stores its ID, resets the site form to
        /// add mode, loads its sites, and shows the site grid. A non-SiteData argument makes the
        /// cast throw, and the error is logged.
        /// </summary>
        private void OnEditAllSetting(object obj)
        {
            try
            {
                int ID = ((SiteData)obj).ID;
                m_categoryid = ID;
                EditKeyCaption = "Add";
                SiteName = string.Empty;
                SiteEnableChecked = false;
                // The sites are loaded before the grid is shown, so the grid appears already
                // holding the selected category's rows.
                LoadSiteKeyList(ID);
                VisibleKeyGrid = Visibility.Visible;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditAllSettingInApplicationViewModel");
            }
        }
        #endregion

        #region OnDeletekeySettings
        /// <summary>
        /// Removes the clicked site from categories whose ID equals m_categoryid, matching on
        /// SiteID, and then reloads SiteKeyList.
        /// </summary>
        private void OnDeletekeySettings(object obj)
        {
            try
            {
                SiteData data = (SiteData)obj;
                // Also stored in m_siteid, so a later update in OnSiteAdd would look for this same
                // ID.
                m_siteid = data.ID;
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == m_categoryid)
                    {
                        Category item = CommonSettings.m_settGUI.lockData.Programs[i];
                        for (int j = 0; j < item.Sites.Count; j++)
                        {
                            if (item.Sites[j].SiteID == m_siteid)
                            {
                                CommonSettings.m_settGUI.lockData.Programs[i].Sites.RemoveAt(j);
                            }
                        }
                    }
                }
                LoadSiteKeyList(m_categoryid);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditAllSettingInApplicationViewModel");
            }
        }
        #endregion

        #region OnEditkeySettings
        /// <summary>
        /// Copies the clicked site row into the site form and switches EditKeyCaption to "Update",
        /// so the next OnSiteAdd changes the site in m_siteid within the current m_categoryid.
        /// </summary>
        private void OnEditkeySettings(object obj)
        {
            try
            {
                SiteData data = (SiteData)obj;
                m_siteid = data.ID;
                SiteName = data.Name;
                // IsChecked holds the "Yes" or "No" text built by LoadSiteKeyList; any other text
                // counts as unchecked.
                if (data.IsChecked == "Yes")
                {
                    SiteEnableChecked = true;
                }
                else
                {
                    SiteEnableChecked = false;
                }
                EditKeyCaption = "Update";
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditkeySettingsInApplicationViewModel");
            }
        }
        #endregion
        #region OnDeleteSettings
        /// <summary>
        /// Deletes the clicked category and all its sites from lockData, unless its name is a
        /// default category, in which case a message is shown and nothing changes.
        /// </summary>
        private void OnDeleteSettings(object obj)
        {
            try
            {
                SiteData data = (SiteData)obj;
                int ID = data.ID;
                // The protection is by name, through DefaultCategories, not by ID.
                if (DefaultCategories.CheckDefaultCategory(data.Name))
                {
                    BeldaZo.Views.Admin.MessageWindow transport = new BeldaZo.Views.Admin.MessageWindow(Resources.Cannot_delete_default_category);
                    transport.ShowDialog();
                    return;
                }
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == ID)
                    {
                        CommonSettings.m_settGUI.lockData.Programs.RemoveAt(i);
                    }
                }
                // Only the category rows are rebuilt; SiteKeyList and m_categoryid are left as
                // they were.
                LoadApplicationList();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditkeySettingsInApplicationViewModel");
            }
        }
        #endregion

        #region OnEditSettings
        /// <summary>
        /// Puts the clicked category into the category form in update mode, then empties and hides
        /// the site grid so that editing sites needs OnEditAllSetting again.
        /// </summary>
        private void OnEditSettings(object obj)
        {
            try
            {
                SiteData data = (SiteData)obj;
                if (DefaultCategories.CheckDefaultCategory(data.Name))
                {
                    // The field is written directly, bypassing the setter, so this call is what
                    // updates the binding. Any other category sets it back to false.
                    _isEditable = true;
                    OnPropertyChanged("IsEditable");
                }
                else
                {
                    IsEditable = false;
                }
                // From here on, site add, update and delete work on this category too, not only
                // the category form.
                m_categoryid = data.ID;
                CategoryName = data.Name;
                if (data.IsChecked == "Yes")
                {
                    EnableChecked = true;
                }
                else
                {
                    EnableChecked = false;
                }
                EditCaption = "Update";
                // A new empty collection clears any site rows shown from a category selected
                // earlier.
                SiteKeyList = new ObservableCollection<SiteData>();
                VisibleKeyGrid = Visibility.Hidden;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditSettingsInApplicationViewModel");
            }
        }
        #endregion

        #region OnCategoryAdd
        /// <summary>
        /// Adds or updates a category from the form fields, depending on EditCaption, and then
        /// resets the form.
        /// </summary>
        private void OnCategoryAdd(object obj)
        {
            try
            {
                if (EditCaption == "Add")
                {
                    string name = CategoryName;
                    // An empty or null name is refused with a message, and no category is created.
                    if (string.IsNullOrEmpty(name))
                    {
                        BeldaZo.Views.Admin.MessageWindow transport = new BeldaZo.Views.Admin.MessageWindow(Resources.Please_enter_name_of_category);
                        transport.ShowDialog();
                        return;
                    }
                    bool enable = EnableChecked;
                    //First check if it is in list
                    foreach (SiteData data in ApplicationList)
                    {
                        // Plain string equality is case-sensitive, so with "News" already in the
                        // list, "news" is still accepted.
                        if (data.Name == name)
                        {
                            //cannot add same name
                            Views.Admin.MessageWindow win = new BeldaZo.Views.Admin.MessageWindow(Resources.Category_already_exist);
                            win.ShowDialog();
                            return;
                        }
                    }
                    // Takes its ID from GetNextID over the current list and its name from a single
                    // description item at Description[0], which the list loaders read.
                    Category category = new Category();
                    List<Category> list = CommonSettings.m_settGUI.lockData.Programs;
                    category.CategoryID = CommonSettings.m_settGUI.lockData.GetNextID(list);
                    category.Description.Add(new Descriptionitem(1, name));
                    category.Checked = enable;
                    list.Add(category);
                    // The list is sorted again after the insert, so the position of the new row in
                    // ApplicationList follows CompareCategories rather than the order of adding.
                    list.Sort(CommonSettings.CompareCategories);
                    LoadApplicationList();
                    // The form is cleared only after a successful add, so a refused name stays in
                    // the box.
                    CategoryName = string.Empty;
                    EnableChecked = false;
                }
                else
                {
                    // Update branch: changes the first category whose ID equals m_categoryid; the
                    // loop ends at the first match.
                    string name = CategoryName;
                    bool enable = EnableChecked;

                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == m_categoryid)
                        {
                            // Only the first description item is renamed, and it is the one the
                            // list loaders display.
                            CommonSettings.m_settGUI.lockData.Programs[i].Description[0].ItemText = name;
                            CommonSettings.m_settGUI.lockData.Programs[i].Checked = enable;
                            if (enable)
                            {
                                // The chosen flag is stored so EnableCatAllKeyword can cascade it
                                // after the loop.
                                m_bCatEnable = true;
                            }
                            else
                            {
                                m_bCatEnable = false;
                            }
                            break;
                        }
                    }
                    // For Category Enable keywords settings
                    LoadApplicationList();
                    // Overwrites Checked on every site of the edited category with the category's
                    // new Checked value, so per-site choices there are lost on each category
                    // update.
                    EnableCatAllKeyword(m_categoryid);
                    if (m_categoryid > 0)
                    {
                        LoadSiteKeyList(m_categoryid);
                    }
                    CategoryName = string.Empty;
                    EnableChecked = false;
                    // Returns the form to add mode; m_categoryid keeps the edited category's ID.
                    EditCaption = "Add";
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnCategoryAddInApplicationViewModel");
            }
        }
        #endregion

        #region OnSiteAdd
        /// <summary>
        /// Adds or updates a site in the selected category from the site form, depending on
        /// EditKeyCaption, then reloads SiteKeyList and resets the form.
        /// </summary>
        private void OnSiteAdd(object obj)
        {
            try
            {
                if (EditKeyCaption == "Add")
                {
                    string name = SiteName;
                    // An empty or null name is refused with a message, and nothing is added.
                    if (string.IsNullOrEmpty(name))
                    {
                        BeldaZo.Views.Admin.MessageWindow transport = new BeldaZo.Views.Admin.MessageWindow(Resources.Please_enter_name_of_keyword);
                        transport.ShowDialog();
                        return;
                    }
                    bool enable = SiteEnableChecked;
                    //First check if it is in list
                    foreach (SiteData data in SiteKeyList)
                    {
                        // Names are compared only with SiteKeyList, the sites of the loaded
                        // category, so the same name is accepted in another category; the
                        // comparison is case-sensitive.
                        if (data.Name == name)
                        {
                            //cannot add same name
                            Views.Admin.MessageWindow win = new BeldaZo.Views.Admin.MessageWindow(Resources.keyword_already_exist);
                            win.ShowDialog();
                            return;
                        }
                    }
                    Category category = new Category();
                    // The new site is added to the Sites list of the category that
                    // FindApplicationCategory returns for m_categoryid.
                    category = CommonSettings.FindApplicationCategory(m_categoryid);
                    Site site = new Site();
                    // The next ID is computed within this category, so site IDs are only unique
                    // per category.
                    site.SiteID = category.GetNextSiteID();
                    site.Description.Add(new Descriptionitem(1, name));
                    site.Checked = SiteEnableChecked;
                    category.Sites.Add(site);
                    LoadSiteKeyList(m_categoryid);
                    SiteName = string.Empty;
                    SiteEnableChecked = false;
                }
                else
                {
                    // Update branch: in each category with ID m_categoryid, renames the site whose
                    // SiteID equals m_siteid and sets its Checked flag.
                    string name = SiteName;
                    bool enable = SiteEnableChecked;
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == m_categoryid)
                        {
                            Category cat = CommonSettings.m_settGUI.lockData.Programs[i];
                            for (int j = 0; j < cat.Sites.Count; j++)
                            {
                                if (cat.Sites[j].SiteID == this.m_siteid)
                                {
                                    CommonSettings.m_settGUI.lockData.Programs[i].Sites[j].Description[0].ItemText = name;
                                    CommonSettings.m_settGUI.lockData.Programs[i].Sites[j].Checked = enable;
                                    // This break leaves only the inner site loop; the outer loop
                                    // goes on to check the remaining categories.
                                    break;
                                }
                            }
                        }
                    }
                    LoadSiteKeyList(m_categoryid);
                    SiteName = string.Empty;
                    SiteEnableChecked = false;
                    EditKeyCaption = "Add";
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnSiteAddInApplicationViewModel");
            }
        }
        #endregion
        #region Loaddata
        /// <summary>
        /// Replaces SiteKeyList with one row per site of each category whose ID equals Id; an ID of
        /// 0 or one that matches nothing gives an empty list.
        /// </summary>
        public void LoadSiteKeyList(int Id)
        {
            try
            {
                // A fresh collection is assigned before the search so old rows vanish even when
                // nothing matches; if an error comes later, the rows added so far stay bound.
                SiteKeyList = new ObservableCollection<SiteData>();
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == Id)
                    {
                        foreach (Site site in CommonSettings.m_settGUI.lockData.Programs[i].Sites)
                        {
                            string strcheck = string.Empty;
                            // Checked becomes "Yes" or "No", which OnEditkeySettings compares
                            // against "Yes" when turning the row back into a flag.
                            if (site.Checked)
                            {
                                strcheck = "Yes";
                            }
                            else
                            {
                                strcheck = "No";
                            }
                            // Each row shows only the first description item of the site.
                            SiteData siteData = new SiteData(site.SiteID, site.Description[0].ItemText, strcheck);
                            SiteKeyList.Add(siteData);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadSiteKeyListInApplicationViewModel");
            }
        }
        /// <summary>
        /// Rebuilds ApplicationList with one row per category in lockData order, using the category
        /// ID, the first description text and "Yes" or "No" from Checked.
        /// </summary>
        private void LoadApplicationList()
        {
            try
            {
                List<Category> lst = new List<Category>();
                // Assigned before the loop, so if lockData or its list cannot be read, the binding
                // is left with an empty list.
                ApplicationList = new ObservableCollection<SiteData>();
                foreach (Category category in CommonSettings.m_settGUI.lockData.Programs)
                {
                    string strcheck = string.Empty;
                    if (category.Checked)
                    {
                        strcheck = "Yes";
                    }
                    else
                    {
                        strcheck = "No";
                    }
                    SiteData data = new SiteData(category.CategoryID, category.Description[0].ItemText, strcheck);
                    ApplicationList.Add(data);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadApplicationListInApplicationViewModel");
            }
        }
        #endregion

        #region Implementation of INotifyPropertyChanged

        #region PublicEvents
        /// <summary>
        /// Raised through OnPropertyChanged for each bound property change; the view's bindings
        /// subscribe to it.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion
        #region OnPropertyChanged
        /// <summary>
        /// Raises PropertyChanged only when a handler is attached; before the view binds there are
        /// none, and the call does nothing.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Stores value and raises PropertyChanged only when it differs from storage by Equals,
        /// returning whether it changed; CallerMemberName fills in the name, so a call from a
        /// setter named CategoryName reports "CategoryName".
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            if (Equals(storage, value))
                return false;

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
        #endregion

        #endregion
    }
}
