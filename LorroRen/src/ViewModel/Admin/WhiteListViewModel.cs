/*
 * Backs an admin screen for a whitelist of categories and their sites. The data lives in the
 * shared tree CommonSettings.m_settGUI.lockData.WhiteList, and the class shows it as
 * ObservableCollections of SiteData rows for binding. Commands change the tree in place and then
 * rebuild the flat lists through LoadWhiteList or LoadSiteKeyList. State is shared between
 * commands: OnEditAllSetting or OnEditSettings sets the selected category id, and the caption
 * strings "Add" and "Update" decide whether a submit creates an entry or changes the selected one.
 * LoadBeldaZoData separately downloads a saved settings file through a web service and S3 and
 * replaces lockData.
 */
using System;
using GalaSoft.MvvmLight.Command;
using System.Collections.ObjectModel;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using BeldaZo.Common;
using System.IO;
using Amazon.S3;
using System.Web.Script.Serialization;
using Amazon.S3.Model;
using BeldaZo.Model;

namespace BeldaZo.ViewModel.Admin
{
   /// <summary>
   /// Each property setter stores the value and raises PropertyChanged with a hand-written name
   /// string, so renaming a property means updating that string too. Each method catches its own
   /// exceptions and sends them to ErrorLogAnalytics with a label naming the method.
   /// </summary>
   public class WhiteListViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Flat list of categories. LoadWhiteList replaces it with a new collection each time, so
        /// bindings pick up changes through the setter's notification rather than through item
        /// changes.
        /// </summary>
        ObservableCollection<SiteData> _lstWhitelist;
        public ObservableCollection<SiteData> WhiteList
        {
            get
            {
                return _lstWhitelist;
            }
            set
            {
                _lstWhitelist = value;
                OnPropertyChanged("WhiteList");
            }
        }

        /// <summary>
        /// Doubles as the category form's mode flag. OnCategoryAdd adds a new category when the
        /// value is "Add" and otherwise updates the category with id m_categoryid; OnEditSettings
        /// switches it to "Update".
        /// </summary>
        string _EditCaption;
        public string EditCaption
        {
            get
            {
                return _EditCaption;
            }
            set
            {
                _EditCaption = value;
                OnPropertyChanged("EditCaption");
            }
        }

        /// <summary>
        /// Enabled checkbox of the category form, read by OnCategoryAdd and reset to false after
        /// each submit.
        /// </summary>
        bool _EnableChecked;
        public bool EnableChecked
        {
            get
            {
                return _EnableChecked;
            }
            set
            {
                _EnableChecked = value;
                OnPropertyChanged("EnableChecked");
            }
        }

        /// <summary>
        /// Public backing field; writing it directly bypasses the property and raises no change
        /// notification.
        /// </summary>
        public string _CategoryName;

        public string CategoryName
        {
            get
            {
                return _CategoryName;
            }
            set
            {
                _CategoryName = value;
                OnPropertyChanged("CategoryName");
            }
        }

        /// <summary>
        /// Site name typed into the site form, read and then cleared by OnSiteAdd.
        /// </summary>
        string _SiteName;

        public string SiteName
        {
            get
            {
                return _SiteName;
            }
            set
            {
                _SiteName = value;
                OnPropertyChanged("SiteName");
            }
        }

        /// <summary>
        /// Hidden at construction and by OnEditSettings; made Visible by OnEditAllSetting once a
        /// category's sites are loaded.
        /// </summary>
        Visibility _VisibleKeyGrid;
        public Visibility VisibleKeyGrid
        {
            get
            {
                return _VisibleKeyGrid;
            }
            set
            {
                _VisibleKeyGrid = value;
                OnPropertyChanged("VisibleKeyGrid");
            }
        }
        /// <summary>
        /// Sites of the category m_categoryid. OnSiteAdd checks for duplicate names against this
        /// collection, so it has to be loaded for the current category before adding.
        /// </summary>
        ObservableCollection<SiteData> _SiteKeyList;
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
        /// Mode flag for OnSiteAdd: "Add" creates a site, and any other value (OnEditkeySettings
        /// sets "Update") rewrites the site m_siteid.
        /// </summary>
        string _EditKeyCaption;
        public string EditKeyCaption
        {
            get
            {
                return _EditKeyCaption;
            }
            set
            {
                _EditKeyCaption = value;
                OnPropertyChanged("EditKeyCaption");
            }
        }

