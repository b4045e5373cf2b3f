/*
 * Edits the call-blocking categories and their entries held in
 * CommonSettings.m_settGUI.lockData.CallsBlocked for an admin screen. Categories are copied into
 * PhoneSettingsList, and the entries of the category stored in m_categoryid are copied into
 * SiteKeyList. Each row becomes a SiteData with a "Yes"/"No" checked string. Command handlers
 * change the shared Category and Site objects in place and then rebuild one or both lists.
 * EditCaption and EditKeyCaption switch the add commands between adding and updating: an edit
 * command loads a row into the bound fields and sets "Update", and the next add command writes the
 * fields back and resets to "Add". Helper methods can also fetch storage credentials and a
 * settings record over HTTP and load the lock data from a stored XML object.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using BeldaZo.Views.Admin;
using BeldaZoTree;
using LorroRen.Model;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Net;
using System.Windows;
using System.Windows.Threading;

using System.Web.Script.Serialization;
using Amazon;
using Amazon.S3;
using LorroRen;
using LorroRen.Common;
using Amazon.S3.Model;
using Amazon.S3.Transfer;
using System.Windows.Input;


namespace BeldaZo.ViewModel.Admin
{
    public class PhoneCallSettingsViewModel : System.ComponentModel.INotifyPropertyChanged
    {
        #region[Feilds]

        /// <summary>
        /// Backing store for PhoneSettingsList; LoadCategories replaces it with a new collection
        /// rather than editing it in place.
        /// </summary>
        ObservableCollection<SiteData> _lstphones;

        /// <summary>
        /// Backing store for SiteKeyList, the entries of the category stored in m_categoryid; it is
        /// replaced by a fresh collection on every reload.
        /// </summary>
        ObservableCollection<SiteData> _SiteKeyList;
        string _EditKeyCaption;
        bool _EditKey;

        /// <summary>
        /// Hidden at construction and when a category is opened for editing; set to Visible only by
        /// OnEditAllSetting once a category's entries are loaded.
        /// </summary>
        System.Windows.Visibility _VisibleKeyGrid;
       
        string _SiteName;
        /// <summary>
        /// Backing field for CategoryName; assigning it directly skips the PropertyChanged
        /// notification that the property setter raises.
        /// </summary>
        public string _CategoryName;

        /// <summary>
        /// Holds "Add" or "Update"; OnCategoryAdd compares against the exact string "Add" to choose
        /// its branch, so the caption text also acts as the mode flag.
        /// </summary>
        string _EditCaption;
        bool _SiteEnableChecked;
        bool _EnableChecked;
        /// <summary>
        /// Bound toggle that OnEnableAll, EnableAllKeyword and DisableAllKeyword read to decide
        /// whether to check or uncheck everything.
        /// </summary>
        bool _CatEnabled;

        /// <summary>
        /// Bound toggle that OnBlockEnabled copies into lockData.IsBlockAllOtherCalls.
        /// </summary>
        bool _BlockEnabled;
        /// <summary>
        /// Bound toggle that OnEnableAllSites applies to every entry of the selected category.
        /// </summary>
        bool _KeywordEnabled;

        /// <summary>
        /// Id of the category being edited or browsed; 0 means none is selected, and several
        /// handlers check for a value above 0 before reloading entries.
        /// </summary>
        public int m_categoryid = 0;
        /// <summary>
        /// Id of the entry picked by OnEditkeySettings or OnDeletekeySettings; the update branch of
        /// OnSiteAdd uses it to find the entry to rewrite.
        /// </summary>
        public int m_siteid = 0;
        /// <summary>
        /// Enabled state last written by the update branch of OnCategoryAdd; EnableCatAllKeyword
        /// reads it to decide whether that category's entries are checked or unchecked.
        /// </summary>
        public bool m_bCatEnable;

        #endregion
      

        #region[Properties]
        /// <summary>
        /// Category rows shown in the main grid; because LoadCategories assigns a whole new
        /// collection, the setter's notification is what tells the binding to switch lists.
        /// </summary>
        public ObservableCollection<SiteData> PhoneSettingsList
        {
            get { return _lstphones; }
            set
            {
                _lstphones = value;
                OnPropertyChanged("PhoneSettingsList");
            }
        }

        /// <summary>
        /// Entry rows for the selected category, rebuilt as a new collection by LoadSiteKeyList
        /// after each change to the entries.
        /// </summary>
        public ObservableCollection<SiteData> SiteKeyList
        {
            get { return _SiteKeyList; }
            set
            {
                _SiteKeyList = value;
                OnPropertyChanged("SiteKeyList");
            }
        }

        /// <summary>
        /// Holds "Add" or "Update"; OnSiteAdd branches on the exact string "Add", and
        /// OnEditkeySettings switches it to "Update".
        /// </summary>
        public string EditKeyCaption
        {
            get { return _EditKeyCaption; }
            set
            {
                _EditKeyCaption = value;
                OnPropertyChanged("EditKeyCaption");
            }
        }

        public bool EditKey
        {
            get { return _EditKey; }
            set
            {
                _EditKey = value;
                OnPropertyChanged("EditKey");
            }
        }

        /// <summary>
        /// Controls whether the entry grid is shown; see the backing field for when it changes.
        /// </summary>
        public System.Windows.Visibility VisibleKeyGrid
        {
            get { return _VisibleKeyGrid; }
            set
            {
                _VisibleKeyGrid = value;
                OnPropertyChanged("VisibleKeyGrid");
            }
        }
        #endregion


        #region[Event]
        /// <summary>
        /// Commands bound to the view. The constructor wires each one to a single handler, and the
        /// row handlers cast the command parameter to SiteData.
        /// </summary>
        public RelayCommand<object> CategoryAdd { get; set; }
        public RelayCommand<object> EditSettings { get; set; }
        public RelayCommand<object> DeleteSettings { get; set; }
        public RelayCommand<object> EditAll { get; set; }
        public RelayCommand<object> EditKeySettings { get; set; }
        public RelayCommand<object> DeleteKeySettings { get; set; }
        public RelayCommand<object> SiteAdd { get; set; }
        #endregion


        #region[Properties] 2
        public string SiteName
        {
            get { return _SiteName; }
            set
            {
                _SiteName = value;
                OnPropertyChanged("SiteName");
            }
        }

        public string CategoryName
        {
            get { return _CategoryName; }
            set
            {
                _CategoryName = value;
                OnPropertyChanged("CategoryName");
            }
        }


        public string EditCaption
        {
            get { return _EditCaption; }
            set
            {
                _EditCaption = value;
                OnPropertyChanged("EditCaption");
            }
        }

        public bool SiteEnableChecked
        {
            get { return _SiteEnableChecked; }
            set
            {
                _SiteEnableChecked = value;
                OnPropertyChanged("SiteEnableChecked");
            }
        }

        public bool EnableChecked
        {
            get { return _EnableChecked; }
            set
            {
                _EnableChecked = value;
                OnPropertyChanged("EnableChecked");
            }
        }
        #endregion


        #region[Events 2]
        /// <summary>
        /// Fires OnEnableAll, which applies CatEnabled to every category and all of their entries.
        /// </summary>
        public RelayCommand<object> EnableAll { get; set; }
        public bool CatEnabled
        {
            get { return _CatEnabled; }
            set
            {
                _CatEnabled = value;
                OnPropertyChanged("CatEnabled");
            }
        }

        public bool BlockEnabled
        {
            get { return _BlockEnabled; }
            set
            {
                _BlockEnabled = value;
                OnPropertyChanged("BlockEnabled");
            }
        }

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
        /// EnableAllSites fires OnEnableAllSites (the KeywordEnabled toggle); BlockAll fires
        /// OnBlockEnabled (the BlockEnabled toggle).
        /// </summary>
        public RelayCommand<object> EnableAllSites { get; set; }       
        public RelayCommand<object> BlockAll { get; set; }
        #endregion


        /// <summary>
        /// Sets both captions to "Add" and fills the category list before the commands are created,
        /// so the first add command runs in add mode. It reads CommonSettings.m_settGUI.lockData,
        /// which must already be loaded at construction time. Any exception is logged through
        /// ErrorAnalytics.
        /// </summary>
        public PhoneCallSettingsViewModel()
        {
            try
            {
                EditCaption = "Add";
                EditKeyCaption = "Add";
                EditKey = false;
                // Fills PhoneSettingsList from lockData.CallsBlocked; LoadCategories catches its
                // own exceptions, so a failure here leaves the list partly filled rather than
                // aborting the constructor.
                LoadCategories();
                VisibleKeyGrid = System.Windows.Visibility.Hidden;

                CategoryAdd = new RelayCommand<object>(OnCategoryAdd);
                EditSettings = new RelayCommand<object>(OnEditSettings);
                DeleteSettings = new RelayCommand<object>(OnDeleteSettings);
                EditAll = new RelayCommand<object>(OnEditAllSetting);

                EditKeySettings = new RelayCommand<object>(OnEditkeySettings);
                SiteAdd = new RelayCommand<object>(OnSiteAdd);
                DeleteKeySettings = new RelayCommand<object>(OnDeletekeySettings);
                EnableAll = new RelayCommand<object>(OnEnableAll);
                BlockAll = new RelayCommand<object>(OnBlockEnabled);


                EnableAllSites = new RelayCommand<object>(OnEnableAllSites);

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "PhoneCallSettingsViewModel");
            }
        }

        /// <summary>
        /// Sets Checked on every entry of the selected category to the KeywordEnabled value, then
        /// rebuilds SiteKeyList. With m_categoryid at 0 it does nothing. Every category whose id
        /// matches is changed, because the outer loop does not stop at the first match.
        /// </summary>
        private void OnEnableAllSites(object obj)
        {
            try
            {
                if (m_categoryid > 0)
                {
                  
                    if (KeywordEnabled)
                    {
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.CallsBlocked.Count; i++)
                        {
                            if (CommonSettings.m_settGUI.lockData.CallsBlocked[i].CategoryID == m_categoryid)
                            {
                                // The entry count is read once; this is enough because the loop
                                // only flips flags and never adds or removes entries.
                                for (int j = 0, cnt = CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites.Count; j < cnt; j++)
                                {
                                    CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites[j].Checked = true;
                                }
                            }
                        }
                    }
                    else
                    {
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.CallsBlocked.Count; i++)
                        {
                            if (CommonSettings.m_settGUI.lockData.CallsBlocked[i].CategoryID == m_categoryid)
                            {
                                for (int j = 0, cnt = CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites.Count; j < cnt; j++)
                                {
                                    CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites[j].Checked = false;
                                }
                            }
                        }
                    }

                    LoadSiteKeyList(m_categoryid);
                }
                
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEnableAllSitesInPhoneCallSettingsViewModel");
            }
        }

        /// <summary>
        /// Copies the BlockEnabled toggle into lockData.IsBlockAllOtherCalls; no list is rebuilt
        /// because neither grid shows this flag.
        /// </summary>
        private void OnBlockEnabled(object obj)
        {
            try
            {
                if (BlockEnabled)
                {
                    CommonSettings.m_settGUI.lockData.IsBlockAllOtherCalls = true;
                }
                else
                {
                    CommonSettings.m_settGUI.lockData.IsBlockAllOtherCalls = false;
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnBlockEnabledInPhoneCallSettingsViewModel");
            }
        }

        /// <summary>
        /// Sets Checked on every category to CatEnabled, cascades the same value to every entry of
        /// every category, then rebuilds the category list and, if a category is selected, its
        /// entry list. For example, with CatEnabled false and three categories, all three rows show
        /// "No" and every entry is cleared.
        /// </summary>
        private void OnEnableAll(object obj)
        {
            try
            {
                int count = CommonSettings.m_settGUI.lockData.CallsBlocked.Count;

                if (CatEnabled)
                {
                    for (int i = 0; i < count; i++)
                    {
                        CommonSettings.m_settGUI.lockData.CallsBlocked[i].Checked = true;
                    }
                    // The category list can be rebuilt before the entry flags change, because
                    // PhoneSettingsList shows only category flags.
                    LoadCategories();
                    EnableAllKeyword();
                    if (m_categoryid > 0)
                    {
                        LoadSiteKeyList(m_categoryid);
                    }
                }
                else
                {
                    for (int i = 0; i < count; i++)
                    {
                        CommonSettings.m_settGUI.lockData.CallsBlocked[i].Checked = false;
                    }
                    // The entries are cleared here; the reload of SiteKeyList below then shows the
                    // new state.
                    DisableAllKeyword();

                    LoadCategories();
                    if (m_categoryid > 0)
                    {
                       LoadSiteKeyList(m_categoryid);
                    }
                }
            }
            catch (Exception Ex)
            {

            }
        }
 

        /// <summary>
        /// Checks every entry of every category, but only when CatEnabled is true; otherwise it
        /// does nothing. DisableAllKeyword is its counterpart.
        /// </summary>
        private void EnableAllKeyword()
        {
            try
            {
                if (CatEnabled)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.CallsBlocked.Count; i++)
                    {
                        for (int j = 0, cnt = CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites.Count; j < cnt; j++)
                        {
                            CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites[j].Checked = true;
                        }
                    }
                }
            }
            catch (Exception Ex)
            {

            }
        }

        /// <summary>
        /// Sets every entry of the categories whose id equals id to m_bCatEnable. The update branch
        /// of OnCategoryAdd sets that field just before calling this method.
        /// </summary>
        private void EnableCatAllKeyword(int id)
        {
            try
            {
                if (m_bCatEnable)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.CallsBlocked.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.CallsBlocked[i].CategoryID == id)
                        {
                            for (int j = 0, cnt = CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites.Count; j < cnt; j++)
                            {
                                CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites[j].Checked = true;
                            }
                        }
                    }
                }
                else
                {


                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.CallsBlocked.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.CallsBlocked[i].CategoryID == id)
                        {
                            for (int j = 0, cnt = CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites.Count; j < cnt; j++)
                            {
                                CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites[j].Checked = false;
                            }
                        }
                    }



                }
            }
            catch (Exception Ex)
            {

            }
        }


        #region[Events]

        /// <summary>
        /// Sends a GET request to SettingsBaseURI + "GetAmazonCredentials" with the API key and
        /// application name as query parameters. It deserializes the JSON body into S3Credentials
        /// only when the body contains "serviceURL". Otherwise, or on any exception, it returns the
        /// freshly constructed S3Credentials instance.
        /// </summary>
        private S3Credentials LoadS3Details()
        {
            S3Credentials Objfinal = new S3Credentials();
            try
            {
                string BaseURI = CommonSettings.SettingsBaseURI;
                string serviceName = "GetAmazonCredentials";
                string AppName = CommonSettings.ApplicationName;
                string APIKey = CommonSettings.ApiKey;

                var HTTPRequest = (HttpWebRequest)WebRequest.Create(BaseURI + serviceName + "?Apikey=" + APIKey + "&Appname=" + AppName);
                var HTTPResponse = (HttpWebResponse)HTTPRequest.GetResponse();
                var reader = new StreamReader(HTTPResponse.GetResponseStream());
                string result = reader.ReadToEnd();

                // The substring test is a cheap check that the body looks like the credentials
                // object before JavaScriptSerializer is asked to parse it.
                if (result.Contains("serviceURL"))
                {
                    JavaScriptSerializer jJavaScriptSerializer = new JavaScriptSerializer();
                    Objfinal = jJavaScriptSerializer.Deserialize<S3Credentials>(result);
                }

                return Objfinal;
            }
            catch (Exception Ex)
            {
                return Objfinal;
            }
        }
        /// <summary>
        /// Only runs for a logged-in user (userID &gt; 0) with a chosen settings id (settingsId
        /// &gt; 0). It fetches the settings record over HTTP, downloads the object named by its
        /// XmlFileName from the credential's bucket, and parses it into BeldaZoData, which replaces
        /// CommonSettings.m_settGUI.lockData. It also copies the record's metadata into m_settGUI.
        /// Any exception is caught and the method simply returns.
        /// </summary>
        private void LoadBeldaZoData()
        {
            try
            {
                int userID = CommonSettings.userInfo.userID;
                if (userID <= 0)
                {
                    return;
                }

                int settingsId = CommonSettings.settingsId;
                if (settingsId > 0)
                {
                    string BaseURI = CommonSettings.SettingsBaseURI;
                    string serviceName = "GetSettingsObject";
                    string AppName = CommonSettings.ApplicationName;
                    string APIKey = CommonSettings.ApiKey;

                    var HTTPRequest = (HttpWebRequest)WebRequest.Create(BaseURI + serviceName + "?appname=" + AppName + "&apikey=" + APIKey + "&userid=" + userID + "&settingid=" + settingsId);
                    var HTTPResponse = (HttpWebResponse)HTTPRequest.GetResponse();
                    var reader = new StreamReader(HTTPResponse.GetResponseStream());
                    string result = reader.ReadToEnd();

                    SettingsForDB Objfinal = new SettingsForDB();
                    Amazon.S3.AmazonS3Config config = new Amazon.S3.AmazonS3Config();
                    // New storage credentials are requested on every call, and the S3 client is
                    // built from them whether or not the settings response parsed.
                    S3Credentials awsCred = LoadS3Details();
                    config.ServiceURL = awsCred.serviceURL;

                    Amazon.S3.AmazonS3Client Amazonclient = new Amazon.S3.AmazonS3Client(awsCred.accessKey, awsCred.secretKey, config);
                    // When the body lacks "UserID", Objfinal stays as the freshly constructed
                    // SettingsForDB, and the SettingID > 0 check below decides whether anything is
                    // loaded.
                    if (result.Contains("UserID"))
                    {
                        JavaScriptSerializer jJavaScriptSerializer = new JavaScriptSerializer();
                        Objfinal = jJavaScriptSerializer.Deserialize<SettingsForDB>(result);
                    }
                    if (Objfinal != null && Objfinal.SettingID > 0)
                    {
                        TransferUtility utility = new TransferUtility(Amazonclient);
                        GetObjectRequest request = new GetObjectRequest();
                        request.BucketName = awsCred.bucketName;
                        request.Key = Objfinal.XmlFileName;

                        GetObjectResponse objResponse = Amazonclient.GetObject(request);
                        if (objResponse != null)
                        {
                            MemoryStream ms = new MemoryStream();
                            // The response stream is copied fully into memory because
                            // LockDataFromStream parses from a byte array.
                            objResponse.ResponseStream.CopyTo(ms);
                            byte[] lockData = ms.ToArray();

                            // LockDataFromStream returns null when parsing throws, and that null
                            // is stored here as the lock data.
                            CommonSettings.m_settGUI.lockData = LockDataFromStream(lockData);

                        }

                        // These metadata fields are copied whenever the settings record had a
                        // positive SettingID, whether or not the object download returned a
                        // response.
                        CommonSettings.m_settGUI.UserID = Objfinal.UserID;
                        CommonSettings.m_settGUI.SettingID = Objfinal.SettingID;
                        CommonSettings.m_settGUI.FriendlyName = Objfinal.FriendlyName;
                        CommonSettings.m_settGUI.Description = Objfinal.Description;
                        CommonSettings.m_settGUI.XmlFileName = Objfinal.XmlFileName;
                    }
                }
            }
            catch (Exception Ex)
            {

            }
        }

        /// <summary>
        /// Parses the downloaded bytes with BeldaZoData.LoadFromXMLData; on an exception it logs
        /// through ErrorAnalytics and returns null.
        /// </summary>
        BeldaZoData LockDataFromStream(byte[] lockdataStream)
        {
            try
            {
                return BeldaZoData.LoadFromXMLData(ref lockdataStream);
            }
            catch (Exception Ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(Ex, "LockDataFromStreamInPhoneCallSettingsViewModel");
                return null;
            }
        }

        /// <summary>
        /// In "Add" mode it rejects an empty name or one already in PhoneSettingsList. It then
        /// appends a Category with the next id, one description item keyed 1, and Checked taken
        /// from EnableChecked, re-sorts with CommonSettings.CompareCategories, and clears the
        /// inputs. In "Update" mode it rewrites the name and flag of category m_categoryid,
        /// cascades the flag to that category's entries, reloads both lists and returns to "Add".
        /// </summary>
        private void OnCategoryAdd(object obj)
        {
            try
            {
                if (EditCaption == "Add")
                {
                    string CatName = CategoryName;
                    if (string.IsNullOrEmpty(CatName))
                    {
                        MessageWindow objWindow = new MessageWindow(Resources.Please_enter_name_of_category);
                        objWindow.ShowDialog();
                        return;
                    }

                    var Enabled = EnableChecked;

                    // The duplicate check uses the grid rows, which mirror CallsBlocked as of the
                    // last LoadCategories call. The == comparison is ordinal and case-sensitive,
                    // so "Work" and "work" count as different names.
                    foreach (SiteData s in PhoneSettingsList)
                    {
                        if (s.Name == CatName)
                        {
                            MessageWindow objWindow = new MessageWindow(Resources.Category_already_exist);
                            objWindow.ShowDialog();
                            return;
                        }
                    }

                    // Add new category in the current Settings
                    Category cat = new Category();
                    List<Category> lstrecords = CommonSettings.m_settGUI.lockData.CallsBlocked;

                    // The new id comes from lockData.GetNextID over the current category list.
                    cat.CategoryID = CommonSettings.m_settGUI.lockData.GetNextID(lstrecords);

                    cat.Description.Add(new Descriptionitem(1, CatName));
                    cat.Checked = Enabled;
                    lstrecords.Add(cat);
                    // Sorting after the append puts the new category where CompareCategories
                    // orders it rather than at the end.
                    lstrecords.Sort(CommonSettings.CompareCategories);

                    LoadCategories();


                    // Clearing through the property setters makes the bound input fields empty for
                    // the next entry.
                    CategoryName = string.Empty;
                    EnableChecked = false;
                }
                else
                {
                    string CatName = CategoryName;
                    var Enabled = EnableChecked;
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.CallsBlocked.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.CallsBlocked[i].CategoryID == m_categoryid)
                        {
                            CommonSettings.m_settGUI.lockData.CallsBlocked[i].Description[0].ItemText = CatName;
                            CommonSettings.m_settGUI.lockData.CallsBlocked[i].Checked = Enabled;

                            // m_bCatEnable mirrors Enabled so that EnableCatAllKeyword below
                            // applies the same value to the category's entries. For example,
                            // unticking Enabled and pressing Update clears every entry of that
                            // category.
                            if (Enabled)
                            {
                                m_bCatEnable = true;
                            }
                            else
                            {
                                m_bCatEnable = false;
                            }
                            // Only the first category with the matching id is renamed.
                            break;
                        }
                    }

                    LoadCategories();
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
            catch (Exception Ex)
            {

            }
        }

        /// <summary>
        /// Unchecks every entry of every category, but only when CatEnabled is false; it is called
        /// from the disabling branch of OnEnableAll.
        /// </summary>
        private void DisableAllKeyword()
        {
            try
            {
                if (!CatEnabled)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.CallsBlocked.Count; i++)
                    {
                        for (int j = 0, cnt = CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites.Count; j < cnt; j++)
                        {
                            CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites[j].Checked = false;
                        }
                    }
                }
            }

            catch (Exception Ex)
            { }
        }

        /// <summary>
        /// Makes the clicked category the selected one for all entry commands, resets the entry
        /// inputs to add mode, loads the category's entries and shows the entry grid. Unlike
        /// OnEditSettings, it does not check for default categories.
        /// </summary>
        private void OnEditAllSetting(object obj)
        {
            try
            {
                int id = ((SiteData)obj).ID;
                m_categoryid = id;
               
                EditKeyCaption = "Add";
                SiteName = string.Empty;
                SiteEnableChecked = false;
                LoadSiteKeyList(id);
                VisibleKeyGrid = System.Windows.Visibility.Visible;
            }
            catch (Exception Ex)
            {

            }
        }

        /// <summary>
        /// Copies the clicked entry into the entry inputs and switches OnSiteAdd to update mode.
        /// m_siteid is what the update branch later matches on, and the "Yes" string from the row
        /// is mapped back to a bool.
        /// </summary>
        private void OnEditkeySettings(object obj)
        {
            try
            {
                SiteData Obj = (SiteData)obj;
                m_siteid = Obj.ID;
                SiteName = Obj.Name;
                if (Obj.IsChecked == "Yes")
                {
                    SiteEnableChecked = true;
                }
                else
                {
                    SiteEnableChecked = false;
                }

                EditKeyCaption = "Update";
            }
            catch (Exception Ex)
            {
            }
        }

        /// <summary>
        /// Removes the entry whose id matches the clicked row from the selected category
        /// (m_categoryid), then rebuilds SiteKeyList.
        /// </summary>
        private void OnDeletekeySettings(object obj)
        {
            try
            {

                SiteData Obj = (SiteData)obj;
                m_siteid = Obj.ID;
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.CallsBlocked.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.CallsBlocked[i].CategoryID == m_categoryid)
                    {
                        Category Obj1 = CommonSettings.m_settGUI.lockData.CallsBlocked[i];
                        for (int j = 0; j < Obj1.Sites.Count; j++)
                        {
                            if (Obj1.Sites[j].SiteID == m_siteid)
                            {
                                CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites.RemoveAt(j);
                            }
                        }
                    }
                }

                LoadSiteKeyList(m_categoryid);
            }
            catch (Exception Ex)
            {

            }
        }

        /// <summary>
        /// In "Add" mode it rejects an empty name or one already in SiteKeyList, then appends a
        /// Site with the category's next site id, one description item keyed 1, and Checked from
        /// SiteEnableChecked. In "Update" mode it rewrites the name and flag of entry m_siteid in
        /// category m_categoryid. Both branches reload the entry list and clear the inputs.
        /// </summary>
        private void OnSiteAdd(object obj)
        {
            try
            {
                if (EditKeyCaption == "Add")
                {
                    //Add Site

                    string SiteName = this.SiteName;
                    if (string.IsNullOrEmpty(SiteName))
                    {
                        MessageWindow objWindow = new MessageWindow(Resources.Please_enter_name_of_keyword);
                        objWindow.ShowDialog();
                        return;
                    }

                    var Enabled = SiteEnableChecked;

                    // The duplicate check is per category, since SiteKeyList holds only the
                    // selected category's entries; the comparison is ordinal and case-sensitive.
                    foreach (SiteData s in SiteKeyList)
                    {
                        if (s.Name == SiteName)
                        {
                            MessageWindow objWindow = new MessageWindow(Resources.Keyword_already_exist0);
                            objWindow.ShowDialog();
                            return;
                        }
                    }

                    BeldaZoTree.Category cat = new Category();
                    // The category the new entry goes into is looked up through
                    // CommonSettings.FindCallsCategory using the selected id.
                    cat = CommonSettings.FindCallsCategory(m_categoryid);

                    Site site = new Site();
                    site.SiteID = cat.GetNextSiteID();
                    site.Description.Add(new Descriptionitem(1, SiteName));
                    site.Checked = SiteEnableChecked;
                    cat.Sites.Add(site);

                    LoadSiteKeyList(m_categoryid);


                    // Writing this.SiteName sets the bound property and clears the input field;
                    // the bare SiteName above is the local copy of the typed name.
                    this.SiteName = string.Empty;
                    SiteEnableChecked = false;
                }
                else
                {
                    string SiteName = this.SiteName;
                    var Enabled = SiteEnableChecked;
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.CallsBlocked.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.CallsBlocked[i].CategoryID == m_categoryid)
                        {
                            Category Obj1 = CommonSettings.m_settGUI.lockData.CallsBlocked[i];
                            for (int j = 0; j < Obj1.Sites.Count; j++)
                            {
                                if (Obj1.Sites[j].SiteID == m_siteid)
                                {
                                    CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites[j].Description[0].ItemText = SiteName;
                                    CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites[j].Checked = Enabled;
                                    // This break leaves only the entry loop; the outer loop still
                                    // visits the remaining categories.
                                    break;
                                }
                            }
                        }
                    }
                    LoadSiteKeyList(m_categoryid);

                    this.SiteName = string.Empty;
                    SiteEnableChecked = false;
                    EditKeyCaption = "Add";
                }
            }
            catch (Exception Ex)
            {
            }
        }

        /// <summary>
        /// Replaces SiteKeyList with one SiteData per Site in each category whose id equals Id,
        /// using the entry's first description text and "Yes"/"No" for its flag. An Id with no
        /// matching category gives an empty list. Entry handlers call this after each change so the
        /// grid shows the current objects.
        /// </summary>
        public void LoadSiteKeyList(int Id)
        {
            try
            {
                SiteKeyList = new ObservableCollection<SiteData>();
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.CallsBlocked.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.CallsBlocked[i].CategoryID == Id)
                    {
                        foreach (Site option in CommonSettings.m_settGUI.lockData.CallsBlocked[i].Sites)
                        {
                            string IsChecked = string.Empty;
                            if (option.Checked)
                            {
                                IsChecked = "Yes";
                            }
                            else
                            {
                                IsChecked = "No";
                            }

                            // Description[0] is read directly, so each entry is expected to have
                            // at least one description item; if one has none, the catch stops the
                            // rebuild with the list partly filled.
                            SiteData Objfinal = new SiteData(option.SiteID, option.Description[0].ItemText, IsChecked);
                            SiteKeyList.Add(Objfinal);
                        }

                    }
                }
            }
            catch (Exception Ex)
            {

            }
        }

        /// <summary>
        /// Refuses categories that DefaultCategories.CheckDefaultCategory reports as default,
        /// judged by name. Otherwise it stores the id for the update branch of OnCategoryAdd, loads
        /// the name and flag into the inputs, switches to "Update", and clears and hides the entry
        /// grid.
        /// </summary>
        private void OnEditSettings(object obj)
        {
            try
            {
                SiteData Obj = (SiteData)obj;
                if (DefaultCategories.CheckDefaultCategory(Obj.Name))
                {
                    MessageWindow objWindow = new MessageWindow(Resources.Cannot_edit_default_category);
                    objWindow.ShowDialog();
                    return;
                }
                // Entry commands also act on m_categoryid, so opening a category for editing
                // changes their target as well.
                m_categoryid = Obj.ID;

                CategoryName = Obj.Name;
                if (Obj.IsChecked == "Yes")
                {
                    EnableChecked = true;
                }
                else
                {
                    EnableChecked = false;
                }

                EditCaption = "Update";
                SiteKeyList = new ObservableCollection<SiteData>();
                VisibleKeyGrid = System.Windows.Visibility.Hidden;
            }
            catch (Exception Ex)
            {
            }

        }

        /// <summary>
        /// Refuses default categories, judged by name; otherwise it removes the categories whose id
        /// matches the clicked row from CallsBlocked and rebuilds the category list.
        /// </summary>
        private void OnDeleteSettings(object obj)
        {
            try
            {
                SiteData Obj = (SiteData)obj;
                int id = Obj.ID;
                if (DefaultCategories.CheckDefaultCategory(Obj.Name))
                {
                    MessageWindow objWindow = new MessageWindow(Resources.Cannot_delete_default_category);
                    objWindow.ShowDialog();
                    return;
                }
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.CallsBlocked.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.CallsBlocked[i].CategoryID == id)
                    {
                        CommonSettings.m_settGUI.lockData.CallsBlocked.RemoveAt(i);
                    }
                }

                LoadCategories();
            }
            catch (Exception Ex)
            {

            }
        }

        /// <summary>
        /// Rebuilds PhoneSettingsList from CallsBlocked in list order, one SiteData per category
        /// with its id, first description text and "Yes"/"No" flag. Each category is therefore
        /// expected to have at least one description item.
        /// </summary>
        private void LoadCategories()
        {
            try
            {
                List<Category> lstrecords = new List<Category>();
                PhoneSettingsList = new ObservableCollection<SiteData>();
                foreach (Category option in CommonSettings.m_settGUI.lockData.CallsBlocked)
                {
                    string IsChecked = string.Empty;
                    if (option.Checked)
                    {
                        IsChecked = "Yes";
                    }
                    else
                    {
                        IsChecked = "No";
                    }

                    SiteData Objfinal = new SiteData(option.CategoryID, option.Description[0].ItemText, IsChecked);
                    PhoneSettingsList.Add(Objfinal);
                }
            }
            catch (Exception Ex)
            {

            }
        }

        #endregion[Events]


        #region[Property change event]
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Raises PropertyChanged with the given name; when no handler is attached, the null check
        /// makes the call do nothing.
        /// </summary>
        void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this,
                    new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Stores value and raises PropertyChanged under the calling member's name only when
        /// object.Equals reports a change, and returns whether it did. For example, setting a
        /// string property to the text it already holds returns false and raises no event.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [System.Runtime.CompilerServices.CallerMemberName] String propertyName = null)
        {
            if (object.Equals(storage, value)) return false;

            storage = value;
            // Ensure the property name matches your property's name here...
            this.OnPropertyChanged(propertyName);
            return true;
        }
        #endregion[Property change event]
  

}
}
