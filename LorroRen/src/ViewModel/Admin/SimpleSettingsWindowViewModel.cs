/*
 * Backs an admin settings window that shows four category lists (blocked, porn, whitelist and
 * application), built from the shared CommonSettings.m_settGUI.lockData tree. From these lists the
 * user can switch categories on or off, add keywords and open a keyword dialog. Each list row is a
 * SiteData that holds an ID, the first description text and a "Yes"/"No" state string, and each
 * command receives such a row as its parameter and casts it back. Toggling writes the category's
 * Checked flag into lockData and stores the new state in m_bCatEnable, and an EnableCatAll method
 * then reads that field to cascade the flag to the category's sites, so the field must be set
 * before the cascade runs. A keyword dialog gets the category and its keyword list through
 * CommonSettings statics, and the list is read back after the modal window closes.
 */
using BeldaZo.Common;
using BeldaZo.Model;
using BeldaZo.Views.Admin;
using BeldaZoTree;
using LorroRen.Common;
using LorroRen.Views.Admin;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace BeldaZo.ViewModel.Admin
{
    /// <summary>
    /// Implements INotifyPropertyChanged so bound views refresh whenever one of the list properties
    /// is replaced with a new collection.
    /// </summary>
    public class SimpleSettingsWindowViewModel : INotifyPropertyChanged
    {

        #region Private variable used in ViewModel
        /// <summary>
        /// Hand-off between the toggle handlers and the EnableCatAllKeyword methods: true means the
        /// category was just turned on. It is a field, not a parameter, so each cascade acts on
        /// whatever the most recent toggle wrote here.
        /// </summary>
        public Boolean m_bCatEnable;
        #endregion
        /// <summary>
        /// NotifyPropertyChanged Event to raise the event about any change
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
     
        /// <summary>
        /// OnPropertyChanged event to notify the change to raise the event
        /// </summary>
        /// <param name="propertyName"></param>
        private void OnPropertyChanged(string propertyName)
        {
            // Raising the event with no subscribers would throw a NullReferenceException, so
            // notification is skipped when nothing is bound.
            if (PropertyChanged != null)  //To check that we have an event listener
            { PropertyChanged(this, new PropertyChangedEventArgs(propertyName)); }
        }

        #region MVVM Commands
        /// <summary>
        /// Each command is assigned once in the constructor. These auto-properties raise no
        /// PropertyChanged, so a view bound to one would not notice if it were replaced later.
        /// </summary>
        public GalaSoft.MvvmLight.Command.RelayCommand<object> EditSettings
        {
            get;
            set;
        }

        public GalaSoft.MvvmLight.Command.RelayCommand<object> ViewKeywordsForPorn
        {
            get;
            set;
        }

        public GalaSoft.MvvmLight.Command.RelayCommand<object> ViewKeywordsForApps
        {
            get;
            set;
        }

        public GalaSoft.MvvmLight.Command.RelayCommand<object> ViewKeywordsForWhiteList
        {
            get;
            set;
        }

        public GalaSoft.MvvmLight.Command.RelayCommand<object> EditSettingsForWhitelist
        {
            get;
            set;
        }

        public GalaSoft.MvvmLight.Command.RelayCommand<object> EditSettingsForApplication
        {
            get;
            set;
        }

        public GalaSoft.MvvmLight.Command.RelayCommand<object> SiteAdd
        {
            get;
            set;
        }

        public GalaSoft.MvvmLight.Command.RelayCommand<object> SiteAddForWhiteList
        {
            get;
            set;
        }

        public GalaSoft.MvvmLight.Command.RelayCommand<object> SiteAddForApplication
        {
            get;
            set;
        }

        public GalaSoft.MvvmLight.Command.RelayCommand<object> ViewKeywordsForBlocking
        {
            get;
            set;
        }
        #endregion

        /// <summary>
        /// constructor
        /// </summary>
        public SimpleSettingsWindowViewModel()
        {

            try
            {
                // The lists are loaded before the commands are created. Each loader catches and
                // logs its own exceptions, so a failure in one list leaves that list partly filled
                // but does not stop the later loaders or the command setup.
                LoadCategories();
                LoadCategoriesForPorn();
                LoadWhiteList();
                LoadApplicationList();
                // Every command expects the clicked SiteData row as its object parameter. The
                // handlers cast it directly, so any other parameter type throws inside the handler
                // and is caught there.
                EditSettings = new GalaSoft.MvvmLight.Command.RelayCommand<object>(OnEditSettings);
                ViewKeywordsForPorn = new GalaSoft.MvvmLight.Command.RelayCommand<object>(OnViewSettingsForPorn);
                ViewKeywordsForApps = new GalaSoft.MvvmLight.Command.RelayCommand<object>(OnViewSettingsForApps);
                ViewKeywordsForWhiteList = new GalaSoft.MvvmLight.Command.RelayCommand<object>(OnViewSettingsForWhiteList);
                SiteAdd = new GalaSoft.MvvmLight.Command.RelayCommand<object>(OnSiteAdd);
                SiteAddForWhiteList = new GalaSoft.MvvmLight.Command.RelayCommand<object>(OnSiteAddForWhiteList);
                EditSettingsForWhitelist = new GalaSoft.MvvmLight.Command.RelayCommand<object>(OnEditSettingsForWhiteList);
                EditSettingsForApplication = new GalaSoft.MvvmLight.Command.RelayCommand<object>(OnEditSettingsForApplication);
                SiteAddForApplication = new GalaSoft.MvvmLight.Command.RelayCommand<object>(OnSiteAddForApplication);
                ViewKeywordsForBlocking = new GalaSoft.MvvmLight.Command.RelayCommand<object>(OnViewSettingsForBlocking);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// To load keyword window for blocking
        /// </summary>
        private void OnViewSettingsForBlocking(object obj)
        {
            try
            {
                // The row's ID is the category ID used to pick the keyword set shown in the
                // dialog.
                SiteData lstItem = (SiteData)obj;
                // Refreshes SiteKeyListForBlocking from lockData.Blocked for this category, so the
                // dialog starts from the current keywords.
                LoadSiteKeyList(lstItem.ID);
                CommonSettings.CategoryId = lstItem.ID;
                // Together with CategoryId, this string tells the shared KeywordsDetails window
                // which keyword set it is handling. The four view handlers differ only in this
                // string, the loader they call and the list they pass.
                CommonSettings.WhichPopUp = "BlockingKeyword";
                CommonSettings.SiteKeyList = SiteKeyListForBlocking;
                KeywordsDetails keyWordsDetails = new KeywordsDetails();
                // ShowDialog blocks until the window closes, so the read-back on the next line
                // sees CommonSettings.SiteKeyList as the dialog left it.
                keyWordsDetails.ShowDialog();
                // Assigning through the setter raises PropertyChanged, so bound views pick up the
                // returned list even if it is a different instance.
                SiteKeyListForBlocking = CommonSettings.SiteKeyList;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// To load keyword window for whitelist
        /// </summary>
        private void OnViewSettingsForWhiteList(object obj)
        {
            try
            {
                SiteData lstItem = (SiteData)obj;
                // Same flow as the blocking dialog, but the keywords come from lockData.WhiteList
                // for this category.
                LoadSiteKeyListForWhiteList(lstItem.ID);
                CommonSettings.CategoryId = lstItem.ID;
                CommonSettings.WhichPopUp = "WhiteListKeyword";
                CommonSettings.SiteKeyList = SiteKeyListForWhiteList;
                KeywordsDetails keyWordsDetails = new KeywordsDetails();
                keyWordsDetails.ShowDialog();
                // Whatever the dialog left in CommonSettings.SiteKeyList becomes the whitelist
                // keyword list.
                SiteKeyListForWhiteList = CommonSettings.SiteKeyList;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// To load keyword window for applications
        /// </summary>
        private void OnViewSettingsForApps(object obj)
        {
            try
            {
                SiteData lstItem = (SiteData)obj;
                // Same flow as the blocking dialog, with keywords read from lockData.Programs and
                // the "AppsKeywords" marker.
                LoadSiteKeyListForApplication(lstItem.ID);
                CommonSettings.CategoryId = lstItem.ID;
                CommonSettings.WhichPopUp = "AppsKeywords";
                CommonSettings.SiteKeyList = SiteKeyListForApplication;
                KeywordsDetails keyWordsDetails = new KeywordsDetails();
                keyWordsDetails.ShowDialog();
                // The read-back replaces the application keyword list and notifies bound views.
                SiteKeyListForApplication = CommonSettings.SiteKeyList;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// To load keyword window for porn
        /// </summary>
        private void OnViewSettingsForPorn(object obj)
        {
            try
            {
                SiteData lstItem = (SiteData)obj;
                // Same flow as the blocking dialog, with keywords read from lockData.PornSites for
                // this category.
                LoadPornSiteKeyList(lstItem.ID);
                CommonSettings.CategoryId = lstItem.ID;
                CommonSettings.WhichPopUp = "PornKeywords";
                CommonSettings.SiteKeyList = SiteKeyListForPorn;
                KeywordsDetails keyWordsDetails = new KeywordsDetails();
                keyWordsDetails.ShowDialog();
                // The read-back replaces the porn keyword list and notifies bound views.
                SiteKeyListForPorn = CommonSettings.SiteKeyList;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// To turn off and on the app settings
        /// </summary>
        private void OnEditSettingsForApplication(object obj)
        {
            try
            {
                SiteData lstItem = (SiteData)obj;
                // The comparison is exact, so only "Yes" counts as on. "No", null or any other
                // text turns the category on. Example: a row with ID 4 showing "Yes" leads to
                // every Programs category with ID 4 getting Checked false, m_bCatEnable false, all
                // of its sites unchecked, and the row showing "No".
                if (lstItem.IsChecked == "Yes")
                {
                    // Every category whose ID matches is updated, not just the first one found.
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == lstItem.ID)
                        {
                            CommonSettings.m_settGUI.lockData.Programs[i].Checked = false;
                        }
                    }
                    m_bCatEnable = false;
                }
                else
                {
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == lstItem.ID)
                        {
                            CommonSettings.m_settGUI.lockData.Programs[i].Checked = true;
                        }
                    }
                    m_bCatEnable = true;
                }
                // Must run after m_bCatEnable is set above, because the cascade reads that field
                // to choose between checking and unchecking every site.
                EnableCatAllKeywordApplication(lstItem.ID);
                // The row's text is updated last. If an exception occurs earlier, the row keeps
                // its old text while lockData may already be partly changed.
                lstItem.IsChecked = m_bCatEnable ? "Yes" : "No";
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditAllSettingInWhiteListViewModel");
            }
        }

        /// <summary>
        /// To turn on and off whitelist settings
        /// </summary>
        private void OnEditSettingsForWhiteList(object obj)
        {
            try
            {
                SiteData lstItem = (SiteData)obj;
                // Same toggle rules as the application handler, applied to lockData.WhiteList:
                // only the exact text "Yes" counts as currently on.
                if (lstItem.IsChecked == "Yes")
                {
                    // Turns off every whitelist category with this ID. The cascade below then
                    // unchecks their sites.
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == lstItem.ID)
                        {
                            CommonSettings.m_settGUI.lockData.WhiteList[i].Checked = false;
                        }
                    }
                    m_bCatEnable = false;
                }
                else
                {
                    // Turns on every whitelist category with this ID. The cascade below then
                    // checks their sites.
                    for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                    {
                        if (CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == lstItem.ID)
                        {
                            CommonSettings.m_settGUI.lockData.WhiteList[i].Checked = true;
                        }
                    }
                    m_bCatEnable = true;
                }
                // Reads m_bCatEnable, so it must follow the assignment in whichever branch ran.
                EnableCatAllKeywordWhiteList(lstItem.ID);
                lstItem.IsChecked = m_bCatEnable ? "Yes" : "No";
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditAllSettingInWhiteListViewModel");
            }
        }

        /// <summary>
        /// To add keyword for application settings
        /// </summary>
        private void OnSiteAddForApplication(object obj)
        {
            try
            {
                // The prompt uses the password input type, so typed text is masked. An empty or
                // null result ends the handler without any change.
                string outPutMsg = PromptDialog.Prompt(LorroRen.Resources.Enter_keyword, "BeldaZo - Home Edition", string.Empty, PromptDialog.InputType.Password);
                if (!string.IsNullOrEmpty(outPutMsg))
                {
                    SiteData lstItem = (SiteData)obj;
                    // Reloads the keyword list from lockData, so the duplicate check below
                    // compares against the current keywords.
                    LoadSiteKeyListForApplication(lstItem.ID);
                    foreach (SiteData txtSite in SiteKeyListForApplication)
                    {
                        // An exact, case-sensitive string comparison, so "Chat" is rejected when
                        // "Chat" exists but accepted when only "chat" exists.
                        if (txtSite.Name == outPutMsg)
                        {
                            MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.Category_already_exist);
                            msgWindow.ShowDialog();
                            return;
                        }
                    }

                    Category packageApp = new Category();
                    // The category the keyword is added to is looked up by the row's ID in the
                    // application settings.
                    packageApp = CommonSettings.FindApplicationCategory(lstItem.ID);
                    Site siteItem = new Site();

                    // The new keyword's ID comes from the target category's own GetNextSiteID.
                    siteItem.SiteID = packageApp.GetNextSiteID();
                    // The keyword text is stored as a single description item. The loaders read
                    // Description[0], so each Site needs at least one entry there.
                    siteItem.Description.Add(new Descriptionitem(1, outPutMsg));

                    // The new keyword takes the category row's state: "No" gives unchecked and
                    // anything else gives checked, which matches what the toggle cascade would
                    // have set.
                    if (lstItem.IsChecked == "No")
                        siteItem.Checked = false;
                    else
                        siteItem.Checked = true;

                    // The change is made directly in the shared lockData tree. The local list is
                    // only a view of it.
                    packageApp.Sites.Add(siteItem);
                    // Reloading after the add makes the bound keyword list show the new entry.
                    LoadSiteKeyListForApplication(lstItem.ID);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnSiteAddInWhiteListViewModel");
            }
        }

        /// <summary>
        /// To add keyword for whitelist settings
        /// </summary>
        private void OnSiteAddForWhiteList(object obj)
        {
            try
            {
                // Same add flow as for applications, targeting whitelist categories. Empty input
                // leaves everything unchanged.
                string outPutMsg = PromptDialog.Prompt(LorroRen.Resources.Enter_keyword, "BeldaZo - Home Edition", string.Empty, PromptDialog.InputType.Password);
                if (!string.IsNullOrEmpty(outPutMsg))
                {
                    SiteData lstItem = (SiteData)obj;
                    // Current whitelist keywords for this category are loaded first for the
                    // duplicate check.
                    LoadSiteKeyListForWhiteList(lstItem.ID);
                    foreach (SiteData txtSite in SiteKeyListForWhiteList)
                    {
                        if (txtSite.Name == outPutMsg)
                        {
                            MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.Category_already_exist);
                            msgWindow.ShowDialog();
                            return;
                        }
                    }

                    Category packageWhiteList = new Category();
                    // The target category is looked up by ID among the whitelist categories.
                    packageWhiteList = CommonSettings.FindWhitelistCategory(lstItem.ID);
                    Site siteItem = new Site();

                    siteItem.SiteID = packageWhiteList.GetNextSiteID();
                    siteItem.Description.Add(new Descriptionitem(1, outPutMsg));

                    // The new keyword's Checked flag follows the row: "No" gives false and any
                    // other text gives true.
                    if (lstItem.IsChecked == "No")
                        siteItem.Checked = false;
                    else
                        siteItem.Checked = true;

                    packageWhiteList.Sites.Add(siteItem);
                    // The reload puts the added keyword into SiteKeyListForWhiteList for the bound
                    // view.
                    LoadSiteKeyListForWhiteList(lstItem.ID);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnSiteAddInWhiteListViewModel");
            }
        }

        /// <summary>
        /// To load the applications
        /// </summary>
        private void LoadApplicationList()
        {
            try
            {
                // A fresh collection assigned through the setter raises PropertyChanged before it
                // is filled. Later Adds are reported by ObservableCollection itself.
                ApplicationList = new ObservableCollection<SiteData>();
                foreach (BeldaZoTree.Category packageApplication in CommonSettings.m_settGUI.lockData.Programs)
                {
                    String sState = string.Empty;
                    // The category's boolean Checked becomes the "Yes"/"No" text that the toggle
                    // handlers later compare against.
                    if (!packageApplication.Checked)
                        sState = "No";
                    else
                        sState = "Yes";

                    // The row name is the first description's text. A category with no description
                    // makes this throw, the catch logs it, and the list keeps only the rows added
                    // so far.
                    SiteData siteData = new SiteData(packageApplication.CategoryID,
                                               packageApplication.Description[0].ItemText, sState);
                    ApplicationList.Add(siteData);

                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadApplicationListInApplicationViewModel");
            }
        }

        /// <summary>
        /// Property for applications
        /// </summary>
        private ObservableCollection<SiteData> _lstApplicationlist;
        /// <summary>
        /// Category rows for the application section, one per entry in lockData.Programs.
        /// </summary>
        public ObservableCollection<SiteData> ApplicationList
        {
            get
            {
                return _lstApplicationlist;
            }
            set
            {
                _lstApplicationlist = value;
                OnPropertyChanged("ApplicationList");
            }
        }

        /// <summary>
        /// Property for keywords in white list
        /// </summary>
        private ObservableCollection<SiteData> _SiteKeyListForWhiteList;
        /// <summary>
        /// Keywords of the whitelist category last loaded or returned from the dialog.
        /// </summary>
        public ObservableCollection<SiteData> SiteKeyListForWhiteList
        {
            get
            {
                return _SiteKeyListForWhiteList;
            }
            set
            {
                _SiteKeyListForWhiteList = value;
                OnPropertyChanged("SiteKeyListForWhiteList");
            }
        }

        /// <summary>
        /// Property for blocking keywords
        /// </summary>
        private ObservableCollection<SiteData> _SiteKeyListForBlocking;
        /// <summary>
        /// Keywords of the blocked category last loaded or returned from the dialog.
        /// </summary>
        public ObservableCollection<SiteData> SiteKeyListForBlocking
        {
            get
            {
                return _SiteKeyListForBlocking;
            }
            set
            {
                _SiteKeyListForBlocking = value;
                OnPropertyChanged("SiteKeyListForBlocking");
            }
        }

        /// <summary>
        /// Property for app keywords
        /// </summary>
        private ObservableCollection<SiteData> _SiteKeyListForApplication;
        /// <summary>
        /// Keywords of the application category last loaded or returned from the dialog.
        /// </summary>
        public ObservableCollection<SiteData> SiteKeyListForApplication
        {
            get
            {
                return _SiteKeyListForApplication;
            }
            set
            {
                _SiteKeyListForApplication = value;
                OnPropertyChanged("SiteKeyListForApplication");
            }
        }

        /// <summary>
        /// Property for porn keywords
        /// </summary>
        private ObservableCollection<SiteData> _SiteKeyListForPorn;
        /// <summary>
        /// Keywords of the porn category last loaded or returned from the dialog.
        /// </summary>
        public ObservableCollection<SiteData> SiteKeyListForPorn
        {
            get
            {
                return _SiteKeyListForPorn;
            }
            set
            {
                _SiteKeyListForPorn = value;
                OnPropertyChanged("SiteKeyListForPorn");
            }
        }

        /// <summary>
        /// Property for site list
        /// </summary>
        private ObservableCollection<SiteData> _lstSites;
        /// <summary>
        /// Category rows for the blocked section, built from lockData.Blocked.
        /// </summary>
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

        /// <summary>
        /// Property for porn list
        /// </summary>
        private ObservableCollection<SiteData> _lstPornSites;
        /// <summary>
        /// Category rows for the porn section, built from lockData.PornSites.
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
        /// Property for white list
        /// </summary>
        private ObservableCollection<SiteData> _lstWhitelist;
        /// <summary>
        /// Category rows for the whitelist section, built from lockData.WhiteList.
        /// </summary>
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
        /// To load whitelist
        /// </summary>
        private void LoadWhiteList()
        {
            try
            {
                // Same row-building rules as LoadApplicationList, applied to lockData.WhiteList.
                WhiteList = new ObservableCollection<SiteData>();
                foreach (BeldaZoTree.Category packageWhiteList in CommonSettings.m_settGUI.lockData.WhiteList)
                {
                    String sState = string.Empty;
                    if (!packageWhiteList.Checked)
                        sState = "No";
                    else
                        sState = "Yes";

                    SiteData siteData = new SiteData(packageWhiteList.CategoryID,
                                               packageWhiteList.Description[0].ItemText, sState);
                    WhiteList.Add(siteData);


                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadWhiteListInWhiteListViewModel");
            }
        }

        /// <summary>
        /// To add keyword in blocking
        /// </summary>
        private void OnSiteAdd(object obj)
        {
            try
            {
                // Shared by porn and normal blocked rows. An empty or null entry ends the handler
                // before the row is inspected.
                string outPutMsg = PromptDialog.Prompt(LorroRen.Resources.Enter_keyword, "BeldaZo - Home Edition", string.Empty, PromptDialog.InputType.Password);
                if (!string.IsNullOrEmpty(outPutMsg))
                {
                    SiteData lstItem = (SiteData)obj;
                    // The row carries no marker of its kind, so porn and normal blocked categories
                    // are told apart by name through CheckIsPorn. A name match sends the keyword
                    // to lockData.PornSites, otherwise it goes to lockData.Blocked.
                    if (!CheckIsPorn(lstItem.Name))
                    {
                        LoadSiteKeyList(lstItem.ID);
                        // An exact match against the blocked keywords shows a message and adds
                        // nothing.
                        foreach (SiteData txtSite in SiteKeyListForBlocking)
                        {
                            if (txtSite.Name == outPutMsg)
                            {
                                MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.Keyword_already_exist0);
                                msgWindow.ShowDialog();
                                return;
                            }
                        }

                        Category packageBlocked = new Category();
                        // FindCategory returns null when no blocked category has this ID. The next
                        // line then throws, and the catch logs it without adding anything.
                        packageBlocked = FindCategory(lstItem.ID);
                        Site siteItem = new Site();

                        siteItem.SiteID = packageBlocked.GetNextSiteID();
                        siteItem.Description.Add(new Descriptionitem(1, outPutMsg));

                        if (lstItem.IsChecked == "No")
                            siteItem.Checked = false;
                        else
                            siteItem.Checked = true;

                        packageBlocked.Sites.Add(siteItem);
                        // The reload refreshes SiteKeyListForBlocking so the view shows the new
                        // keyword.
                        LoadSiteKeyList(lstItem.ID);
                    }
                    else
                    {
                        if (!string.IsNullOrEmpty(outPutMsg))
                        {
                            // Same add steps as the blocked path, using the porn keyword list for
                            // the duplicate check.
                            LoadPornSiteKeyList(lstItem.ID);
                            foreach (SiteData txtSite in SiteKeyListForPorn)
                            {
                                if (txtSite.Name == outPutMsg)
                                {
                                    MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.Keyword_already_exist0);
                                    msgWindow.ShowDialog();
                                    return;
                                }
                            }

                            Category packagePorn = new Category();
                            // The porn target category is found through CommonSettings rather than
                            // the local FindCategory, which searches only Blocked.
                            packagePorn = CommonSettings.FindPornCategory(lstItem.ID);
                            Site siteItem = new Site();

                            siteItem.SiteID = packagePorn.GetNextSiteID();
                            siteItem.Description.Add(new Descriptionitem(1, outPutMsg));

                            // As in the other add handlers, the new keyword copies the row's
                            // on/off state.
                            if (lstItem.IsChecked == "No")
                                siteItem.Checked = false;
                            else
                                siteItem.Checked = true;

                            packagePorn.Sites.Add(siteItem);
                            LoadPornSiteKeyList(lstItem.ID);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnSiteAddInBlockingViewModel");
            }
        }

        /// <summary>
        /// To load site keys for application
        /// </summary>
        public void LoadSiteKeyListForApplication(int Id)
        {
            try
            {
                // The list is rebuilt from scratch on every call, so callers can reload after any
                // change without clearing it first.
                SiteKeyListForApplication = new ObservableCollection<SiteData>();
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                {
                    // Every category with this ID contributes. If two share an ID their sites are
                    // concatenated, and if none match the list stays empty.
                    if (CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == Id)
                    {
                        foreach (BeldaZoTree.Site lstWhiteSites in CommonSettings.m_settGUI.lockData.Programs[i].Sites)
                        {
                            string sWhiteState = string.Empty;
                            if (lstWhiteSites.Checked)
                                sWhiteState = "Yes";
                            else
                                sWhiteState = "No";

                            // Keyword rows carry the site's SiteID and not the category ID, so the
                            // rows are keyed by keyword.
                            SiteData whitesiteData = new SiteData(lstWhiteSites.SiteID,
                                                             lstWhiteSites.Description[0].ItemText, sWhiteState);
                            SiteKeyListForApplication.Add(whitesiteData);


                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadSiteKeyListInWhiteListViewModel");
            }
        }

        /// <summary>
        /// To load site keys for white list
        /// </summary>
        public void LoadSiteKeyListForWhiteList(int Id)
        {
            try
            {
                // Same rules as the application loader, reading sites from lockData.WhiteList.
                SiteKeyListForWhiteList = new ObservableCollection<SiteData>();
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == Id)
                    {
                        foreach (BeldaZoTree.Site lstWhiteSites in CommonSettings.m_settGUI.lockData.WhiteList[i].Sites)
                        {
                            string sWhiteState = string.Empty;
                            if (lstWhiteSites.Checked)
                                sWhiteState = "Yes";
                            else
                                sWhiteState = "No";

                            // A site with no description throws here, and the list keeps only the
                            // rows built so far.
                            SiteData whitesiteData = new SiteData(lstWhiteSites.SiteID,
                                                             lstWhiteSites.Description[0].ItemText, sWhiteState);
                            SiteKeyListForWhiteList.Add(whitesiteData);


                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadSiteKeyListInWhiteListViewModel");
            }
        }

        /// <summary>
        /// To load keys for porn
        /// </summary>
        public void LoadPornSiteKeyList(int Id)
        {
            try
            {
                // Same rules as the application loader, reading sites from lockData.PornSites.
                SiteKeyListForPorn = new ObservableCollection<SiteData>();
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == Id)
                    {
                        foreach (BeldaZoTree.Site lstPorn in CommonSettings.m_settGUI.lockData.PornSites[i].Sites)
                        {
                            string sState = string.Empty;
                            if (lstPorn.Checked)
                                sState = "Yes";
                            else
                                sState = "No";

                            SiteData siteData = new SiteData(lstPorn.SiteID,
                                                             lstPorn.Description[0].ItemText, sState);
                            SiteKeyListForPorn.Add(siteData);

                        }
                    }
                }


            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadSiteKeyListInPornViewModel");
            }
        }

        /// <summary>
        /// To load site keys for blocking
        /// </summary>
        public void LoadSiteKeyList(int Id)
        {
            try
            {
                // Same rules as the application loader, reading sites from lockData.Blocked.
                SiteKeyListForBlocking = new ObservableCollection<SiteData>();
                for (int i = 0; i < CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                {
                    if (CommonSettings.m_settGUI.lockData.Blocked[i].CategoryID == Id)
                    {
                        foreach (BeldaZoTree.Site lstBlock in CommonSettings.m_settGUI.lockData.Blocked[i].Sites)
                        {
                            string sState = string.Empty;
                            if (lstBlock.Checked)
                                sState = "Yes";
                            else
                                sState = "No";

                            SiteData siteData = new SiteData(lstBlock.SiteID,
                                                             lstBlock.Description[0].ItemText, sState);
                            SiteKeyListForBlocking.Add(siteData);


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
        /// To find category in blocking tab
        /// </summary>
        private BeldaZoTree.Category FindCategory(int id)
        {
            try
            {
                // A linear search that returns the first blocked category with the ID. It returns
                // null when nothing matches, including when Blocked is empty.
                BeldaZoTree.Category category = null;
                foreach (BeldaZoTree.Category pack in CommonSettings.m_settGUI.lockData.Blocked)
                {
                    if (pack.CategoryID == id)
                    {
                        category = pack;
                        break;
                    }
                }
                return category;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "FindCategoryInBlockingViewModel");
                // Null is also returned when the search throws, so callers cannot tell a lookup
                // failure from not-found.
                return null;
            }
        }

        /// <summary>
        /// To enable or disable all keywords of a blocking category
        /// </summary>
        private void EnableCatAllKeyword(int id)
        {
            try
            {
                // The direction comes from m_bCatEnable rather than a parameter, so this must be
                // called after the toggle handler has written that field.
                if (m_bCatEnable)
                {
                    for (int p = 0; p < CommonSettings.m_settGUI.lockData.Blocked.Count; p++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Blocked[p].CategoryID == id)
                        {
                            // Every site's Checked flag is overwritten whatever its earlier state,
                            // so keywords switched individually are reset whenever the category is
                            // toggled.
                            int nCount = CommonSettings.m_settGUI.lockData.Blocked[p].Sites.Count;
                            for (int k = 0; k < nCount; k++)
                            {
                                CommonSettings.m_settGUI.lockData.Blocked[p].Sites[k].Checked = true;
                            }
                        }

                    }
                }
                else
                {
                    for (int p = 0; p < CommonSettings.m_settGUI.lockData.Blocked.Count; p++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Blocked[p].CategoryID == id)
                        {
                            int nCount = CommonSettings.m_settGUI.lockData.Blocked[p].Sites.Count;
                            for (int k = 0; k < nCount; k++)
                            {
                                CommonSettings.m_settGUI.lockData.Blocked[p].Sites[k].Checked = false;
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

        /// <summary>
        /// To check category if is porn.
        /// If the method returns true then category is porn if false category is normal category
        /// </summary>
        private Boolean CheckIsPorn(string CatName)
        {
            try
            {

                Boolean retFlag = false;
                // dx is the last index. An empty PornSites list gives -1, so the loop never runs
                // and the result is false.
                int dx = CommonSettings.m_settGUI.lockData.PornSites.Count - 1;
                for (int i = 0; i <= dx; i++)
                {
                    // The loop continues after a match, and the result is true if any porn
                    // category's first description exactly equals the name. Example: a blocked row
                    // named "Gambling" is treated as porn only if some PornSites category's first
                    // description is also "Gambling".
                    if (CommonSettings.m_settGUI.lockData.PornSites[i].Description[0].ItemText == CatName)
                    {
                        retFlag = true;
                    }
                }
                return retFlag;
            }
            catch (Exception)
            {
                // Any exception, such as a porn category with no description, yields false, so
                // callers treat the row as a normal blocked category.
                return false;
            }
        }


        /// <summary>
        /// To enable or disable all keywords of an application category
        /// </summary>
        private void EnableCatAllKeywordApplication(int id)
        {
            try
            {
                // Same cascade as EnableCatAllKeyword, applied to the sites of matching
                // lockData.Programs categories.
                if (m_bCatEnable)
                {
                    for (int p = 0; p < CommonSettings.m_settGUI.lockData.Programs.Count; p++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Programs[p].CategoryID == id)
                        {
                            // The site count is read once per matching category before it is
                            // overwritten.
                            int nCount = CommonSettings.m_settGUI.lockData.Programs[p].Sites.Count;
                            for (int k = 0; k < nCount; k++)
                            {
                                CommonSettings.m_settGUI.lockData.Programs[p].Sites[k].Checked = true;
                            }
                        }

                    }
                }
                else
                {
                    for (int p = 0; p < CommonSettings.m_settGUI.lockData.Programs.Count; p++)
                    {
                        if (CommonSettings.m_settGUI.lockData.Programs[p].CategoryID == id)
                        {
                            int nCount = CommonSettings.m_settGUI.lockData.Programs[p].Sites.Count;
                            for (int k = 0; k < nCount; k++)
                            {
                                CommonSettings.m_settGUI.lockData.Programs[p].Sites[k].Checked = false;
                            }
                        }

                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "EnableCatAllKeywordInPornViewModel");
            }
        }


        /// <summary>
        /// To enable or disable all keywords of a whitelist category
        /// </summary>
        private void EnableCatAllKeywordWhiteList(int id)
        {
            try
            {
                // Same cascade as EnableCatAllKeyword, applied to the sites of matching
                // lockData.WhiteList categories.
                if (m_bCatEnable)
                {
                    for (int p = 0; p < CommonSettings.m_settGUI.lockData.WhiteList.Count; p++)
                    {
                        if (CommonSettings.m_settGUI.lockData.WhiteList[p].CategoryID == id)
                        {
                            int nCount = CommonSettings.m_settGUI.lockData.WhiteList[p].Sites.Count;
                            for (int k = 0; k < nCount; k++)
                            {
                                CommonSettings.m_settGUI.lockData.WhiteList[p].Sites[k].Checked = true;
                            }
                        }

                    }
                }
                else
                {
                    for (int p = 0; p < CommonSettings.m_settGUI.lockData.WhiteList.Count; p++)
                    {
                        if (CommonSettings.m_settGUI.lockData.WhiteList[p].CategoryID == id)
                        {
                            int nCount = CommonSettings.m_settGUI.lockData.WhiteList[p].Sites.Count;
                            for (int k = 0; k < nCount; k++)
                            {
                                CommonSettings.m_settGUI.lockData.WhiteList[p].Sites[k].Checked = false;
                            }
                        }

                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "EnableCatAllKeywordInPornViewModel");
            }
        }

        /// <summary>
        /// To enable or disable all keywords of a porn category
        /// </summary>
        private void EnableCatAllKeywordPorn(int id)
        {
            try
            {
                // Same cascade as EnableCatAllKeyword, applied to the sites of matching
                // lockData.PornSites categories, and called only from OnEditSettings.
                if (m_bCatEnable)
                {
                    for (int p = 0; p < CommonSettings.m_settGUI.lockData.PornSites.Count; p++)
                    {
                        if (CommonSettings.m_settGUI.lockData.PornSites[p].CategoryID == id)
                        {
                            int nCount = CommonSettings.m_settGUI.lockData.PornSites[p].Sites.Count;
                            for (int k = 0; k < nCount; k++)
                            {
                                CommonSettings.m_settGUI.lockData.PornSites[p].Sites[k].Checked = true;
                            }
                        }

                    }
                }
                else
                {
                    for (int p = 0; p < CommonSettings.m_settGUI.lockData.PornSites.Count; p++)
                    {
                        if (CommonSettings.m_settGUI.lockData.PornSites[p].CategoryID == id)
                        {
                            int nCount = CommonSettings.m_settGUI.lockData.PornSites[p].Sites.Count;
                            for (int k = 0; k < nCount; k++)
                            {
                                CommonSettings.m_settGUI.lockData.PornSites[p].Sites[k].Checked = false;
                            }
                        }

                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "EnableCatAllKeywordInPornViewModel");
            }
        }

        /// <summary>
        /// To turn on and off the settings
        /// </summary>
        private void OnEditSettings(object obj)
        {
            try
            {
                SiteData lstItem = (SiteData)obj;
                // The name check decides which list the toggle writes to: PornSites on a match,
                // otherwise Blocked. Both paths use the row's ID to find the categories.
                if (CheckIsPorn(lstItem.Name))
                {
                    // Only the exact text "Yes" counts as on, so this branch turns the porn
                    // category off and any other state turns it on.
                    if (lstItem.IsChecked == "Yes")
                    {
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                        {

                            if (CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == lstItem.ID)
                            {
                                CommonSettings.m_settGUI.lockData.PornSites[i].Checked = false;
                            }
                        }
                        m_bCatEnable = false;
                    }
                    else
                    {
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                        {
                            if (CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == lstItem.ID)
                            {
                                CommonSettings.m_settGUI.lockData.PornSites[i].Checked = true;
                            }
                        }
                        m_bCatEnable = true;
                    }
                    // Cascades to the porn category's sites after m_bCatEnable has been set in one
                    // of the branches above.
                    EnableCatAllKeywordPorn(lstItem.ID);
                }
                else
                {
                    if (lstItem.IsChecked == "Yes")
                    {
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                        {

                            if (CommonSettings.m_settGUI.lockData.Blocked[i].CategoryID == lstItem.ID)
                            {
                                CommonSettings.m_settGUI.lockData.Blocked[i].Checked = false;
                            }
                        }
                        m_bCatEnable = false;
                        // In both blocked branches IsCatEnabled ends up false. The porn branch
                        // leaves it unchanged.
                        IsCatEnabled = false;
                        OnPropertyChanged("IsCatEnabled");
                    }
                    else
                    {
                        for (int i = 0; i < CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                        {
                            if (CommonSettings.m_settGUI.lockData.Blocked[i].CategoryID == lstItem.ID)
                            {
                                CommonSettings.m_settGUI.lockData.Blocked[i].Checked = true;
                            }
                        }
                        m_bCatEnable = true;
                        IsCatEnabled = false;
                        OnPropertyChanged("IsCatEnabled");
                    }
                    // Cascades to the blocked category's sites, using the m_bCatEnable value just
                    // written.
                    EnableCatAllKeyword(lstItem.ID);

                }
                // A common final step for both paths: the row's text mirrors m_bCatEnable, so the
                // next toggle flips it back.
                lstItem.IsChecked = m_bCatEnable ? "Yes" : "No";
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditSettingsInBlockingViewModel");
            }
        }

        /// <summary>
        /// Property to Enable Cat
        /// </summary>
        private Boolean _IsCatEnabled;
        /// <summary>
        /// A bindable flag. In this class it is only ever set to false, from the blocked branch of
        /// OnEditSettings.
        /// </summary>
        public Boolean IsCatEnabled
        {
            get
            {
                return _IsCatEnabled;
            }
            set
            {
                _IsCatEnabled = value;
                OnPropertyChanged("IsCatEnabled");
            }
        }

        /// <summary>
        /// To load porn categories
        /// </summary>
        private void LoadCategoriesForPorn()
        {
            try
            {
                // Same row-building rules as the other category loaders. The constructor calls
                // this second, after the blocked categories.
                PornList = new ObservableCollection<SiteData>();
                foreach (BeldaZoTree.Category pack in CommonSettings.m_settGUI.lockData.PornSites)
                {
                    String sState = string.Empty;
                    if (!pack.Checked)
                        sState = "No";
                    else
                        sState = "Yes";

                    SiteData siteData = new SiteData(pack.CategoryID,
                                               pack.Description[0].ItemText, sState);
                    PornList.Add(siteData);

                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadCategoriesInPornViewModel");
            }
        }


        /// <summary>
        /// To load the blocking site lists
        /// </summary>
        private void LoadCategories()
        {
            try
            {
                // Called first by the constructor. It fills SiteList, whose rows the
                // blocked-section commands receive.
                SiteList = new ObservableCollection<SiteData>();
                foreach (BeldaZoTree.Category pack in CommonSettings.m_settGUI.lockData.Blocked)
                {
                    String sState = string.Empty;
                    if (!pack.Checked)
                        sState = "No";
                    else
                        sState = "Yes";

                    // A blocked category without a description throws here, and the catch leaves
                    // SiteList holding only the earlier rows.
                    SiteData siteData = new SiteData(pack.CategoryID,
                                               pack.Description[0].ItemText, sState);
                    SiteList.Add(siteData);

                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadCategoriesInBlockingViewModel");
            }
        }

    }
}