        /// <summary>
        /// Enabled checkbox of the site form, copied into Site.Checked by OnSiteAdd.
        /// </summary>
        bool _SiteEnableChecked;
        public bool SiteEnableChecked
        {
            get
            {
                return _SiteEnableChecked;
            }
            set
            {
                _SiteEnableChecked = value;
                OnPropertyChanged("SiteEnableChecked");
            }
        }

        /// <summary>
        /// Target state for OnEnableAllSites: true checks every site of the open category, false
        /// unchecks them.
        /// </summary>
        bool _KeywordEnabled;
        public bool KeywordEnabled
        {
            get
            {
                return _KeywordEnabled;
            }
            set
            {
                _KeywordEnabled = value;
                OnPropertyChanged("KeywordEnabled");
            }
        }

        /// <summary>
        /// All commands are created in the constructor. The edit and delete handlers cast their
        /// parameter to SiteData, so the view must bind a row as the CommandParameter.
        /// </summary>
        public RelayCommand<object> EnableAllSites { get; set; }
        public RelayCommand<object> CategoryAdd { get; set; }
        public RelayCommand<object> EditSettings { get; set; }
        public RelayCommand<object> DeleteSettings { get; set; }
        public RelayCommand<object> EditAll { get; set; }
        public RelayCommand<object> EditKeySettings { get; set; }
        public RelayCommand<object> DeleteKeySettings { get; set; }
        public RelayCommand<object> SiteAdd { get; set; }
        public RelayCommand<object> BlockAll { get; set; }

        /// <summary>
        /// Target state for OnEnableAll, which also checks it inside EnableAllKeyword and
        /// DisableAllKeyword.
        /// </summary>
        bool _CatEnabled;
        public bool CatEnabled
        {
            get
            {
                return _CatEnabled;
            }
            set
            {
                _CatEnabled = value;
                OnPropertyChanged("CatEnabled");
            }
        }
        public RelayCommand<object> EnableAll { get; set; }
        /// <summary>
        /// Copied into lockData.IsBlockAllOthers when BlockAll runs.
        /// </summary>
        bool _BlockEnabled;
        public bool BlockEnabled
        {
            get
            {
                return _BlockEnabled;
            }
            set
            {
                _BlockEnabled = value;
                OnPropertyChanged("BlockEnabled");
            }
        }

