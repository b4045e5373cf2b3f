/*
 * Keeps the state of an admin screen for blocking categories and their keywords, and changes the
 * shared CommonSettings.m_settGUI.lockData.Blocked list in place. Each Category in that list holds
 * a Sites list. The view model turns the categories into SiteList rows, and the sites of the
 * selected category into SiteKeyList rows, as SiteData items with "Yes"/"No" status text, and
 * rebuilds these collections after each change. Commands created in the constructor add, update,
 * delete and bulk-toggle entries. The EditCaption and EditKeyCaption captions choose between the
 * create and update paths, and m_categoryid and m_siteid carry the selected item from an edit
 * command to the next save. Each handler logs exceptions through ErrorAnalytics and does not
 * rethrow them.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Web.Script.Serialization;
using System.Windows;
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZoTree;
using LorroRen;
using LorroRen.Common;
using LorroRen.Model;
using BeldaZo.Model;
using BeldaZo.Views.Admin;

namespace BeldaZo.ViewModel.Admin
{
    /// <summary>
    /// Raises PropertyChanged by hand: each property setter notifies on every assignment, even when
    /// the new value equals the old one, so bindings refresh each time a handler resets an input.
    /// </summary>
    public class BlockingViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Caption of the keyword save button, which also acts as a mode flag: OnSiteAdd creates a
        /// keyword when it is exactly "Add" and updates the m_siteid keyword for any other value.
        /// </summary>
        private string _EditKeyCaption;
        private bool _EditKey;

        /// <summary>
        /// Hidden at construction and while a category is being edited; OnEditAllSetting makes it
        /// Visible once SiteKeyList has been filled.
        /// </summary>
        private System.Windows.Visibility _VisibleKeyGrid;

        /// <summary>
        /// One row per category in lockData.Blocked, in list order; LoadCategories replaces it with
        /// a new collection instead of editing it.
        /// </summary>
        private ObservableCollection<SiteData> _lstSites;

        /// <summary>
        /// Rows for the keywords of the category passed to LoadSiteKeyList, normally m_categoryid;
        /// OnEditSettings resets it to an empty collection.
        /// </summary>
        private ObservableCollection<SiteData> _SiteKeyList;

        /// <summary>
        /// CatEnabled is read by OnEnableAll, EnableAllKeyword and DisableAllKeyword;
        /// KeywordEnabled is read only by OnEnableAllSites.
        /// </summary>
        private bool _CatEnabled;
        private bool _KeywordEnabled;

        private string _SiteName;
        /// <summary>
        /// Public backing fields; OnEditSettings writes _isEditable directly and raises the
        /// IsEditable notification itself.
        /// </summary>
        public string _CategoryName;

        public bool _isEditable;
        private string _EditCaption;
        private bool _SiteEnableChecked;
        private bool _EnableChecked;
        /// <summary>
        /// ID of the category opened for editing; it stays 0 until OnEditSettings or
        /// OnEditAllSetting sets it, and the "&gt; 0" checks skip keyword reloads while nothing is
        /// selected.
        /// </summary>
        public int m_categoryid;
        /// <summary>
        /// Keyword ID taken from the row handed to OnEditkeySettings or OnDeletekeySettings; the
        /// update path of OnSiteAdd looks this ID up inside category m_categoryid.
        /// </summary>
        public int m_siteid;
        /// <summary>
        /// Set by the update path of OnCategoryAdd from the saved category state and then read by
        /// EnableCatAllKeyword to push that state down to the category's keywords.
        /// </summary>
        public bool m_bCatEnable;
      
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

        public System.Windows.Visibility VisibleKeyGrid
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

        public ObservableCollection<SiteData> SiteList
        {
            get
            {
                return _lstSites;
            }
            set
            {
                _lstSites = value;
                OnPropertyChanged("SiteList");
            }
        }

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
        /// Command objects bound by the view; each is assigned once in the constructor, and the
        /// handlers that read the parameter cast it to SiteData.
        /// </summary>
        public RelayCommand<object> CategoryAdd { get; set; }

        public RelayCommand<object> EditSettings { get; set; }
        public RelayCommand<object> DeleteSettings { get; set; }
        
        public RelayCommand<object> EditAll { get; set; }

        public RelayCommand<object> EditKeySettings { get; set; }
        public RelayCommand<object> DeleteKeySettings { get; set; }

        public RelayCommand<object> SiteAdd { get; set; }

        public RelayCommand<object> EnableAllSites { get; set; }

        /// <summary>
        /// OnEnableAll reads the current value to decide whether every category and every keyword
        /// becomes checked or unchecked.
        /// </summary>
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

        /// <summary>
        /// OnEnableAllSites reads the current value to check or uncheck every keyword of category
        /// m_categoryid.
        /// </summary>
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

        public RelayCommand<object> EnableAll { get; set; }

        /// <summary>
        /// Keyword text input; OnEditkeySettings fills it from a row, and OnSiteAdd clears it after
        /// a successful save.
        /// </summary>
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
        /// Category name input; OnSiteAdd is not involved, only OnCategoryAdd reads it, and it is
        /// cleared after either save path.
        /// </summary>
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
        /// OnEditSettings sets this true when DefaultCategories.CheckDefaultCategory accepts the
        /// selected name and false otherwise.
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
        /// Checked state given to a new keyword or written to the edited one; reset to false after
        /// each keyword save.
        /// </summary>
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
        /// Checked state given to a new category or written to the edited one; in update mode it
        /// also decides, through m_bCatEnable, whether the category's keywords are checked.
        /// </summary>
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
        /// Starts both editors in "Add" mode and fills SiteList before the commands exist. lockData
        /// must already be loaded: otherwise LoadCategories logs the error and SiteList stays
        /// empty.
        /// </summary>
        public BlockingViewModel()
        {
            try
            {
                EditCaption = "Add";
                EditKeyCaption = "Add";
                EditKey = false;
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
                EnableAllSites = new RelayCommand<object>(OnEnableAllSites);
            }
            catch (Exception ex)
            {
                // An exception here leaves any command after the failing line unassigned.
                ErrorAnalytics.ErrorLogAnalytics(ex, "BlockingViewModel");
            }

        }

        /// <summary>
        /// Sets Checked on every site of each category whose ID equals m_categoryid to the value of
        /// KeywordEnabled; the two branches differ only in that value. With no category selected
        /// (m_categoryid &lt;= 0) nothing changes.
        /// </summary>
        private void OnEnableAllSites(object obj)
        {
            try
            {
                if (m_categoryid > 0)
                {
                    if (KeywordEnabled)
                    {
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                        {
                            if (CommonSettings.m_settGUI.lockData.Blocked[i].CategoryID == m_categoryid)
                            {
                                int iCount = CommonSettings.m_settGUI.lockData.Blocked[i].Sites.Count;
                                for (int j = 0; j < iCount; j++)
                                {
                                    CommonSettings.m_settGUI.lockData.Blocked[i].Sites[j].Checked = true;
                                }
                            }
                        }
                    }
                    else
                    {
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                        {
                            if (CommonSettings.m_settGUI.lockData.Blocked[i].CategoryID == m_categoryid)
                            {
                                int iCount = CommonSettings.m_settGUI.lockData.Blocked[i].Sites.Count;
                                for (int j = 0; j < iCount; j++)
                                {
                                    CommonSettings.m_settGUI.lockData.Blocked[i].Sites[j].Checked = false;
                                }
                            }
                        }
                    }
                    // Rebuilds SiteKeyList so the grid shows the new Yes/No text, because the rows
                    // are copies of lockData and do not follow it.
                    LoadSiteKeyList(m_categoryid);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEnableAllSitesInBlockingViewModel");
            }
        }

        /// <summary>
        /// Sets every category's Checked to CatEnabled, then cascades the same state to every
        /// keyword and rebuilds SiteList and, if a category is selected, SiteKeyList. The branches
        /// reload in a different order, but both reload from the already updated lockData.
        /// </summary>
        private void OnEnableAll(object obj)
        {
            try
            {
                // The count is read once; neither branch adds to or removes from Blocked.
                int icount = CommonSettings.m_settGUI.lockData.Blocked.Count;
                if (CatEnabled)
                {
                    for (int i = 0; i < icount; i++)
                    {
                        CommonSettings.m_settGUI.lockData.Blocked[i].Checked = true;
                    }

                  
                    // EnableAllKeyword checks CatEnabled again, which is true in this branch, so
                    // every site of every category becomes checked.
                    EnableAllKeyword();
                    if (m_categoryid > 0)
                    {
                        LoadSiteKeyList(m_categoryid);
                    }
                    LoadCategories();
                }
                else
                {
                    for (int i = 0; i < icount; i++)
                    {
                        CommonSettings.m_settGUI.lockData.Blocked[i].Checked = false;
                    }
                    LoadCategories();
                    // DisableAllKeyword runs only because CatEnabled is false here, and it
                    // unchecks every site of every category.
                    DisableAllKeyword();
                    if (m_categoryid > 0)
                    {
                        LoadSiteKeyList(m_categoryid);
                    }
                }

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEnableAllInBlockingViewModel");
            }
        }

        /// <summary>
        /// Unchecks every site in every category, but only while CatEnabled is false; with
        /// CatEnabled true it does nothing.
        /// </summary>
        private void DisableAllKeyword()
        {
            try
            {
                if (!CatEnabled)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                    {
                        int iCount = CommonSettings.m_settGUI.lockData.Blocked[i].Sites.Count;
                        for (int j = 0; j < iCount; j++)
                        {
                            CommonSettings.m_settGUI.lockData.Blocked[i].Sites[j].Checked = false;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "DisableAllKeywordInBlockingViewModel");
            }
        }

        /// <summary>
        /// Checks every site in every category, but only while CatEnabled is true; with CatEnabled
        /// false it does nothing.
        /// </summary>
        private void EnableAllKeyword()
        {
            try
            {
                if (CatEnabled)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                    {
                        int iCount = CommonSettings.m_settGUI.lockData.Blocked[i].Sites.Count;
                        for (int j = 0; j < iCount; j++)
                        {
                            CommonSettings.m_settGUI.lockData.Blocked[i].Sites[j].Checked = true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "EnableAllKeywordInBlockingViewModel");
            }
        }

        /// <summary>
        /// Sets every site of each category with this ID to m_bCatEnable, so the caller must set
        /// that field first. For example, if category 3 is saved unchecked, m_bCatEnable is false
        /// and all of its keywords become unchecked.
        /// </summary>
        private void EnableCatAllKeyword(int id)
        {
            try
            {
                if (m_bCatEnable)
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Blocked[i].CategoryID == id)
                        {
                            int iCount = CommonSettings.m_settGUI.lockData.Blocked[i].Sites.Count;
                            for (int j = 0; j < iCount; j++)
                            {
                                CommonSettings.m_settGUI.lockData.Blocked[i].Sites[j].Checked = true;
                            }
                        }
                    }
                }
                else
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Blocked[i].CategoryID == id)
                        {
                            int iCount = CommonSettings.m_settGUI.lockData.Blocked[i].Sites.Count;
                            for (int j = 0; j < iCount; j++)
                            {
                                CommonSettings.m_settGUI.lockData.Blocked[i].Sites[j].Checked = false;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "EnableCatAllKeywordInBlockingViewModel");
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Sends a GET to SettingsBaseURI + "GetAmazonCredentials" with the Apikey and Appname
        /// query values and reads the whole body as text. Never returns null: on a failed request
        /// or an unexpected body the caller gets the default-constructed S3Credentials.
        /// </summary>
        private S3Credentials LoadS3Details()
        {
            S3Credentials oS3 = new S3Credentials();
            try
            {
                var sURI = CommonSettings.SettingsBaseURI;
                var sAppName = "GetAmazonCredentials";
                var appName = CommonSettings.ApplicationName;
                var ApiKey = CommonSettings.ApiKey;
                var request = (HttpWebRequest)WebRequest.Create(sURI + sAppName + "?Apikey=" + ApiKey + "&Appname=" + appName);
                var response = request.GetResponse();
                var stream = response.GetResponseStream();
                var sreader = new StreamReader(stream);
                var sdata = sreader.ReadToEnd();
                // Bodies without the text "serviceURL" are not deserialized, so for example an
                // error message body leaves oS3 at its defaults.
                if (sdata.Contains("serviceURL"))
                {
                    JavaScriptSerializer j = new JavaScriptSerializer();
                    oS3 = j.Deserialize<S3Credentials>(sdata);
                }
                return oS3;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadS3DetailsInBlockingViewModel");
                return oS3;
            }
        }

        /// <summary>
        /// Turns a byte array into BeldaZoData through LoadFromXMLData; on a parse failure it logs
        /// and returns null, so callers must check for null.
        /// </summary>
        private BeldaZoData LockDataFromStream(byte[] lockdataStream)
        {
            try
            {
                return BeldaZoData.LoadFromXMLData(ref lockdataStream);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LockDataFromStreamInBlockingViewModel");
                return null;
            }
        }

        /// <summary>
        /// Creates or updates a keyword in category m_categoryid, depending on EditKeyCaption, then
        /// reloads SiteKeyList and clears the inputs. Only the create path checks for an empty or
        /// duplicate name.
        /// </summary>
        private void OnSiteAdd(object obj)
        {
            try
            {
                if (EditKeyCaption == "Add")
                {
                    var keyname = SiteName;
                    if (string.IsNullOrEmpty(keyname))
                    {
                        MessageWindow oMessageWind = new MessageWindow(Resources.Please_enter_name_of_keyword);
                        oMessageWind.ShowDialog();
                        return;
                    }
                    // Duplicates are checked against the displayed SiteKeyList using ordinal,
                    // case-sensitive ==, so "News" and "news" can both be added.
                    foreach (var i in SiteKeyList)
                    {
                        if (i.Name == keyname)
                        {
                            MessageWindow oMessageWind = new MessageWindow(Resources.Keyword_already_exist0);
                            oMessageWind.ShowDialog();
                            return;
                        }
                    }

                    Category oCat = new Category();
                    // The new Category above is replaced by the lookup result; if no category has
                    // ID m_categoryid, oCat is null, the next access throws, and the error is
                    // logged with nothing added.
                    oCat = FindCategory(m_categoryid);

                    Site oSite = new Site();
                    // The new ID comes from the category itself, so keyword IDs are allocated per
                    // category.
                    oSite.SiteID = oCat.GetNextSiteID();
                    // The keyword text goes into the first Description item, which LoadSiteKeyList
                    // and the update path read back as Description[0].
                    oSite.Description.Add(new Descriptionitem(1, keyname));
                    oSite.Checked = SiteEnableChecked;
                    oCat.Sites.Add(oSite);
                    LoadSiteKeyList(m_categoryid);
                    SiteName = string.Empty;
                    SiteEnableChecked = false;
                }
                else
                {
                    // Update path: writes SiteName and SiteEnableChecked onto the site whose ID is
                    // m_siteid, as set by OnEditkeySettings, without the empty or duplicate checks
                    // of the create path.
                    var keyname = SiteName;
                    var status = SiteEnableChecked;
                    var icount = CommonSettings.m_settGUI.lockData.Blocked.Count;
                    for (int i = 0; i < icount; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Blocked[i].CategoryID == m_categoryid)
                        {
                            var cat = CommonSettings.m_settGUI.lockData.Blocked[i];
                            var isitecount = cat.Sites.Count;
                            for (int j = 0; j < isitecount; j++)
                            {
                                if (cat.Sites[j].SiteID == m_siteid)
                                {
                                    CommonSettings.m_settGUI.lockData.Blocked[i].Sites[j].Description[0].ItemText = keyname;
                                    CommonSettings.m_settGUI.lockData.Blocked[i].Sites[j].Checked = status;
                                    // The break leaves only the inner loop; the outer loop still
                                    // scans the remaining categories.
                                    break;
                                }
                            }
                        }
                    }
                    LoadSiteKeyList(m_categoryid);
                    SiteName = string.Empty;
                    SiteEnableChecked = false;
                    // Returns the keyword editor to create mode, so the next save adds a new
                    // keyword.
                    EditKeyCaption = "Add";
                }


            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnSiteAddInBlockingViewModel");
            }
        }

        /// <summary>
        /// Linear search that returns the first category with the given ID, or null when none
        /// matches or the list cannot be read.
        /// </summary>
        private Category FindCategory(int id)
        {
            try
            {
                Category oCat = null;
                foreach (Category i in CommonSettings.m_settGUI.lockData.Blocked)
                {
                    if (i.CategoryID == id)
                    {
                        oCat = i;
                        break;
                    }
                }
                return oCat;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "FindCategoryInBlockingViewModel");
                return null;
            }
        }

        /// <summary>
        /// Opens the keyword editor for the category row that was clicked. It stores the row's ID
        /// in m_categoryid, which every later keyword command uses, resets the inputs to add mode,
        /// fills SiteKeyList and then shows the grid.
        /// </summary>
        private void OnEditAllSetting(object obj)
        {
            try
            {
                // A parameter that is not a SiteData throws here, and a null parameter throws at
                // .ID; both are logged and nothing changes.
                var objSite = (SiteData)obj;
                var id = objSite.ID;
                m_categoryid = id;
                EditKeyCaption = "Add";
                SiteName = string.Empty;
                SiteEnableChecked = false;
                LoadSiteKeyList(id);
                VisibleKeyGrid = System.Windows.Visibility.Visible;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditAllSettingInBlockingViewModel");
            }
        }

        /// <summary>
        /// Removes the keyword with the row's ID from category m_categoryid and reloads
        /// SiteKeyList. It also overwrites m_siteid with the removed ID.
        /// </summary>
        private void OnDeletekeySettings(object obj)
        {
            try
            {
                var objKey = (SiteData)obj;
                m_siteid = objKey.ID;
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.Blocked[i].CategoryID == m_categoryid)
                    {
                        var cat = CommonSettings.m_settGUI.lockData.Blocked[i];
                        // cat.Sites.Count is read again on each pass, so the bound shrinks after
                        // RemoveAt and j stays in range.
                        for (int j = 0; j < cat.Sites.Count; j++)
                        {
                            if (cat.Sites[j].SiteID == m_siteid)
                            {
                                CommonSettings.m_settGUI.lockData.Blocked[i].Sites.RemoveAt(j); 
                            }
                        }
                    }
                }
                LoadSiteKeyList(m_categoryid);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnDeletekeySettingsInBlockingViewModel");
            }
        }

        /// <summary>
        /// Copies the chosen keyword into the inputs and switches the save button to "Update";
        /// lockData is unchanged until OnSiteAdd runs in update mode with this m_siteid.
        /// </summary>
        private void OnEditkeySettings(object obj)
        {
            try
            {
                var objKey = (SiteData)obj;
                m_siteid = objKey.ID;
                SiteName = objKey.Name;
                // Only the exact text "Yes", as produced by LoadSiteKeyList, counts as checked;
                // any other value gives false.
                if (objKey.IsChecked == "Yes")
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
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditkeySettingsInBlockingViewModel");
            }
        }

        /// <summary>
        /// Deletes the category whose ID matches the row, unless
        /// DefaultCategories.CheckDefaultCategory accepts its name, then reloads SiteList.
        /// m_categoryid and SiteKeyList are left as they were.
        /// </summary>
        private void OnDeleteSettings(object obj)
        {
            try
            {
                var objSite = (SiteData)obj;
                int id = objSite.ID;
                if (DefaultCategories.CheckDefaultCategory(objSite.Name))
                {
                    MessageWindow oMessageWind = new MessageWindow(Resources.Cannot_delete_default_category);
                    oMessageWind.ShowDialog();
                    return;
                }
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.Blocked[i].CategoryID == id)
                    {
                        CommonSettings.m_settGUI.lockData.Blocked.RemoveAt(i);
                    }
                }
                LoadCategories();

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnDeleteSettingsInBlockingViewModel");
            }
        }

        /// <summary>
        /// Loads the clicked category into the category inputs, switches to update mode and closes
        /// the keyword editor. It clears SiteKeyList and hides its grid, and m_categoryid now names
        /// the category that OnCategoryAdd will update.
        /// </summary>
        private void OnEditSettings(object obj)
        {
            try
            {
                var objSite = (SiteData)obj;
                if (DefaultCategories.CheckDefaultCategory(objSite.Name))
                {
                    // Writing the field and raising the notification by hand has the same effect
                    // as the IsEditable setter.
                    _isEditable = true;
                    OnPropertyChanged("IsEditable");
                }
                else
                {
                    IsEditable = false;
                }
                m_categoryid = objSite.ID;
                CategoryName = objSite.Name;

                if (objSite.IsChecked == "Yes")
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
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditSettingsInBlockingViewModel");
            }
        }

        /// <summary>
        /// Creates or updates a category depending on EditCaption. Create checks for an empty or
        /// duplicate name, takes the next ID from lockData.GetNextID and re-sorts Blocked by name.
        /// Update rewrites the name and state of category m_categoryid and cascades the state to
        /// its keywords.
        /// </summary>
        void OnCategoryAdd(object obj)
        {
            try
            {
                if (EditCaption == "Add")
                {

                    var catname = CategoryName;
                    if (string.IsNullOrEmpty(catname))
                    {
                        MessageWindow oMessageWind = new MessageWindow(Resources.Please_enter_name_of_category);
                        oMessageWind.ShowDialog();
                        return;
                    }
                    var status = EnableChecked;

                    // The duplicate check compares with ordinal, case-sensitive == against the
                    // displayed SiteList names.
                    foreach (var i in SiteList)
                    {
                        if (i.Name == catname)
                        {
                            MessageWindow oMessageWind = new MessageWindow(Resources.Category_already_exist);
                            oMessageWind.ShowDialog();
                            return;
                        }
                    }
                    Category cat = new Category();
                    var list = CommonSettings.m_settGUI.lockData.Blocked;

                    cat.CategoryID = CommonSettings.m_settGUI.lockData.GetNextID(list);
                    cat.Description.Add(new Descriptionitem(1, catname));
                    cat.Checked = status;
                    list.Add(cat);
                    // Sorts the shared Blocked list in place, so LoadCategories and any later
                    // reader see categories ordered by CompareCategories rather than by the order
                    // they were added in.
                    list.Sort(this.CompareCategories);
                    LoadCategories();
                    CategoryName = string.Empty;
                    EnableChecked = false;
                }
                else
                {
                  
                    var catname = CategoryName;
                    
                    var status = EnableChecked;
                    
                    for (int j = 0; j < CommonSettings.m_settGUI.lockData.Blocked.Count; j++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Blocked[j].CategoryID == m_categoryid)
                        {
                            CommonSettings.m_settGUI.lockData.Blocked[j].Description[0].ItemText = catname;
                            
                            CommonSettings.m_settGUI.lockData.Blocked[j].Checked = status;
                            
                            // m_bCatEnable records the saved state for EnableCatAllKeyword. If no
                            // category matches m_categoryid, the field keeps its previous value
                            // and the cascade below still runs with it.
                            if (status)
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
                    // Checking a category checks all its keywords and unchecking unchecks them
                    // all, so per-keyword choices in that category are overwritten.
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
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnCategoryAddInBlockingViewModel");
            }
        }

        /// <summary>
        /// Comparison used to sort Blocked: it compares the two GetText(-1) strings with
        /// string.CompareTo, which uses the current culture; for example "Games" sorts before
        /// "News". If either text cannot be read, it logs and returns -1.
        /// </summary>
        private int CompareCategories(Category cat1, Category cat2)
        {
            try
            {
                var firstCat = cat1.GetText(-1);
                var secondCat = cat2.GetText(-1);

                return firstCat.CompareTo(secondCat);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "CompareCategoriesInBlockingViewModel");
                return -1;
            }
        }

        /// <summary>
        /// Replaces SiteList with a new collection, which notifies the view once, then adds one row
        /// per category with its ID, first description text and "Yes" or "No". A category without a
        /// description item throws; the error is logged and SiteList keeps only the rows added
        /// before it.
        /// </summary>
        private void LoadCategories()
        {
            try
            {
                SiteList = new ObservableCollection<SiteData>();


                foreach (var i in CommonSettings.m_settGUI.lockData.Blocked)
                {
                    string statusText = string.Empty;
                    if (i.Checked)
                    {
                        statusText = "Yes";
                    }
                    else
                    {
                        statusText = "No";
                    }
                    var oSite = new SiteData(i.CategoryID, i.Description[0].ItemText, statusText);
                    SiteList.Add(oSite);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadCategoriesInBlockingViewModel");
            }
        }

        /// <summary>
        /// Rebuilds SiteKeyList from the sites of each category whose ID equals Id, using the same
        /// row format as LoadCategories. An Id that matches no category leaves an empty list, and a
        /// site without a description item stops the fill with the error logged.
        /// </summary>
        public void LoadSiteKeyList(int Id)
        {
            try
            {
                SiteKeyList = new ObservableCollection<SiteData>();
                for (int j = 0; j < CommonSettings.m_settGUI.lockData.Blocked.Count; j++)
                {
                    if (CommonSettings.m_settGUI.lockData.Blocked[j].CategoryID == Id)
                    {
                        foreach (var i in CommonSettings.m_settGUI.lockData.Blocked[j].Sites)
                        {
                            string statusText = string.Empty;
                            if (i.Checked)
                            {
                                statusText = "Yes";
                            }
                            else
                            {
                                statusText = "No";
                            }
                            SiteData onewSite = new SiteData(i.SiteID, i.Description[0].ItemText, statusText);
                            SiteKeyList.Add(onewSite);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadSiteKeyListInBlockingViewModel");
            }
        }

        /// <summary>
        /// Does nothing while no view has subscribed; otherwise it raises the event with the given
        /// property name.
        /// </summary>
        void OnPropertyChanged(string propertyName)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Stores the value and notifies only when object.Equals reports a change, returning
        /// whether it did. CallerMemberName fills in the name of the calling property, so a call
        /// from the SiteName setter would raise "SiteName".
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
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
