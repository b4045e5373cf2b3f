/*
 * Backs a WPF popup that lists the entries of one category from one of four lists in
 * CommonSettings.m_settGUI.lockData (PornSites, Programs, WhiteList, Blocked) and lets the user
 * edit or delete an entry. The shared string CommonSettings.WhichPopUp picks which list the edit
 * and delete commands work on. Each Update or Delete method changes lockData in place and then
 * calls the matching Load method, which rebuilds SiteKeyList from scratch. The command handlers
 * then copy SiteKeyList back into CommonSettings.SiteKeyList. Editing takes two steps:
 * EditKeySettings loads a row into SiteName, SiteEnableChecked and m_siteid and sets the caption
 * to "Update", and SiteAdd then writes those values back.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using BeldaZo.Common;
using BeldaZo.Model;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using LorroRen.Common;

namespace BeldaZo.ViewModel.Admin
{
    /// <summary>
    /// The edit command and the SiteAdd command share this instance's state: m_siteid, SiteName,
    /// SiteEnableChecked and EditKeyCaption are set by OnEditkeySettings and later read by
    /// OnSiteAdd.
    /// </summary>
    public class KeywordsDetailsViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// The view binds to this collection; the Load methods replace it with a new instance
        /// instead of clearing it.
        /// </summary>
        private ObservableCollection<SiteData> _SiteKeyList;
        private string _SiteName;
        private bool _SiteEnableChecked;
        /// <summary>
        /// A plain public field, so writing it raises no notification; each place that changes it
        /// calls OnPropertyChanged("IsVisible") afterwards.
        /// </summary>
        public Visibility VisibleStatus = Visibility.Hidden;

        /// <summary>
        /// SiteID of the row being edited or deleted; the Update methods search lockData for this
        /// ID, so until a row is chosen they look for an entry with ID 0.
        /// </summary>
        public int m_siteid = 0;
        /// <summary>
        /// Read once from CommonSettings.CategoryId at construction; only DeletePornKeyword
        /// refreshes it, and the other methods use whatever value it holds.
        /// </summary>
        public int m_categoryid = BeldaZo.Common.CommonSettings.CategoryId;

        private string _EditKeyCaption;

        public KeywordsDetailsViewModel()
        {
            // Starts the popup from the collection last stored in CommonSettings; the shared
            // reference is assigned, not a new list.
            SiteKeyList = BeldaZo.Common.CommonSettings.SiteKeyList;
            OnPropertyChanged("SiteKeyList");

            EditKeySettings = new RelayCommand<object>(OnEditkeySettings);
            DeleteKeySettings = new RelayCommand<object>(OnDeletekeySettings);
            SiteAdd = new RelayCommand<object>(OnSiteAdd);

            // "Add" is the state in which OnSiteAdd does nothing, so the form stays inert until a
            // row is chosen for editing.
            EditKeyCaption = "Add";
        }


        /// <summary>
        /// Edit and Delete expect the SiteData row as their parameter and cast it directly, so a
        /// parameter of any other type throws inside the handler.
        /// </summary>
        public RelayCommand<object> EditKeySettings { get; set; }
        public RelayCommand<object> DeleteKeySettings { get; set; }
        public RelayCommand<object> SiteAdd { get; set; }


        public ObservableCollection<SiteData> SiteKeyList
        {
            get { return _SiteKeyList; }
            set
            {
                _SiteKeyList = value;
                this.OnPropertyChanged("SiteKeyList");
            }
        }
        public string SiteName
        {
            get { return _SiteName; }
            set
            {
                _SiteName = value;
                OnPropertyChanged("SiteName");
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
        public string EditKeyCaption
        {
            get { return _EditKeyCaption; }
            set
            {
                _EditKeyCaption = value;
                OnPropertyChanged("EditKeyCaption");
            }
        }

        /// <summary>
        /// Acts only when the caption is not "Add", that is after OnEditkeySettings has set it to
        /// "Update". It then dispatches on an exact, case-sensitive match of WhichPopUp. If no name
        /// matches, lockData is untouched, but SiteKeyList is still copied back.
        /// </summary>
        private void OnSiteAdd(object obj)
        {
            try
            {
                if (EditKeyCaption != "Add")
                {
                    if (BeldaZo.Common.CommonSettings.WhichPopUp == "PornKeywords")
                    {
                        this.UpdatePorn(obj);
                    }
                    else if (BeldaZo.Common.CommonSettings.WhichPopUp == "AppsKeywords")
                    {
                        this.UpdateApps(obj);
                    }
                    else if (BeldaZo.Common.CommonSettings.WhichPopUp == "WhiteListKeyword")
                    {
                        this.UpdateWhiteList(obj);
                    }
                    else if (BeldaZo.Common.CommonSettings.WhichPopUp == "BlockingKeyword")
                    {
                        this.UpdateBlocking(obj);
                    }

                    // Stores the rebuilt list in CommonSettings so that a view model constructed
                    // later starts from it.
                    BeldaZo.Common.CommonSettings.SiteKeyList = SiteKeyList;
                }
            }
            catch (Exception exception)
            {
                ErrorAnalytics.ErrorLogAnalytics(exception, "OnSiteAddInPornViewModel");
            }
        }

        /// <summary>
        /// Finds every category whose CategoryID equals m_categoryid and, inside it, the first site
        /// whose SiteID equals m_siteid. It overwrites that site's text and Checked flag. The break
        /// leaves only the inner loop. Example: with m_categoryid 3 and m_siteid 7, categories with
        /// other IDs are skipped, and in category 3 the first site with ID 7 gets SiteName and
        /// SiteEnableChecked. Exceptions here are caught and discarded without logging.
        /// </summary>
        private void  UpdatePorn(object obj)
        {
            try
            {
                // Form values are read once before the search, so they are applied as they stood
                // when the command ran.
                string name = SiteName;
                bool enable = SiteEnableChecked;

                for (int i = 0; i < BeldaZo.Common.CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                {
                    if (BeldaZo.Common.CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == m_categoryid)
                    {
                        var category = BeldaZo.Common.CommonSettings.m_settGUI.lockData.PornSites[i];

                        for (int j = 0; j < category.Sites.Count; j++)
                        {
                            if (category.Sites[j].SiteID == m_siteid)
                            {
                                // Only the first Description element holds the shown text; if
                                // Description has no elements this line throws, and the empty
                                // catch ends the method before the reload.
                                BeldaZo.Common.CommonSettings.m_settGUI.lockData.PornSites[i].Sites[j].Description[0].ItemText = name;
                                BeldaZo.Common.CommonSettings.m_settGUI.lockData.PornSites[i].Sites[j].Checked = enable;
                                break;
                            }
                        }
                    }
                }

                // Rebuilds the grid from lockData so that the new text and its Yes/No column
                // appear.
                LoadPornSiteKeyList(m_categoryid);

                // Returns the form to Add mode; a further SiteAdd click does nothing until another
                // row is edited.
                SiteName = string.Empty;
                SiteEnableChecked = false;
                EditKeyCaption = "Add";

                // Hides the edit panel; IsVisible is raised by name because VisibleStatus has no
                // notification of its own.
                VisibleStatus = Visibility.Hidden;
                OnPropertyChanged("IsVisible");
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Does the same as UpdatePorn for the Blocked list and reloads through LoadSiteKeyList.
        /// </summary>
        private void UpdateBlocking(object obj)
        {
            try
            {
                string name = SiteName;
                bool enable = SiteEnableChecked;

                for (int i = 0; i < BeldaZo.Common.CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                {
                    if (BeldaZo.Common.CommonSettings.m_settGUI.lockData.Blocked[i].CategoryID == m_categoryid)
                    {
                        var category = BeldaZo.Common.CommonSettings.m_settGUI.lockData.Blocked[i];

                        for (int j = 0; j < category.Sites.Count; j++)
                        {
                            if (category.Sites[j].SiteID == m_siteid)
                            {
                                BeldaZo.Common.CommonSettings.m_settGUI.lockData.Blocked[i].Sites[j].Description[0].ItemText = name;
                                BeldaZo.Common.CommonSettings.m_settGUI.lockData.Blocked[i].Sites[j].Checked = enable;
                                break;
                            }
                        }
                    }
                }

                LoadSiteKeyList(m_categoryid);

                SiteName = string.Empty;
                SiteEnableChecked = false;
                EditKeyCaption = "Add";

                VisibleStatus = Visibility.Hidden;
                OnPropertyChanged("IsVisible");
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Builds a new SiteKeyList from the sites of every Blocked category whose CategoryID
        /// equals Id, in list order. Checked is turned into the text "Yes" or "No", which
        /// OnEditkeySettings later converts back. If no category matches, the list ends up empty.
        /// Assigning the new collection raises SiteKeyList, so bound views switch to it.
        /// </summary>
        public void LoadSiteKeyList(int Id)
        {
            try
            {
                SiteKeyList = new ObservableCollection<SiteData>();
                for (int i = 0; i < BeldaZo.Common.CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                {
                    if (BeldaZo.Common.CommonSettings.m_settGUI.lockData.Blocked[i].CategoryID == Id)
                    {
                        foreach (var item in BeldaZo.Common.CommonSettings.m_settGUI.lockData.Blocked[i].Sites)
                        {
                            string enable = string.Empty;
                            if (item.Checked)
                            {
                                enable = "Yes";
                            }
                            else
                            {
                                enable = "No";
                            }
                            // SiteData carries the site's ID, its first description text and the
                            // Yes/No string.
                            SiteData site = new SiteData(item.SiteID, item.Description[0].ItemText, enable);
                            SiteKeyList.Add(site);
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                // On an exception the new list keeps the rows added before the failure.
                ErrorAnalytics.ErrorLogAnalytics(exception, "LoadSiteKeyListInBlockingViewModel");
                
            }
        }

        /// <summary>
        /// Does the same as UpdatePorn for the WhiteList and reloads through
        /// LoadSiteKeyListForWhiteList.
        /// </summary>
        private void UpdateWhiteList(object obj)
        {
            try
            {
                string name = SiteName;
                bool enable = SiteEnableChecked;

                for (int i = 0; i < BeldaZo.Common.CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                {
                    if (BeldaZo.Common.CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == m_categoryid)
                    {
                        var category = BeldaZo.Common.CommonSettings.m_settGUI.lockData.WhiteList[i];

                        for (int j = 0; j < category.Sites.Count; j++)
                        {
                            if (category.Sites[j].SiteID == m_siteid)
                            {
                                BeldaZo.Common.CommonSettings.m_settGUI.lockData.WhiteList[i].Sites[j].Description[0].ItemText = name;
                                BeldaZo.Common.CommonSettings.m_settGUI.lockData.WhiteList[i].Sites[j].Checked = enable;
                                break;
                            }
                        }
                    }
                }

                LoadSiteKeyListForWhiteList(m_categoryid);

                SiteName = string.Empty;
                SiteEnableChecked = false;
                EditKeyCaption = "Add";

                VisibleStatus = Visibility.Hidden;
                OnPropertyChanged("IsVisible");
            }
            catch (Exception)
            {
            }

        }

        /// <summary>
        /// Does the same as UpdatePorn for the Programs list and reloads through
        /// LoadSiteKeyListForApps.
        /// </summary>
        private void UpdateApps(object obj)
        {
            try
            {
                string name = SiteName;
                bool enable = SiteEnableChecked;

                for (int i = 0; i < BeldaZo.Common.CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                {
                    if (BeldaZo.Common.CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == m_categoryid)
                    {
                        var category = BeldaZo.Common.CommonSettings.m_settGUI.lockData.Programs[i];

                        for (int j = 0; j < category.Sites.Count; j++)
                        {
                            if (category.Sites[j].SiteID == m_siteid)
                            {
                                BeldaZo.Common.CommonSettings.m_settGUI.lockData.Programs[i].Sites[j].Description[0].ItemText = name;
                                BeldaZo.Common.CommonSettings.m_settGUI.lockData.Programs[i].Sites[j].Checked = enable;
                                break;
                            }
                        }
                    }
                }

                LoadSiteKeyListForApps(m_categoryid);

                SiteName = string.Empty;
                SiteEnableChecked = false;
                EditKeyCaption = "Add";

                VisibleStatus = Visibility.Hidden;
                OnPropertyChanged("IsVisible");
            }
            catch (Exception)
            {
            }
        }



        /// <summary>
        /// Casts the row to SiteData and stores its ID in m_siteid, then removes matching sites
        /// from the Blocked categories whose ID equals m_categoryid and reloads the grid.
        /// Exceptions, including a failed cast, are caught and discarded.
        /// </summary>
        private void DeleteBlockingKeyWords(object obj)
        {
            try
            {
                BeldaZo.Model.SiteData dto = (BeldaZo.Model.SiteData)obj;
                // m_siteid is reused as the search key here, the same field that OnSiteAdd reads.
                m_siteid = dto.ID;

                for (int i = 0; i < BeldaZo.Common.CommonSettings.m_settGUI.lockData.Blocked.Count; i++)
                {
                    if (BeldaZo.Common.CommonSettings.m_settGUI.lockData.Blocked[i].CategoryID == m_categoryid)
                    {
                        var category = BeldaZo.Common.CommonSettings.m_settGUI.lockData.Blocked[i];

                        for (int j = 0; j < category.Sites.Count; j++)
                        {
                            if (category.Sites[j].SiteID == m_siteid)
                            {
                                BeldaZo.Common.CommonSettings.m_settGUI.lockData.Blocked[i].Sites.RemoveAt(j);
                            }
                        }
                    }
                }

                LoadSiteKeyList(m_categoryid);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Does the same as DeleteBlockingKeyWords for the WhiteList and reloads through
        /// LoadSiteKeyListForWhiteList.
        /// </summary>
        private void DeleteWhiteList(object obj)
        {
            try
            {
                BeldaZo.Model.SiteData dto = (BeldaZo.Model.SiteData)obj;
                m_siteid = dto.ID;

                for (int i = 0; i < BeldaZo.Common.CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                {
                    if (BeldaZo.Common.CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == m_categoryid)
                    {
                        var category = BeldaZo.Common.CommonSettings.m_settGUI.lockData.WhiteList[i];

                        for (int j = 0; j < category.Sites.Count; j++)
                        {
                            if (category.Sites[j].SiteID == m_siteid)
                            {
                                BeldaZo.Common.CommonSettings.m_settGUI.lockData.WhiteList[i].Sites.RemoveAt(j);
                            }
                        }
                    }
                }

                LoadSiteKeyListForWhiteList(m_categoryid);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Does the same as LoadSiteKeyList, but reads the WhiteList categories.
        /// </summary>
        public void LoadSiteKeyListForWhiteList(int Id)
        {
            try
            {
                SiteKeyList = new ObservableCollection<SiteData>();
                for (int i = 0; i < BeldaZo.Common.CommonSettings.m_settGUI.lockData.WhiteList.Count; i++)
                {
                    if (BeldaZo.Common.CommonSettings.m_settGUI.lockData.WhiteList[i].CategoryID == Id)
                    {
                        foreach (var item in BeldaZo.Common.CommonSettings.m_settGUI.lockData.WhiteList[i].Sites)
                        {
                            string enable = string.Empty;
                            if (item.Checked)
                            {
                                enable = "Yes";
                            }
                            else
                            {
                                enable = "No";
                            }
                            SiteData site = new SiteData(item.SiteID, item.Description[0].ItemText, enable);
                            SiteKeyList.Add(site);
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                ErrorAnalytics.ErrorLogAnalytics(exception, "LoadSiteKeyListInWhiteListViewModel");

            }
        }




        /// <summary>
        /// Routes by WhichPopUp: "PornKeywords" to DeletePornKeyword, "AppsKeywords" to
        /// DeleteKeyword (the Programs list), "WhiteListKeyword" to DeleteWhiteList and
        /// "BlockingKeyword" to DeleteBlockingKeyWords. Each delete method swallows its own
        /// exceptions, so this catch only sees failures in the dispatch or the copy back.
        /// </summary>
        private void OnDeletekeySettings(object obj)
        {
            try
            {

                
                if (BeldaZo.Common.CommonSettings.WhichPopUp == "PornKeywords")
                {
                    this.DeletePornKeyword(obj);
                }
                else if (BeldaZo.Common.CommonSettings.WhichPopUp == "AppsKeywords")
                {
                     this.DeleteKeyword(obj);
                }
                else if (BeldaZo.Common.CommonSettings.WhichPopUp == "WhiteListKeyword")
                {
                    this.DeleteWhiteList(obj);
                }
                else if (BeldaZo.Common.CommonSettings.WhichPopUp == "BlockingKeyword")
                {
                    this.DeleteBlockingKeyWords(obj);
                }

                // Publishes the rebuilt list, or the unchanged one if no name matched, to
                // CommonSettings.
                BeldaZo.Common.CommonSettings.SiteKeyList = SiteKeyList;
            }
            catch (Exception exception)
            {
                ErrorAnalytics.ErrorLogAnalytics(exception, "OnDeletekeySettingsInPornViewModel");

            }
        }

        /// <summary>
        /// Unlike the other delete methods, this one first refreshes m_categoryid from
        /// CommonSettings.CategoryId, so it follows the current category. The new value also stays
        /// in place for later Update calls. It then removes matching PornSites entries and reloads.
        /// </summary>
        private void DeletePornKeyword(object obj)
        {
            try
            {
                BeldaZo.Model.SiteData dto = (BeldaZo.Model.SiteData)obj;
                m_siteid = dto.ID;

                m_categoryid = BeldaZo.Common.CommonSettings.CategoryId;

                for (int i = 0; i < BeldaZo.Common.CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                {
                    if (BeldaZo.Common.CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == m_categoryid)
                    {
                        var category = BeldaZo.Common.CommonSettings.m_settGUI.lockData.PornSites[i];

                        for (int j = 0; j < category.Sites.Count; j++)
                        {
                            if (category.Sites[j].SiteID == m_siteid)
                            {
                                BeldaZo.Common.CommonSettings.m_settGUI.lockData.PornSites[i].Sites.RemoveAt(j);
                            }
                        }
                    }
                }

                LoadPornSiteKeyList(m_categoryid);
            }
            catch (Exception)
            {
            }
        }

        

        /// <summary>
        /// Read-only and backed by VisibleStatus; the view learns of changes only through the
        /// explicit "IsVisible" notifications.
        /// </summary>
        public Visibility IsVisible
        {
            get { return VisibleStatus; }
        }


        
        /// <summary>
        /// Does the same as LoadSiteKeyList, but reads the PornSites categories.
        /// </summary>
        public void LoadPornSiteKeyList(int Id)
        {
            try
            {
                SiteKeyList = new ObservableCollection<SiteData>();
                for (int i = 0; i < BeldaZo.Common.CommonSettings.m_settGUI.lockData.PornSites.Count; i++)
                {
                    if (BeldaZo.Common.CommonSettings.m_settGUI.lockData.PornSites[i].CategoryID == Id)
                    {
                        foreach (var item in BeldaZo.Common.CommonSettings.m_settGUI.lockData.PornSites[i].Sites)
                        {
                            string enable = string.Empty;
                            if (item.Checked)
                            {
                                enable = "Yes";
                            }
                            else
                            {
                                enable = "No";
                            }
                            SiteData site = new SiteData(item.SiteID, item.Description[0].ItemText, enable);
                            SiteKeyList.Add(site);
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                ErrorAnalytics.ErrorLogAnalytics(exception, "LoadSiteKeyListInPornViewModel");

            }
        }


        /// <summary>
        /// Handles "AppsKeywords": removes matching entries from the Programs categories and
        /// reloads through LoadSiteKeyListForApps.
        /// </summary>
        private void DeleteKeyword(object obj)
        {
            try
            {
                BeldaZo.Model.SiteData dto = (BeldaZo.Model.SiteData)obj;
                m_siteid = dto.ID;

                for (int i = 0; i < BeldaZo.Common.CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                {
                    if (BeldaZo.Common.CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == m_categoryid)
                    {
                        var category = BeldaZo.Common.CommonSettings.m_settGUI.lockData.Programs[i];

                        for (int j = 0; j < category.Sites.Count; j++)
                        {
                            if (category.Sites[j].SiteID == m_siteid)
                            {
                                BeldaZo.Common.CommonSettings.m_settGUI.lockData.Programs[i].Sites.RemoveAt(j);
                            }
                        }
                    }
                }

                LoadSiteKeyListForApps(m_categoryid);
            }
            catch (Exception)
            {
            }
        }


        /// <summary>
        /// Does the same as LoadSiteKeyList, but reads the Programs categories.
        /// </summary>
        public void LoadSiteKeyListForApps(int Id)
        {
            try
            {
                SiteKeyList = new ObservableCollection<SiteData>();
                for (int i = 0; i < BeldaZo.Common.CommonSettings.m_settGUI.lockData.Programs.Count; i++)
                {
                    if (BeldaZo.Common.CommonSettings.m_settGUI.lockData.Programs[i].CategoryID == Id)
                    {
                        foreach (var item in BeldaZo.Common.CommonSettings.m_settGUI.lockData.Programs[i].Sites)
                        {
                            string enable = string.Empty;
                            if (item.Checked)
                            {
                                enable = "Yes";
                            }
                            else
                            {
                                enable = "No";
                            }
                            SiteData site = new SiteData(item.SiteID, item.Description[0].ItemText, enable);
                            SiteKeyList.Add(site);
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                ErrorAnalytics.ErrorLogAnalytics(exception, "LoadSiteKeyListInApplicationViewModel");

            }
        }

        /// <summary>
        /// Only loads the chosen row into the form and shows the edit panel; lockData is not
        /// touched until SiteAdd runs. The caption "Update" is what lets OnSiteAdd act.
        /// </summary>
        private void OnEditkeySettings(object obj)
        {
            try
            {
                BeldaZo.Model.SiteData dto = (BeldaZo.Model.SiteData)obj;
                m_siteid = dto.ID;
                SiteName = dto.Name;

                // Only the exact text "Yes" gives true; "No", "yes" or any other value gives
                // false.
                if (dto.IsChecked == "Yes")
                {
                    SiteEnableChecked = true;
                }
                else
                {
                    SiteEnableChecked = false;
                }

                EditKeyCaption = "Update";

                VisibleStatus = Visibility.Visible;
                OnPropertyChanged("IsVisible");
            }
            catch (Exception exception)
            {
                ErrorAnalytics.ErrorLogAnalytics(exception, "OnEditkeySettingsInBlockingViewModel");
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Raises PropertyChanged for the given name when at least one handler is attached; names
        /// are passed as literals, so they must match the property names exactly.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

    }
}