        /// <summary>
        /// Fills WhiteList from the current lockData, sets both forms to "Add" mode, hides the site
        /// grid and wires every command.
        /// </summary>
        public WhiteListViewModel()
        {
            try
            {
                // LoadWhiteList catches its own exceptions, so if lockData is missing it leaves an
                // empty list and the commands below are still created.
                LoadWhiteList();
                EditKeyCaption = "Add";
                EditCaption = "Add";
                VisibleKeyGrid = Visibility.Hidden;
                CategoryAdd = new RelayCommand<object>(OnCategoryAdd);
                EditSettings = new RelayCommand<object>(OnEditSettings);
                DeleteSettings = new RelayCommand<object>(OnDeleteSettings);
                EditAll = new RelayCommand<object>(OnEditAllSetting);
                EditKeySettings = new RelayCommand<object>(OnEditkeySettings);
                SiteAdd = new RelayCommand<object>(OnSiteAdd);
                DeleteKeySettings = new RelayCommand<object>(OnDeletekeySettings);
                EnableAll = new RelayCommand<object>(OnEnableAll);
                BlockAll = new RelayCommand<object>(OnBlockAll);
                EnableAllSites = new RelayCommand<object>(OnEnableAllSites);
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "WhiteListViewModel");
            }
            
        }

        /// <summary>
        /// Sets Checked on every site of the category m_categoryid to KeywordEnabled and then
        /// reloads SiteKeyList. Nothing happens while m_categoryid is zero or negative, which is
        /// its value before any category is opened.
        /// </summary>
        private void OnEnableAllSites(object obj)
        {
            try
            {
                if (m_categoryid > 0)
                {
                    if (KeywordEnabled)
                    {
                        // The id is compared to every category, so duplicate ids would all be
                        // changed. Example: m_categoryid 3 with KeywordEnabled false leaves every
                        // site under category 3 with Checked false.
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                        {
                            if (CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == m_categoryid)
                            {
                                int nSites = CommonSettings.m_settGUI.lockData.WhiteList[i].Sites.Count;
                                for (int j = 0; j < nSites; j++)
                                {
                                    CommonSettings.m_settGUI.lockData.WhiteList[i].Sites[j].Checked = true;
                                }
                            }
                        }
                    }
                    else
                    {
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                        {
                            if (CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == m_categoryid)
                            {
                                int nSites = CommonSettings.m_settGUI.lockData.WhiteList[i].Sites.Count;
                                for (int j = 0; j < nSites; j++)
                                {
                                    CommonSettings.m_settGUI.lockData.WhiteList[i].Sites[j].Checked = false;
                                }
                            }
                        }
                    }
                    // Rebuilds the rows so their "Yes"/"No" text matches the new flags.
                    LoadSiteKeyList(m_categoryid);
                }

            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnEnableAllSitesInWhiteListViewModel");
            }
        }

        /// <summary>
        /// Stores BlockEnabled in the shared lockData.IsBlockAllOthers. No list shows this flag, so
        /// nothing is reloaded.
        /// </summary>
        private void OnBlockAll(object obj)
        {
            try
            {
                if (BlockEnabled)
                {
                    CommonSettings.m_settGUI.lockData.IsBlockAllOthers = true;
                }
                else
                {
                    CommonSettings.m_settGUI.lockData.IsBlockAllOthers = false;
                }
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnBlockAllInWhiteListViewModel");
            }
        }

        /// <summary>
        /// Sets Checked on every category to CatEnabled and applies the same value to every site of
        /// every category. The site grid is then refreshed if a category is open.
        /// </summary>
        private void OnEnableAll(object obj)
        {
            try
            {
                // Category count read once; the loops below only change flags and do not add or
                // remove categories.
                int nCat = CommonSettings.m_settGUI.lockData.WhiteList.Count;
                if (CatEnabled)
                {
                    for (int i = 0; i < nCat; i++)
                    {
                        CommonSettings.m_settGUI.lockData.WhiteList[i].Checked = true;
                    }
                    // WhiteList only shows category flags, so reloading before or after the site
                    // cascade gives the same rows in either branch.
                    LoadWhiteList();
                    EnableAllKeyword();
                    if (m_categoryid > 0)
                    {
                        LoadSiteKeyList(m_categoryid);
                    }
                }
                else
                {
                    for (int i = 0; i < nCat; i++)
                    {
                        CommonSettings.m_settGUI.lockData.WhiteList[i].Checked = false;
                    }
                    DisableAllKeyword();
                    LoadWhiteList();
                    if (m_categoryid > 0)
                    {
                        LoadSiteKeyList(m_categoryid);
                    }
                }
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnEnableAllInWhiteListViewModel");
            }
        }

        /// <summary>
        /// Checks every site in every category, but only while CatEnabled is true; otherwise it
        /// does nothing. OnEnableAll calls it from the branch where that already holds.
        /// </summary>
        private void EnableAllKeyword()
        {
            try
            {
                if (CatEnabled)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                    {
                        int nSites = CommonSettings.m_settGUI.lockData.WhiteList[i].Sites.Count;
                        for (int j = 0; j < nSites; j++)
                        {
                            CommonSettings.m_settGUI.lockData.WhiteList[i].Sites[j].Checked = true;
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "EnableAllKeywordInWhiteListViewModel");
            }
        }
        /// <summary>
        /// Mirror of EnableAllKeyword: unchecks every site in every category only while CatEnabled
        /// is false.
        /// </summary>
        private void DisableAllKeyword()
        {
            try
            {
                if (!CatEnabled)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                    {
                        int nSites = CommonSettings.m_settGUI.lockData.WhiteList[i].Sites.Count;
                        for (int j = 0; j < nSites; j++)
                        {
                            CommonSettings.m_settGUI.lockData.WhiteList[i].Sites[j].Checked = false;
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "DisableAllKeywordInWhiteListViewModel");
            }
        }

        /// <summary>
        /// Sets Checked on every site of the category with this id to m_bCatEnable. OnCategoryAdd
        /// sets that field from the category's new enabled state just before calling. If no
        /// category has the id, no site changes.
        /// </summary>
        private void EnableCatAllKeyword(int id)
        {
            try
            {
                if (m_bCatEnable)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == id)
                        {
                            int nSites = CommonSettings.m_settGUI.lockData.WhiteList[i].Sites.Count;
                            for (int j = 0; j < nSites; j++)
                            {
                                CommonSettings.m_settGUI.lockData.WhiteList[i].Sites[j].Checked = true;
                            }
                        }
                    }
                }
                else
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == id)
                        {
                            int nSites = CommonSettings.m_settGUI.lockData.WhiteList[i].Sites.Count;
                            for (int j = 0; j < nSites; j++)
                            {
                                CommonSettings.m_settGUI.lockData.WhiteList[i].Sites[j].Checked = false;
                            }
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "EnableCatAllKeywordInWhiteListViewModel");
            }
        }

        /// <summary>
        /// Asks the settings service for S3 connection details and returns them as S3Credentials.
        /// If the body lacks "serviceURL", or the request throws, it returns the freshly
        /// constructed object without deserializing anything.
        /// </summary>
        LorroRen.Model.S3Credentials LoadS3Details()
        {
            LorroRen.Model.S3Credentials s3Cred = new LorroRen.Model.S3Credentials();
            try
            {
                string URI = CommonSettings.SettingsBaseURI;
                string URI_PATH = "GetAmazonCredentials";
                string AppName = CommonSettings.ApplicationName;
                string APIKey = CommonSettings.ApiKey;
                // Synchronous request that blocks the calling thread until the whole body is read.
                // The API key and application name go in the query string.
                string responseFromServer = new StreamReader(System.Net.WebRequest.Create(URI + URI_PATH + "?Apikey=" + APIKey + "&Appname=" + AppName).GetResponse().GetResponseStream()).ReadToEnd();
                // Deserializes only bodies that contain the serviceURL field name, as a cheap
                // check that the response is a credentials object and not an error text.
                if (responseFromServer.Contains("serviceURL"))
                {
                    JavaScriptSerializer js = new JavaScriptSerializer();
                    s3Cred = js.Deserialize<LorroRen.Model.S3Credentials>(responseFromServer);
                }
                return s3Cred;
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadS3DetailsInWhiteListViewModel");
                return s3Cred;
            }
        }
      
        /// <summary>
        /// Replaces the shared lockData with a saved settings file. It returns at once unless
        /// userInfo.userID and settingsId are both positive. Then it fetches the settings record,
        /// gets S3 credentials, downloads the record's XmlFileName from the bucket, parses it into
        /// lockData and copies the record's metadata. It does not rebuild WhiteList or SiteKeyList.
        /// </summary>
        public void LoadBeldaZoData()
        {
            try
            {
                int nUserID = CommonSettings.userInfo.userID;
                if (nUserID <= 0)
                    return;
                int nSettingsID = CommonSettings.settingsId;
                if (nSettingsID > 0)
                {
                    string URI = CommonSettings.SettingsBaseURI;
                    string URI_PATH = "GetSettingsObject";
                    string AppName = CommonSettings.ApplicationName;
                    string APIKey = CommonSettings.ApiKey;
                    // The settings record is requested by application name, API key, user id and
                    // settings id.
                    string responseFromServer = new StreamReader(System.Net.WebRequest.Create(URI + URI_PATH + "?appname=" + AppName + "&apikey=" + APIKey + "&userid=" + nUserID + "&settingid=" + nSettingsID).GetResponse().GetResponseStream()).ReadToEnd();

                    // If the response lacks "UserID", setForDB stays the freshly constructed
                    // instance and the SettingID check below decides whether to go on.
                    LorroRen.Model.SettingsForDB setForDB = new LorroRen.Model.SettingsForDB();
                    AmazonS3Config s3Conf = new AmazonS3Config();
                    // The S3 client is built from the service URL and key pair returned by
                    // LoadS3Details before the settings response is examined.
                    var s3Cred = LoadS3Details();
                    s3Conf.ServiceURL = s3Cred.serviceURL;
                    var s3Client = new AmazonS3Client(s3Cred.accessKey, s3Cred.secretKey, s3Conf);
                    if (responseFromServer.Contains("UserID"))
                    {
                        JavaScriptSerializer js = new JavaScriptSerializer();
                        setForDB = js.Deserialize<LorroRen.Model.SettingsForDB>(responseFromServer);
                    }
                    if (setForDB != null & setForDB.SettingID > 0)
                    {
                        var fileTransferUtility = new Amazon.S3.Transfer.TransferUtility(s3Client);
                        GetObjectRequest getObjRequest = new GetObjectRequest();
                        getObjRequest.BucketName = s3Cred.bucketName;
                        getObjRequest.Key = setForDB.XmlFileName;
                        // Fetches the object whose key is the record's XmlFileName from the bucket
                        // named in the credentials.
                        GetObjectResponse getObjResponse = s3Client.GetObject(getObjRequest);
                        if (getObjResponse != null)
                        {
                            // Copies the whole object into memory because the parser takes a byte
                            // array, not a stream.
                            var lockdataStream = new MemoryStream();
                            getObjResponse.ResponseStream.CopyTo(lockdataStream);
                            var bytes = lockdataStream.ToArray();
                            CommonSettings.m_settGUI.lockData = LockDataFromStream(bytes);
                        }
                        // The metadata is copied whenever the record has a positive SettingID,
                        // even if the object response was null and lockData was left unchanged.
                        CommonSettings.m_settGUI.UserID = setForDB.UserID;
                        CommonSettings.m_settGUI.SettingID = setForDB.SettingID;
                        CommonSettings.m_settGUI.FriendlyName = setForDB.FriendlyName;
                        CommonSettings.m_settGUI.Description = setForDB.Description;
                        CommonSettings.m_settGUI.XmlFileName = setForDB.XmlFileName;
                    }
                }
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadBeldaZoDataInWhiteListViewModel");
            }
        }

        /// <summary>
        /// Parses downloaded XML bytes into the lock data tree. If parsing throws, it logs the
        /// error and returns null, and LoadBeldaZoData then stores that result in lockData.
        /// </summary>
        BeldaZoTree.BeldaZoData LockDataFromStream(byte[] lockdataStream)
        {
            try
            {
                // The array is passed by ref, as the signature of LoadFromXMLData requires.
                return BeldaZoTree.BeldaZoData.LoadFromXMLData(ref lockdataStream);
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LockDataFromStreamInWhiteListViewModel");
                return null;
            }
        }

        /// <summary>
        /// Submits the site form. In "Add" mode it adds a new site to the category m_categoryid. In
        /// any other mode it renames and re-flags the site m_siteid. Either way it reloads the site
        /// grid and clears the form.
        /// </summary>
        private void OnSiteAdd(object obj)
        {
            try
            {
                if (EditKeyCaption == "Add")
                {
                    string strName = SiteName;
                    // An empty name shows a message window and returns, leaving the form and the
                    // tree unchanged.
                    if (string.IsNullOrEmpty(strName))
                    {                     
                        BeldaZo.Views.Admin.MessageWindow keywordExist = new Views.Admin.MessageWindow(LorroRen.Resources.Please_enter_name_of_category);
                        keywordExist.ShowDialog();
                        return;
                    }
                    bool bChecked = SiteEnableChecked;
                    // Exact, case-sensitive comparison with the names shown in SiteKeyList, so
                    // "News" is rejected when "News" exists but "news" is accepted.
                    foreach (SiteData sd in SiteKeyList)
                    {
                        if (sd.Name == strName)
                        {                           
                            Views.Admin.MessageWindow siteExist = new Views.Admin.MessageWindow(LorroRen.Resources.Category_already_exist);
                            siteExist.ShowDialog();
                            return;
                        }
                    }
                  
                    {
                        BeldaZoTree.Category cat = new BeldaZoTree.Category();
                        // The new Category is discarded at once; the site is added to the category
                        // object returned by the lookup for m_categoryid.
                        cat = CommonSettings.FindWhitelistCategory(m_categoryid);
                        BeldaZoTree.Site site = new BeldaZoTree.Site();
                        // The category itself hands out the next site id. The name is stored as
                        // the site's first description item, the one LoadSiteKeyList reads back.
                        site.SiteID = cat.GetNextSiteID();
                        site.Description.Add(new BeldaZoTree.Descriptionitem(1, strName));
                        site.Checked = bChecked;
                        cat.Sites.Add(site);
                        LoadSiteKeyList(m_categoryid);
                        SiteName = string.Empty;
                        SiteEnableChecked = false;
                    }
                   
                }
                else
                {
                    // Update mode looks up the category by m_categoryid and then the site by
                    // m_siteid, both set by earlier commands. The break only leaves the site loop.
                    string strName = SiteName;
                    bool bChecked = SiteEnableChecked;
                    
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == m_categoryid)
                        {
                            BeldaZoTree.Category Cat = CommonSettings.m_settGUI.lockData.WhiteList[i];
                            for (int j = 0; j < Cat.Sites.Count; j++)
                            {
                                if (Cat.Sites[j].SiteID == m_siteid)
                                {
                                    // The first description item holds the displayed name,
                                    // matching LoadSiteKeyList.
                                    CommonSettings.m_settGUI.lockData.WhiteList[i].Sites[j].Description[0].ItemText = strName;
                                    CommonSettings.m_settGUI.lockData.WhiteList[i].Sites[j].Checked = bChecked;
                                    break;
                                }
                            }
                        }
                    }                 
                    LoadSiteKeyList(m_categoryid);
                    SiteName = string.Empty;
                    SiteEnableChecked = false;
                    // Returns the form to "Add" mode so the next submit creates a site.
                    EditKeyCaption = "Add";
                }
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnSiteAddInWhiteListViewModel");
            }
            
        }

        /// <summary>
        /// Deletes a site row of the open category. The row's id is stored in m_siteid and matched
        /// against SiteID in the category m_categoryid. A parameter that is not a SiteData throws
        /// InvalidCastException, which is caught and logged.
        /// </summary>
        private void OnDeletekeySettings(object obj)
        {
            try
            {
                SiteData siteKey = (SiteData)obj;
                m_siteid = siteKey.ID;
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == m_categoryid)
                    {
                        BeldaZoTree.Category Cat = CommonSettings.m_settGUI.lockData.WhiteList[i];
                        for (int j = 0; j < Cat.Sites.Count; j++)
                        {
                            if (Cat.Sites[j].SiteID == m_siteid)
                            {
                                CommonSettings.m_settGUI.lockData.WhiteList[i].Sites.RemoveAt(j);
                            }
                        }
                    }
                }
                // Reloads the grid so the removed site disappears from SiteKeyList.
                LoadSiteKeyList(m_categoryid);
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnDeletekeySettingsInWhiteListViewModel");
            }
            
        }

        /// <summary>
        /// Copies a site row into the form and switches it to "Update" mode, so the next SiteAdd
        /// rewrites that site instead of adding one.
        /// </summary>
        private void OnEditkeySettings(object obj)
        {
            try
            {
                SiteData site = (SiteData)obj;
                m_siteid = site.ID;
                SiteName = site.Name;
                // Only the exact text "Yes", which LoadSiteKeyList writes for checked sites,
                // counts as enabled.
                if (site.IsChecked == "Yes")
                {
                    SiteEnableChecked = true;
                }
                else
                {
                    SiteEnableChecked = false;
                }
                EditKeyCaption = "Update";
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditkeySettingsInWhiteListViewModel");
            }
            
        }

        /// <summary>
        /// Opens the site grid for a category row. It records the row's id as m_categoryid, resets
        /// the site form to "Add" mode, loads that category's sites and shows the grid.
        /// </summary>
        private void OnEditAllSetting(object obj)
        {
            try
            {
                SiteData sit = (SiteData)obj;
                int nID = sit.ID;
                m_categoryid = nID;
                EditKeyCaption = "Add";
                SiteName = string.Empty;
                SiteEnableChecked = false;
                LoadSiteKeyList(nID);
                VisibleKeyGrid = Visibility.Visible;
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditAllSettingInWhiteListViewModel");
            }
            
        }

        /// <summary>
        /// Rebuilds SiteKeyList for the category with this id, one row per site. Example: a checked
        /// site with id 7 named "a" becomes SiteData(7, "a", "Yes"). If no category has the id, the
        /// list ends up empty.
        /// </summary>
        public void LoadSiteKeyList(int Id)
        {
            try
            {
                // The new, empty collection is assigned first, so an exception partway through
                // leaves the rows added so far.
                SiteKeyList = new ObservableCollection<SiteData>();
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == Id)
                    {
                        foreach (BeldaZoTree.Site s in CommonSettings.m_settGUI.lockData.WhiteList[i].Sites)
                        {
                            string strEnabled = string.Empty;
                            if (s.Checked)
                            {
                                strEnabled = "Yes";
                            }
                            else
                            {
                                strEnabled = "No";
                            }
                            SiteData sd = new SiteData(s.SiteID, s.Description[0].ItemText, strEnabled);
                            SiteKeyList.Add(sd);
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadSiteKeyListInWhiteListViewModel");
            }
           
        }
        /// <summary>
        /// Deletes a category row unless DefaultCategories.CheckDefaultCategory reports its name as
        /// a default, in which case a message window is shown instead. It rebuilds WhiteList but
        /// leaves m_categoryid and the site grid as they were.
        /// </summary>
        private void OnDeleteSettings(object obj)
        {
            try
            {
                SiteData cat = (SiteData)obj;
                int catID = cat.ID;
                if (LorroRen.Common.DefaultCategories.CheckDefaultCategory(cat.Name))
                {
                    Views.Admin.MessageWindow def = new Views.Admin.MessageWindow(LorroRen.Resources.Cannot_delete_default_category);
                    def.ShowDialog();
                    return;
                }

                for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == catID)
                    {                        
                        CommonSettings.m_settGUI.lockData.WhiteList.RemoveAt(i);
                    }
                }
                LoadWhiteList();
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnDeleteSettingsInWhiteListViewModel");
            }
        }

        /// <summary>
        /// OnEditSettings sets it true when the edited category is a default one and false
        /// otherwise.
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
        /// Id of the category opened or edited; the guards treat zero or less as none selected.
        /// </summary>
        public int m_categoryid;
        /// <summary>
        /// Id of the site targeted by the site form's update mode, set by OnEditkeySettings and
        /// OnDeletekeySettings.
        /// </summary>
        public int m_siteid;
        /// <summary>
        /// Set by OnCategoryAdd's update branch to the category's new enabled state, then read by
        /// EnableCatAllKeyword.
        /// </summary>
        public bool m_bCatEnable;
        public bool _isEditable = false;
     
        /// <summary>
        /// Loads a category row into the category form and switches it to "Update" mode. It also
        /// sets m_categoryid, empties SiteKeyList and hides the site grid, so the sites of a
        /// previously opened category are no longer shown.
        /// </summary>
        private void OnEditSettings(object obj)
        {
            try
            {
                SiteData cat = (SiteData)obj;
                if (LorroRen.Common.DefaultCategories.CheckDefaultCategory(cat.Name))
                {
                    // Writes the field and raises the notification by hand, which has the same
                    // effect as the IsEditable setter.
                    _isEditable = true;
                    OnPropertyChanged("IsEditable");
                }
                else
                {
                    IsEditable = false;
                }
                m_categoryid = cat.ID;
                CategoryName = cat.Name;
                if (cat.IsChecked == "Yes")
                {
                    EnableChecked = true;
                }
                else
                {
                    EnableChecked = false;
                }

                EditCaption = "Update";
                SiteKeyList = new ObservableCollection<SiteData>();
                VisibleKeyGrid = Visibility.Hidden;
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditSettingsInWhiteListViewModel");
            }
        }

        /// <summary>
        /// Submits the category form. In "Add" mode it creates a category. Otherwise it renames and
        /// re-flags the category m_categoryid and passes the new flag on to its sites. Both paths
        /// reload WhiteList and clear the form.
        /// </summary>
        private void OnCategoryAdd(object obj)
        {
            try
            {
                if (EditCaption == "Add")
                {
                    string strName = CategoryName;
                    // An empty name shows a message window and returns without changing the tree.
                    if (string.IsNullOrEmpty(strName))
                    {                       
                        BeldaZo.Views.Admin.MessageWindow keywordExist = new Views.Admin.MessageWindow(LorroRen.Resources.Please_enter_name_of_keyword);
                        keywordExist.ShowDialog();
                        return;
                    }
                    bool bChecked = EnableChecked;
                    // Exact, case-sensitive comparison with the category names currently in
                    // WhiteList.
                    foreach (SiteData sd in WhiteList)
                    {
                        if (sd.Name == strName)
                        {                           
                            Views.Admin.MessageWindow catExist = new Views.Admin.MessageWindow(LorroRen.Resources.Keyword_already_exist0);
                            catExist.ShowDialog();
                            return;
                        }
                    }
                    
                    BeldaZoTree.Category cat = new BeldaZoTree.Category();
                    List<BeldaZoTree.Category> lstWhitelist = CommonSettings.m_settGUI.lockData.WhiteList;
                    // The next id is taken from the existing category list, and the name is stored
                    // as the first description item.
                    cat.CategoryID = CommonSettings.m_settGUI.lockData.GetNextID(lstWhitelist);
                    cat.Description.Add(new BeldaZoTree.Descriptionitem(1, strName));
                    cat.Checked = bChecked;
                    lstWhitelist.Add(cat);
                    // The list is sorted with CommonSettings.CompareCategories after the add, so
                    // the new category's position depends on that comparer and not on insertion
                    // order.
                    lstWhitelist.Sort(CommonSettings.CompareCategories);                    
                    LoadWhiteList();
                    CategoryName = string.Empty;
                    EnableChecked = false;


                }
                else
                {
                    string strName = CategoryName;
                    bool bChecked = EnableChecked;
                  
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == m_categoryid)
                        {
                            CommonSettings.m_settGUI.lockData.WhiteList[i].Description[0].ItemText = strName;
                            CommonSettings.m_settGUI.lockData.WhiteList[i].Checked = bChecked;
                            // Records the new state for EnableCatAllKeyword; the break stops at
                            // the first category with the id.
                            if (bChecked)
                            {
                                m_bCatEnable = true;
                                break;
                            }
                            else
                            {
                                m_bCatEnable = false;
                                break;
                            }
                        }
                    }                
                    LoadWhiteList();
                    // Sets every site of the edited category to match the category's new enabled
                    // state before the site grid is reloaded.
                    EnableCatAllKeyword(m_categoryid);
                    if (m_categoryid > 0)
                    {
                        LoadSiteKeyList(m_categoryid);
                    }
                    CategoryName = string.Empty;
                    EnableChecked = false;
                    EditCaption = "Add";
                }
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnCategoryAddInWhiteListViewModel");
            }
           
        }

        /// <summary>
        /// Rebuilds WhiteList from lockData.WhiteList, one SiteData per category holding its id,
        /// the text of its first description item and "Yes" or "No" for Checked. A new collection
        /// is assigned first, so a failure partway through leaves a partial list.
        /// </summary>
        private void LoadWhiteList()
        {
            try
            {
                WhiteList = new ObservableCollection<SiteData>();
                foreach (BeldaZoTree.Category cat in CommonSettings.m_settGUI.lockData.WhiteList)
                {
                    string strEnabled = string.Empty;
                    if (cat.Checked)
                    {
                        strEnabled = "Yes";
                    }
                    else
                    {
                        strEnabled = "No";
                    }
                    SiteData sd = new SiteData(cat.CategoryID, cat.Description[0].ItemText, strEnabled);
                    WhiteList.Add(sd);
                }
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "LoadWhiteListInWhiteListViewModel");
            }

        }
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// The null check covers the case where nothing has subscribed yet.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        /// <summary>
        /// Assigns and notifies only when object.Equals reports the values differ, and returns
        /// whether a change happened. The caller's member name is filled in when propertyName is
        /// omitted.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [System.Runtime.CompilerServices.CallerMemberName] String propertyName = null)
        {
            if (object.Equals(storage, value))
            {
                return false;
            }

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
    }

}
