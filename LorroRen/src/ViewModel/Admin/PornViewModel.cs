/*
 * Edits, in place, the category list held at CommonSettings.m_settGUI.lockData.PornSites and the
 * sites inside each category, and shows display copies of both to the view. LoadCategories and
 * LoadSiteKeyList rebuild the bound PornList and SiteKeyList collections as SiteData rows from
 * that shared list. Each command handler changes the shared list and then calls one of them so the
 * view shows the change. m_categoryid and m_siteid carry the row picked by the edit commands to
 * the later add, update, delete and enable handlers, so a category must be chosen through
 * OnEditSettings or OnEditAllSetting before the site commands act on it. A separate path downloads
 * a settings record and an XML file through a web service and Amazon S3, and replaces lockData
 * with the parsed result.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Net;
using System.IO;
using System.Windows.Input;
using GalaSoft.MvvmLight.Command;
using System.Collections.ObjectModel;
using BeldaZoTree;
using BeldaZo.Model;
using BeldaZo.Common;
using Facebook;
using BeldaZo.Views.Admin;
using LorroRen.Common;
using LorroRen.Model;
using LorroRen;
using System.Windows;

namespace BeldaZo.ViewModel.Admin
{
    public class PornViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Backing field for PornList; LoadCategories replaces it with a new collection each time
        /// rather than editing it.
        /// </summary>
        private ObservableCollection<BeldaZo.Model.SiteData> _lstPornSites;
        /// <summary>
        /// One row per category: ID is the CategoryID, Name is the text of its first description
        /// item, and IsChecked is the string "Yes" or "No". The setter raises the change so the
        /// view rebinds to the new collection.
        /// </summary>
        public ObservableCollection<SiteData> PornList
        {
            get
            {
                return _lstPornSites;
            }
            set
            {
                _lstPornSites = value;
                OnPropertyChanged("PornList");
            }
        }

        /// <summary>
        /// Rows for the sites of the category in m_categoryid, built by LoadSiteKeyList;
        /// OnEditSettings replaces it with an empty collection.
        /// </summary>
        private ObservableCollection<SiteData> _SiteKeyList;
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
        /// Mode switch for OnSiteAdd, which inserts when this equals "Add" and otherwise updates
        /// site m_siteid. OnEditkeySettings sets it to "Update", and the update branch sets it back
        /// to "Add".
        /// </summary>
        private string _EditKeyCaption = string.Empty;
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

        private bool _EditKey = false;
        public bool EditKey
        {
            get
            {
                return _EditKey;
            }
            set
            {
                _EditKey = value;
                OnPropertyChanged("EditKey");
            }
        }

        /// <summary>
        /// Hidden at construction and after OnEditSettings; Visible after OnEditAllSetting loads a
        /// category's sites.
        /// </summary>
        private Visibility _VisibleKeyGrid;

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
        /// Read by OnEnableAllSites: true checks every site of the current category, false unchecks
        /// them.
        /// </summary>
        private bool _KeywordEnabled = false;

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
        /// The edit and delete commands cast their argument to SiteData, so the view must pass the
        /// clicked row. Each command is bound to its handler in the constructor.
        /// </summary>
        public RelayCommand<object> EnableAllSites { get; set; }

        public RelayCommand<object> CategoryAdd { get; set; }

        public RelayCommand<object> EditSettings { get; set; }

        public RelayCommand<object> DeleteSettings { get; set; }

        public RelayCommand<object> EditAll { get; set; }

        public RelayCommand<object> EditKeySettings { get; set; }

        public RelayCommand<object> DeleteKeySettings { get; set; }

        public RelayCommand<object> SiteAdd { get; set; }

        /// <summary>
        /// Input for the site being added or edited; cleared after every completed add or update.
        /// </summary>
        private string _SiteName;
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
        /// Input for the category being added or edited; cleared after every completed add or
        /// update.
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
        /// Mode switch for OnCategoryAdd, with the same "Add"/"Update" rule that EditKeyCaption
        /// follows for sites.
        /// </summary>
        private string _EditCaption;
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
        /// Enabled flag for the site being added or edited; becomes the site's Checked value.
        /// </summary>
        private bool _SiteEnableChecked = false;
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
        /// Enabled flag for the category being added or edited; becomes the category's Checked
        /// value.
        /// </summary>
        private bool _EnableChecked = false;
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
        /// Value that OnEnableAll applies to every category. EnableAllKeyword and DisableAllKeyword
        /// act only when it matches their own direction.
        /// </summary>
        private bool _CatEnabled = false;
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
        /// Starts both forms in Add mode and fills PornList before the commands exist. If any step
        /// throws, the exception is logged and the commands after that step stay null.
        /// </summary>
        public PornViewModel()
        {
            try
            {
                EditCaption = "Add";
                EditKeyCaption = "Add";
                EditKey = false;
                LoadCategories();
                VisibleKeyGrid = Visibility.Hidden;
                this.CategoryAdd = new RelayCommand<object>(OnCategoryAdd);
                this.EditSettings = new RelayCommand<object>(OnEditSettings);
                this.DeleteSettings = new RelayCommand<object>(OnDeleteSettings);
                this.EditAll = new RelayCommand<object>(OnEditAllSetting);
                this.EditKeySettings = new RelayCommand<object>(OnEditkeySettings);
                this.SiteAdd = new RelayCommand<object>(OnSiteAdd);
                this.DeleteKeySettings = new RelayCommand<object>(OnDeletekeySettings);
                this.EnableAll = new RelayCommand<object>(OnEnableAll);
                this.EnableAllSites = new RelayCommand<object>(OnEnableAllSites);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "PornViewModel");
            }
        }

        /// <summary>
        /// Does nothing while m_categoryid is 0, which holds until a category is chosen. Otherwise
        /// it sets Checked on every site of that category to KeywordEnabled and rebuilds
        /// SiteKeyList. Example: KeywordEnabled true and category 3 holding four sites gives four
        /// sites with Checked true, shown as "Yes".
        /// </summary>
        private void OnEnableAllSites(object obj)
        {
            try
            {
                if (m_categoryid > 0)
                {
                    if (KeywordEnabled)
                    {
                        // Categories are matched by CategoryID rather than position, so the whole
                        // list is scanned.
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                        {
                            if (CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == m_categoryid)
                            {
                                var count = CommonSettings.m_settGUI.lockData.PornSites[i].Sites.Count;
                                for (var j = 0; j < count; j++)
                                {
                                    CommonSettings.m_settGUI.lockData.PornSites[i].Sites[j].Checked = true;
                                }
                            }
                        }
                    }
                    else
                    {
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                        {
                            if (CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == m_categoryid)
                            {
                                var count = CommonSettings.m_settGUI.lockData.PornSites[i].Sites.Count;
                                for (var j = 0; j < count; j++)
                                {
                                    CommonSettings.m_settGUI.lockData.PornSites[i].Sites[j].Checked = false;
                                }
                            }
                        }
                    }
                    LoadSiteKeyList(m_categoryid);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "OnEnableAllSitesInPornViewModel");
            }
        }

        /// <summary>
        /// Copies the clicked site row into the edit inputs and records its ID in m_siteid. No data
        /// changes until OnSiteAdd runs in Update mode. Only the exact string "Yes" counts as
        /// enabled.
        /// </summary>
        private void OnEditkeySettings(object obj)
        {
            try
            {
                SiteData pData = (SiteData)obj;
                m_siteid = pData.ID;
                SiteName = pData.Name;
                if (pData.IsChecked == "Yes")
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
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "OnEditkeySettingsInPornViewModel");
            }
        }

        /// <summary>
        /// Adds or updates a site in category m_categoryid, depending on EditKeyCaption, then
        /// rebuilds SiteKeyList and clears the inputs.
        /// </summary>
        private void OnSiteAdd(object obj)
        {
            try
            {
                if (EditKeyCaption == "Add")
                {
                    string Name = SiteName;
                    // A null or empty name stops the add after a message window; nothing is
                    // changed.
                    if (string.IsNullOrEmpty(Name))
                    {
                        MessageWindow objNewWindow = new MessageWindow(Resources.Please_enter_name_of_category);
                        objNewWindow.ShowDialog();
                        return;
                    }
                    bool Checked = SiteEnableChecked;
                    // Names are compared exactly and case-sensitively, and only against the rows
                    // of the category currently loaded in SiteKeyList.
                    foreach (SiteData item in SiteKeyList)
                    {
                        if (item.Name == Name)
                        {
                            MessageWindow objNewWindow = new MessageWindow(Resources.Category_already_exist);
                            objNewWindow.ShowDialog();
                            return;
                        }
                    }
                    Category cat = new Category();
                    // The site is added to the Category object returned for m_categoryid, so it
                    // lands directly in the shared list. Its ID comes from that category's
                    // GetNextSiteID.
                    cat = CommonSettings.FindPornCategory(m_categoryid);
                    Site sT;
                    sT = new Site();
                    sT.SiteID = cat.GetNextSiteID();
                    // The name is stored as the site's only description item; LoadSiteKeyList
                    // later reads it back as Description[0].
                    sT.Description.Add(new Descriptionitem(1, Name));
                    sT.Checked = Checked;
                    cat.Sites.Add(sT);
                    LoadSiteKeyList(m_categoryid);
                    SiteName = string.Empty;
                    SiteEnableChecked = false;
                }
                else
                {
                    // Update mode overwrites the name in Description[0] and the Checked flag of
                    // the site whose SiteID equals m_siteid within category m_categoryid. The
                    // break ends the site scan after the first match.
                    string Name = SiteName;
                    bool Checked = SiteEnableChecked;
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == m_categoryid)
                        {
                            Category cat = CommonSettings.m_settGUI.lockData.PornSites[i];
                            for (int j = 0; j < cat.Sites.Count; j++)
                            {
                                if (cat.Sites[j].SiteID == m_siteid)
                                {
                                    CommonSettings.m_settGUI.lockData.PornSites[i].Sites[j].Description[0].ItemText = Name;
                                    CommonSettings.m_settGUI.lockData.PornSites[i].Sites[j].Checked = Checked;
                                    break;
                                }
                            }
                        }
                    }
                    LoadSiteKeyList(m_categoryid);
                    SiteName = string.Empty;
                    SiteEnableChecked = false;
                    // Returning to Add mode means the next click inserts instead of overwriting
                    // the same site again.
                    EditKeyCaption = "Add";
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "OnSiteAddInPornViewModel");
            }
        }

        /// <summary>
        /// Removes the site whose SiteID equals the clicked row's ID from category m_categoryid,
        /// then rebuilds SiteKeyList. m_siteid is overwritten with that ID.
        /// </summary>
        private void OnDeletekeySettings(object obj)
        {
            try
            {
                SiteData pData = (SiteData)obj;
                m_siteid = pData.ID;
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == m_categoryid)
                    {
                        Category cat = CommonSettings.m_settGUI.lockData.PornSites[i];
                        for (int j = 0; j < cat.Sites.Count; j++)
                        {
                            if (cat.Sites[j].SiteID == m_siteid)
                            {
                                CommonSettings.m_settGUI.lockData.PornSites[i].Sites.RemoveAt(j);
                            }
                        }
                    }
                }
                LoadSiteKeyList(m_categoryid);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "OnDeletekeySettingsInPornViewModel");
            }
        }

        /// <summary>
        /// Adds or updates a category, depending on EditCaption; this mirrors OnSiteAdd one level
        /// up.
        /// </summary>
        private void OnCategoryAdd(object obj)
        {
            try
            {
                if (EditCaption == "Add")
                {
                    string strCatName = CategoryName;
                    if (string.IsNullOrEmpty(strCatName))
                    {
                        MessageWindow objNewWindow = new MessageWindow(Resources.Please_enter_name_of_category);
                        objNewWindow.ShowDialog();
                        return;
                    }
                    bool Checked = EnableChecked;
                    // Duplicate check is an exact, case-sensitive match against the displayed
                    // category names.
                    foreach (SiteData item in PornList)
                    {
                        if (item.Name == strCatName)
                        {
                            MessageWindow objNewWindow = new MessageWindow(Resources.Category_already_exist);
                            objNewWindow.ShowDialog();
                            return;
                        }
                    }
                    Category category;
                    List<Category> _lstCategories;
                    category = new Category();
                    _lstCategories = CommonSettings.m_settGUI.lockData.PornSites;
                    // The new ID comes from lockData.GetNextID over the current list.
                    category.CategoryID = CommonSettings.m_settGUI.lockData.GetNextID(_lstCategories);
                    category.Description.Add(new Descriptionitem(1, strCatName));
                    category.Checked = Checked;
                    _lstCategories.Add(category);
                    // After sorting with CommonSettings.CompareCategories, PornList follows that
                    // comparer's order rather than the order in which categories were added.
                    _lstCategories.Sort(CommonSettings.CompareCategories);
                    LoadCategories();
                    CategoryName = string.Empty;
                    EnableChecked = false;
                }
                else
                {
                    // Update mode renames category m_categoryid and sets its Checked flag.
                    // m_bCatEnable records that flag so EnableCatAllKeyword can copy it onto every
                    // site of the category. Example: unchecking category 5, which holds three
                    // sites, leaves all three sites with Checked false.
                    string strCatName = CategoryName;
                    bool Checked = EnableChecked;
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == m_categoryid)
                        {
                            CommonSettings.m_settGUI.lockData.PornSites[i].Description[0].ItemText = strCatName;
                            CommonSettings.m_settGUI.lockData.PornSites[i].Checked = Checked;
                            if (Checked)
                            {
                                m_bCatEnable = true;
                            }
                            else
                            {
                                m_bCatEnable = false;
                            }
                            break;
                        }
                    }
                    LoadCategories();
                    EnableCatAllKeyword(m_categoryid);
                    // The site list is refreshed only when a category has been chosen (ID above
                    // 0).
                    if (m_categoryid > 0)
                    {
                        LoadSiteKeyList(m_categoryid);
                    }
                    CategoryName = string.Empty;
                    EnableChecked = false;
                    EditCaption = "Add";
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "OnCategoryAddInPornViewModel");
            }
        }
        /// <summary>
        /// True for categories that DefaultCategories.CheckDefaultCategory reports as default; set
        /// in OnEditSettings.
        /// </summary>
        public bool _isEditable = false;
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
        /// Category chosen by OnEditSettings or OnEditAllSetting. It starts at 0, which the "&gt;
        /// 0" guards treat as no selection.
        /// </summary>
        public int m_categoryid;
        /// <summary>
        /// Site chosen by OnEditkeySettings or OnDeletekeySettings; OnSiteAdd uses it in Update
        /// mode.
        /// </summary>
        public int m_siteid;
        /// <summary>
        /// Loads the clicked category into the edit inputs and switches to Update mode. It also
        /// empties and hides the site grid so the previous category's sites are no longer shown.
        /// </summary>
        private void OnEditSettings(object obj)
        {


            try
            {
                SiteData pData = (SiteData)obj;
                if (DefaultCategories.CheckDefaultCategory(pData.Name))
                {
                    // Setting the field and raising the event directly has the same effect as the
                    // IsEditable setter.
                    _isEditable = true;
                    OnPropertyChanged("IsEditable");
                }
                else
                {
                    IsEditable = false;
                }
                m_categoryid = pData.ID;
                CategoryName = pData.Name;
                if (pData.IsChecked == "Yes")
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
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "OnEditSettingsInPornViewModel");
            }
        }

        /// <summary>
        /// Checked value from the last category update; EnableCatAllKeyword reads it.
        /// </summary>
        public bool m_bCatEnable = false;
        /// <summary>
        /// Default categories are refused with a message. Otherwise every category whose CategoryID
        /// matches the clicked row is removed, and PornList is rebuilt.
        /// </summary>
        private void OnDeleteSettings(object obj)
        {

            try
            {
                SiteData pData = (SiteData)obj;
                int id = pData.ID;
                if (DefaultCategories.CheckDefaultCategory(pData.Name))
                {
                    MessageWindow objNewWindow = new MessageWindow("Cannot delete default category");
                    objNewWindow.ShowDialog();
                    return;
                }
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == id)
                    {
                        CommonSettings.m_settGUI.lockData.PornSites.RemoveAt(i);
                    }
                }
                LoadCategories();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "OnDeleteSettingsInPornViewModel");
            }
        }

        /// <summary>
        /// Sets Checked on every category to CatEnabled and cascades the same value to every site
        /// in every category. It then rebuilds both lists, the site list only when a category is
        /// chosen. Example: CatEnabled false with two categories holding 3 and 4 sites clears 2
        /// category flags and 7 site flags.
        /// </summary>
        private void OnEnableAll(object obj)
        {
            try
            {
                var count = CommonSettings.m_settGUI.lockData.PornSites.Count;

                if (CatEnabled)
                {
                    for (int i = 0; i < count; i++)
                    {
                        CommonSettings.m_settGUI.lockData.PornSites[i].Checked = true;
                    }
                    EnableAllKeyword();
                    if (m_categoryid > 0)
                    {
                        LoadSiteKeyList(m_categoryid);
                    }
                    LoadCategories();
                }
                else
                {
                    for (int i = 0; i < count; i++)
                    {
                        CommonSettings.m_settGUI.lockData.PornSites[i].Checked = false;
                    }
                    DisableAllKeyword();
                    LoadCategories();
                    if (m_categoryid > 0)
                    {
                        LoadSiteKeyList(m_categoryid);
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "OnEnableAllInPornViewModel");
            }
        }

        /// <summary>
        /// Requests SettingsBaseURI + "GetAmazonCredentials" with the API key and application name
        /// as query parameters. The body is deserialized only when it contains "serviceURL";
        /// otherwise, and on any exception, the default-constructed S3Credentials created first is
        /// returned.
        /// </summary>
        private S3Credentials LoadS3Details()
        {
            S3Credentials objS3Details = new S3Credentials();
            try
            {
                string ServiceURLSetting = CommonSettings.SettingsBaseURI;
                string BeldaZoAPIGetURL = "GetAmazonCredentials";
                string Appname = CommonSettings.ApplicationName;
                string ApiKey = CommonSettings.ApiKey;
                HttpWebRequest webRequest = WebRequest.Create(ServiceURLSetting + BeldaZoAPIGetURL + "?Apikey=" + ApiKey + "&Appname=" + Appname) as HttpWebRequest;
                StreamReader responseReader = new StreamReader(webRequest.GetResponse().GetResponseStream());
                string responseData = responseReader.ReadToEnd();
                if (responseData.Contains("serviceURL"))
                {
                    System.Web.Script.Serialization.JavaScriptSerializer js = new System.Web.Script.Serialization.JavaScriptSerializer();
                    objS3Details = js.Deserialize<S3Credentials>(responseData);
                }
                return objS3Details;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "LoadS3DetailsInPornViewModel");
                return objS3Details;
            }
        }

        /// <summary>
        /// Returns without a request while the user ID or settingsId is 0 or less. Otherwise it
        /// fetches the settings record, builds an S3 client from LoadS3Details, and when the record
        /// has a positive SettingID downloads the object named by XmlFileName. It then parses that
        /// object into lockData and copies the record's fields onto m_settGUI.
        /// </summary>
        private void LoadBeldaZoData()
        {
            try
            {
                int UserID = CommonSettings.userInfo.userID;
                if (UserID <= 0)
                {
                    return;
                }
                int settingsId = CommonSettings.settingsId;
                if (settingsId > 0)
                {
                    string ServiceURLSetting = CommonSettings.SettingsBaseURI;
                    string BeldaZoAPIGetURL = "GetSettingsObject";
                    string Appname = CommonSettings.ApplicationName;
                    string ApiKey = CommonSettings.ApiKey;
                    HttpWebRequest webRequest = WebRequest.Create(ServiceURLSetting + BeldaZoAPIGetURL + "?appname=" + Appname + "&apikey=" + ApiKey + "&userid=" + UserID + "&settingid=" + settingsId) as HttpWebRequest;
                    StreamReader responseReader = new StreamReader(webRequest.GetResponse().GetResponseStream());
                    string responseData = responseReader.ReadToEnd();
                    SettingsForDB objSettings = new SettingsForDB();
                    Amazon.S3.AmazonS3Config objConfig = new Amazon.S3.AmazonS3Config();
                    S3Credentials objS3 = LoadS3Details();
                    objConfig.ServiceURL = objS3.serviceURL;
                    Amazon.S3.AmazonS3Client objClient = new Amazon.S3.AmazonS3Client(objS3.accessKey, objS3.secretKey, objConfig);
                    // Only a body containing "UserID" is deserialized; otherwise the SettingsForDB
                    // instance created above is the one tested.
                    if (responseData.Contains("UserID"))
                    {
                        System.Web.Script.Serialization.JavaScriptSerializer js = new System.Web.Script.Serialization.JavaScriptSerializer();
                        objSettings = js.Deserialize<SettingsForDB>(responseData);

                    }
                    if ((objSettings != null) & (objSettings.SettingID > 0))
                    {
                        Amazon.S3.Transfer.TransferUtility fileTransferUtility = new
                           Amazon.S3.Transfer.TransferUtility(objClient);
                        Amazon.S3.Model.GetObjectRequest objRequest = new Amazon.S3.Model.GetObjectRequest();
                        objRequest.BucketName = objS3.bucketName;
                        objRequest.Key = objSettings.XmlFileName;
                        Amazon.S3.Model.GetObjectResponse dataFile = objClient.GetObject(objRequest);
                        if (dataFile != null)
                        {
                            // The whole object is copied into memory because LockDataFromStream
                            // takes a byte array rather than a stream.
                            MemoryStream objRes = new MemoryStream();
                            dataFile.ResponseStream.CopyTo(objRes);
                            byte[] fileData = objRes.ToArray();
                            CommonSettings.m_settGUI.lockData = LockDataFromStream(fileData);
                        }
                        CommonSettings.m_settGUI.UserID = objSettings.UserID;
                        CommonSettings.m_settGUI.SettingID = objSettings.SettingID;
                        CommonSettings.m_settGUI.FriendlyName = objSettings.FriendlyName;
                        CommonSettings.m_settGUI.Description = objSettings.Description;
                        CommonSettings.m_settGUI.XmlFileName = objSettings.XmlFileName;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "LoadBeldaZoDataInPornViewModel");
            }
        }

        /// <summary>
        /// Parses the downloaded bytes with BeldaZoData.LoadFromXMLData. On an exception it logs
        /// and returns null, and LoadBeldaZoData assigns that result to lockData as it is.
        /// </summary>
        private BeldaZoData LockDataFromStream(byte[] lockdataStream)
        {
            try
            {
                BeldaZoData dataFromFile = new BeldaZoData();
                dataFromFile = BeldaZoData.LoadFromXMLData(ref lockdataStream);
                return dataFromFile;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "LockDataFromStreamInPornViewModel");
                return null;
            }
        }

        /// <summary>
        /// Opens the clicked category's site list: it records the category, resets the site inputs
        /// to Add mode, rebuilds SiteKeyList and shows the grid.
        /// </summary>
        private void OnEditAllSetting(object obj)
        {
            try
            {
                m_categoryid = ((SiteData)obj).ID;
                EditKeyCaption = "Add";
                SiteName = string.Empty;
                SiteEnableChecked = false;
                LoadSiteKeyList(m_categoryid);
                VisibleKeyGrid = Visibility.Visible;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "OnEditAllSettingInPornViewModel");
            }
        }

        /// <summary>
        /// The new collection is assigned first and rows are added to it afterwards; since it is
        /// observable, the view sees each added row. An ID that matches no category leaves the list
        /// empty. A site with no description item throws, and the list keeps the rows added before
        /// it.
        /// </summary>
        public void LoadSiteKeyList(int Id)
        {
            try
            {
                SiteKeyList = new ObservableCollection<SiteData>();
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == Id)
                    {
                        foreach (Site item in CommonSettings.m_settGUI.lockData.PornSites[i].Sites)
                        {
                            string bValue = string.Empty;
                            if (item.Checked)
                            {
                                bValue = "Yes";
                            }
                            else
                            {
                                bValue = "No";
                            }
                            SiteData pData = new SiteData(item.SiteID, item.Description[0].ItemText, bValue);
                            SiteKeyList.Add(pData);
                        }

                    }
                }

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "LoadSiteKeyListInPornViewModel");
            }
        }

        /// <summary>
        /// Checks every site in every category, but only while CatEnabled is true.
        /// </summary>
        private void EnableAllKeyword()
        {
            try
            {
                if (CatEnabled)
                {

                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                    {
                        var count = CommonSettings.m_settGUI.lockData.PornSites[i].Sites.Count;
                        for (var j = 0; j < count; j++)
                        {
                            CommonSettings.m_settGUI.lockData.PornSites[i].Sites[j].Checked = true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "EnableAllKeywordInPornViewModel");
            }
        }

        /// <summary>
        /// Unchecks every site in every category, but only while CatEnabled is false.
        /// </summary>
        private void DisableAllKeyword()
        {
            try
            {
                if (!CatEnabled)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                    {
                        var count = CommonSettings.m_settGUI.lockData.PornSites[i].Sites.Count;
                        for (var j = 0; j < count; j++)
                        {
                            CommonSettings.m_settGUI.lockData.PornSites[i].Sites[j].Checked = false;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "DisableAllKeywordInPornViewModel");
            }
        }

        /// <summary>
        /// Copies m_bCatEnable onto the Checked flag of every site in category id; categories with
        /// other IDs are left as they are.
        /// </summary>
        private void EnableCatAllKeyword(int id)
        {
            try
            {
                if (m_bCatEnable)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == id)
                        {
                            var count = CommonSettings.m_settGUI.lockData.PornSites[i].Sites.Count;
                            for (var j = 0; j < count; j++)
                            {
                                CommonSettings.m_settGUI.lockData.PornSites[i].Sites[j].Checked = true;
                            }
                        }
                    }
                }
                else
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == id)
                        {
                            var count = CommonSettings.m_settGUI.lockData.PornSites[i].Sites.Count;
                            for (var j = 0; j < count; j++)
                            {
                                CommonSettings.m_settGUI.lockData.PornSites[i].Sites[j].Checked = false;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "EnableCatAllKeywordInPornViewModel");
            }
        }

        /// <summary>
        /// Rebuilds PornList in the current order of the shared list, converting each Checked flag
        /// to "Yes" or "No" as LoadSiteKeyList does for sites.
        /// </summary>
        private void LoadCategories()
        {
            try
            {
                PornList = new ObservableCollection<SiteData>();
                foreach (Category item in CommonSettings.m_settGUI.lockData.PornSites)
                {
                    string bValue = string.Empty;
                    if (item.Checked)
                    {
                        bValue = "Yes";
                    }
                    else
                    {
                        bValue = "No";
                    }
                    SiteData pData = new SiteData(item.CategoryID, item.Description[0].ItemText, bValue);
                    PornList.Add(pData);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, methodName: "LoadCategoriesInPornViewModel");
            }
        }

        #region "INotifyPropertyChanged"
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Every setter in this class passes its property name as a literal string, so renaming a
        /// property means changing that string too.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Assigns and notifies only when object.Equals finds a different value, and returns
        /// whether it did; CallerMemberName supplies the property name. The setters above do not
        /// use it and notify even when the value is unchanged.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value)) return false;
            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
        #endregion
    }
}
