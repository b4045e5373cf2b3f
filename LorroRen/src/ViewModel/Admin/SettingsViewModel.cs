/*
 * A view model for the settings admin screen. It lists the current user's saved settings, fetched
 * from a web service, and lets the user add, edit or delete them. The constructor binds commands
 * to private handlers. Add and delete send query-string GET requests and, only when the body is
 * exactly "Success", rebuild SettingsList through LoadExistingSettings so the list follows the
 * server's state. Adding copies either a default picked from the user's language or a chosen
 * existing setting, depending on m_chkDefault, which the SystemSettings and ExistingSettings
 * commands toggle. Each handler logs exceptions through ErrorAnalytics instead of rethrowing them.
 */
using GalaSoft.MvvmLight.Command;
using BeldaZo.Common;
using BeldaZo.Model;
using BeldaZo.Views.Admin;
using BELDAZO;
using BELDAZO.Views.Admin;
using BeldaZoTree;
using LorroRen.Common;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Web.Script.Serialization;
using System.Windows;
using System.Windows.Documents;

namespace BeldaZo.ViewModel.Admin
{
    /// <summary>
    /// SettingsViewModel
    /// </summary>
    public class SettingsViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Main window reference; it is not assigned in this class, and OnEditSettings navigates
        /// through its maincontainer, so the owner must set it before the edit command runs.
        /// </summary>
        public BELDAZO.MainWindow m_main;
        /// <summary>
        /// Backing field for CurrentSel; AddSettingsDetails resets it to 0 after a successful add
        /// and sets it to 1 after a failed one.
        /// </summary>
        public int _iCurrentSel;
        public int CurrentSel { get { return _iCurrentSel; } set { _iCurrentSel = value; OnPropertyChanged("CurrentSel"); } }

        /// <summary>
        /// Set to true in the constructor and again after each successful add, along with the other
        /// fields that restore the initial add state.
        /// </summary>
        private bool _bChecking;
        public bool bChecking
        {
            get { return _bChecking; }
            set { _bChecking = value; OnPropertyChanged("bChecking"); }
        }

        private Dictionary<int, string> _exSettingsList;
        public Dictionary<int, string> ExSettingsList { get { return _exSettingsList; } set { _exSettingsList = value; } }

        //Settings Detail
        private SettingsData _selecteditem;
        public SettingsData SelectedItem
        {
            get
            {
                return _selecteditem;
            }
            set
            {
                _selecteditem = value;
                OnPropertyChanged("SelectedItem");
            }
        }

        /// <summary>
        /// Replaced with a fresh collection on every reload instead of being cleared, so bindings
        /// see a PropertyChanged for SettingsList; its Count also enforces the ten-item cap in
        /// AddSettingsDetails.
        /// </summary>
        private ObservableCollection<SettingsData> _lstSettings;
        public ObservableCollection<SettingsData> SettingsList
        {
            get
            {
                return _lstSettings;
            }
            set
            {
                _lstSettings = value;
                OnPropertyChanged("SettingsList");
            }
        }

        /*
         * settings name
         */
        private string _settingsname;
        public string SettingsName
        {
            get
            {
                return _settingsname;
            }
            set
            {
                _settingsname = value;
                OnPropertyChanged("SettingsName");
            }
        }


        /*
          ExSettings name
         */
        private SettingsData _exsettingname;
        /// <summary>
        /// Source setting for a copy when m_chkDefault is false: its ID becomes the Settingid sent
        /// and the key for the language lookup. If it is null in that mode, the resulting exception
        /// is caught and logged by AddSettingsDetails.
        /// </summary>
        public SettingsData ExSettingName
        {
            get
            {
                return _exsettingname;
            }
            set
            {
                _exsettingname = value;
                OnPropertyChanged("ExSettingName");
            }
        }

        /*
         * settings description
         */
        private string _description;
        public string Description
        {
            get
            {
                return _description;
            }
            set
            {
                _description = value;
                OnPropertyChanged("Description");
            }
        }

        public RelayCommand<object> SystemSettings { get; set; }
        public RelayCommand<object> ExistingSettings { get; set; }
        public RelayCommand<object> AddSettings { get; set; }
        public RelayCommand<object> EditSettings { get; set; }
        public RelayCommand<object> DeleteSettings { get; set; }
        /// <summary>
        /// True copies the language-based default setting; false copies ExSettingName. It starts
        /// true and returns to true after each successful add.
        /// </summary>
        public bool m_chkDefault = true;
        /// <summary>
        /// Commands are created before the list load, so they exist even if the blocking HTTP call
        /// inside LoadExistingSettings fails; that method logs its own errors, so the constructor's
        /// catch only sees failures from the earlier steps.
        /// </summary>
        public SettingsViewModel()
        {
            try
            {
                bChecking = true;
                CurrentSel = 0;
                SystemSettings = new RelayCommand<object>(OnSystemSettings);
                ExistingSettings = new RelayCommand<object>(OnExistingSettings);
                AddSettings = new RelayCommand<object>(OnAddSettings);
                EditSettings = new RelayCommand<object>(OnEditSettings);
                DeleteSettings = new RelayCommand<object>(OnDeleteSettings);

                ExSettingsList = new Dictionary<int, string>();

                LoadExistingSettings();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "SettingsViewModel");
            }
        }
        /// <summary>
        /// Sends a GET with the settings id and returns the whole response body as the language
        /// name. Any failure (network, HTTP error status, bad id) returns "English", so the caller
        /// always gets a non-null string.
        /// </summary>
        public string LanguageNameGet(int SettingId)
        {
            try
            {
                string url = CommonSettings.AdvancedBaseUrl;
                string strController = "GetSettingsLanguage";
                string appName = CommonSettings.ApplicationName;
                string apiKey = CommonSettings.Apikey;

                WebRequest rqAcctInfo = HttpWebRequest.Create(url + strController + "?Apikey=" + apiKey + "&Appname=" + appName + "&SettingsId=" + SettingId + "");
                WebResponse rspStatus = rqAcctInfo.GetResponse();
                StreamReader readerStatus = new StreamReader(rspStatus.GetResponseStream());
                string new_SettingsName = readerStatus.ReadToEnd();
                return new_SettingsName;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LanguageNameGetInSettingsViewModel");
                return "English";
            }

        }

        /// <summary>
        /// Asks for confirmation first; with YesNo buttons, anything but No continues. The
        /// parameter must be a SettingsData or the cast throws and is logged. An ID of 0 passes the
        /// check, and a negative ID returns silently without a request.
        /// </summary>
        private void OnDeleteSettings(object obj)
        {
            try
            {
                if (MessageBox.Show(LorroRen.Resources.Do_you_want_to_delete_the_sett, "Question", MessageBoxButton.YesNo, MessageBoxImage.Warning) == MessageBoxResult.No)
                    return;
                SettingsData ss = (SettingsData)obj;
                int iSettinstId = ss.ID;
                if (iSettinstId >= 0)
                {

                    int iUserId = CommonSettings.userInfo.userID;
                    string sToken = CommonSettings.Settingstocken;
                    string sSecurityKey = CommonSettings.Apikey;
                    string sBaseURI = CommonSettings.SettingsBaseURI;
                    string sControllerAction = "RemoveSetting";
                    string sAppName = CommonSettings.ApplicationName;
                    WebRequest rqAcctInfo = HttpWebRequest.Create(sBaseURI + sControllerAction + "?appname=" + sAppName + "&apikey=" + sSecurityKey + "&Userid=" + iUserId + "&Settingid=" + iSettinstId + "");
                    WebResponse rspStatus = rqAcctInfo.GetResponse();
                    StreamReader readerStatus = new StreamReader(rspStatus.GetResponseStream());
                    string sResponse = readerStatus.ReadToEnd();
                    // On success the list is reloaded before the dialog appears, so the deleted
                    // row is already gone while the message shows. Any other body is shown to the
                    // user word for word.
                    if (sResponse == "Success")
                    {
                        LoadExistingSettings();
                        MessageWindow messageWindow = new MessageWindow(LorroRen.Resources.Deleted_successfully0);
                        messageWindow.ShowDialog();
                    }
                    else
                    {
                        MessageWindow messageWindow = new MessageWindow(sResponse);
                        messageWindow.ShowDialog();
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnDeleteSettingsInSettingsViewModel");
                string s = ex.Message;
            }
        }

        /// <summary>
        /// Stores the selected id in the static CommonSettings.settingsId before the SettingsMain
        /// page is created and navigated to. The id travels only through that shared state and is
        /// not passed to the page.
        /// </summary>
        private void OnEditSettings(object obj)
        {
            try
            {
                SettingsData ss = (SettingsData)obj;
                int iSettinstId = ss.ID;
                if (iSettinstId >= 0)
                {
                    CommonSettings.settingsId = iSettinstId;
                    SettingsMain p = new SettingsMain();
                    m_main.maincontainer.Navigate(p);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnEditSettingsInSettingsViewModel");
            }
        }

        private void OnAddSettings(object obj)
        {
            try
            {
                AddSettingsDetails();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnAddSettingsInSettingsViewModel");
            }
        }

        /// <summary>
        /// Only switches the add mode to copy an existing setting; nothing is reloaded or validated
        /// here.
        /// </summary>
        private void OnExistingSettings(object obj)
        {
            try
            {
                m_chkDefault = false;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnExistingSettingsInSettingsViewModel");
            }
        }

        /// <summary>
        /// Switches the add mode back to copying the language default, the same state the field
        /// starts in.
        /// </summary>
        private void OnSystemSettings(object obj)
        {
            try
            {
                m_chkDefault = true;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnSystemSettingsInSettingsViewModel");
            }
        }

        /// <summary>
        /// Requests the user's full settings list and rebuilds SettingsList from it. Each server
        /// item is reduced to ID, FriendlyName and Description. If userInfo throws before the
        /// reset, the previous collection (or null on first load) stays in place.
        /// </summary>
        private void LoadExistingSettings()
        {
            try
            {
                Dictionary<int, string> lstExSettings = new Dictionary<int, string>();
                int iUserId = CommonSettings.userInfo.userID;
                string sToken = CommonSettings.Settingstocken;

                SettingsList = new ObservableCollection<SettingsData>();
                string sBaseURI = CommonSettings.SettingsBaseURI;
                string sControllerAction = "GetSettingsListComplete";
                string appname = CommonSettings.ApplicationName;
                string apikey = CommonSettings.ApiKey;

                WebRequest rqAcctInfo = HttpWebRequest.Create(sBaseURI + sControllerAction + "?appname=" + appname + "&apikey=" + apikey + "&Userid=" + iUserId + "");
                WebResponse rspStatus = rqAcctInfo.GetResponse();
                StreamReader readerStatus = new StreamReader(rspStatus.GetResponseStream());
                string sResponse = readerStatus.ReadToEnd();
                List<LorroRen.Model.SettingItemComplete> details = new List<LorroRen.Model.SettingItemComplete>();

                // Deserializes only when the body contains the text "ID". A body like "[]" or a
                // plain error message skips parsing and leaves details as an empty list, so
                // SettingsList ends up empty without an exception.
                if (sResponse.Contains("ID"))
                {
                    JavaScriptSerializer ser = new JavaScriptSerializer();
                    details = ser.Deserialize<List<LorroRen.Model.SettingItemComplete>>(sResponse);
                }

                // Guards against a null result from Deserialize, for example when the body is the
                // JSON literal null.
                if (details != null)
                {
                    foreach (var item in details)
                    {
                        SettingsData ss = new SettingsData();
                        ss.ID = item.ID;
                        ss.FriendlyName = item.FriendlyName;
                        ss.Description = item.Description;
                        SettingsList.Add(ss);
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadExistingSettingsInSettingsViewModel");
            }
        }

        /// <summary>
        /// Maps the user's language name to a numeric setting id using exact, case-sensitive
        /// matches: "French" gives 13 and "German" 15, but "german", an unknown name or null falls
        /// to 1. A null userInfo throws, is logged, and also gives 1.
        /// </summary>
        public int LoadLanguage()
        {
            try
            {
                if (CommonSettings.userInfo.language == "English")
                    return 1;
                else if (CommonSettings.userInfo.language == "Hindi")
                    return 2;
                else if (CommonSettings.userInfo.language == "Korean")
                    return 3;
                else if (CommonSettings.userInfo.language == "Japanese")
                    return 4;
                else if (CommonSettings.userInfo.language == "Russian")
                    return 5;
                else if (CommonSettings.userInfo.language == "Arabic")
                    return 6;
                else if (CommonSettings.userInfo.language == "Spanish")
                    return 7;
                else if (CommonSettings.userInfo.language == "Italian")
                    return 8;
                else if (CommonSettings.userInfo.language == "Bengali")
                    return 9;
                else if (CommonSettings.userInfo.language == "Portuguese")
                    return 10;
                else if (CommonSettings.userInfo.language == "Turkish")
                    return 11;
                else if (CommonSettings.userInfo.language == "French")
                    return 13;
                else if (CommonSettings.userInfo.language == "Chinese")
                    return 14;
                else if (CommonSettings.userInfo.language == "German")
                    return 15;
                else
                    return 1;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadLanguageInSettingsViewModel");
                return 1;
            }
        }

        /// <summary>
        /// The cap test uses equality: with 9 items an add is sent, and with exactly 10 the user is
        /// stopped before any request or validation. The name must be non-empty, but the
        /// description may be null and is then sent as an empty string.
        /// </summary>
        private void AddSettingsDetails()
        {
            try
            {
                if (SettingsList.Count == 10)
                {
                    MessageWindow messageWindow = new MessageWindow("You have reached maximum number of settings");
                    messageWindow.ShowDialog();
                    return;
                }

                int iUserId = CommonSettings.userInfo.userID;
                string sToken = CommonSettings.Settingstocken;
                //Settings Validations
                if (String.IsNullOrEmpty(SettingsName))
                {
                    MessageWindow messageWindow = new MessageWindow(LorroRen.Resources.Please_enter_a_valid_settings_);
                    messageWindow.ShowDialog();
                    return;
                }
                else
                {
                    // Defaults describe the language-based copy: Settingid from LoadLanguage,
                    // SettingUserid 0 and the user's own language name. In existing mode, for
                    // example ExSettingName.ID = 42, the request carries Settingid=42,
                    // SettingUserid set to the current user id and the language returned by
                    // LanguageNameGet(42).
                    string sName = SettingsName;
                    string sDescription = Description;
                    int sNewId = LoadLanguage();
                    int ucustom = 0;
                    string languageCode = CommonSettings.userInfo.language;
                    if (!m_chkDefault)
                    {
                        sNewId = ExSettingName.ID;
                        ucustom = iUserId;
                        languageCode = LanguageNameGet(sNewId);
                    }

                    string url = CommonSettings.AdvancedBaseUrl;
                    string strController = "CopyLanguageSetting";
                    string appName = CommonSettings.ApplicationName;
                    string apiKey = CommonSettings.Apikey;

                    // The name and description are escaped with Uri.EscapeDataString, so spaces
                    // and ampersands in user text cannot split the query string.
                    WebRequest rqAcctInfo = HttpWebRequest.Create(url + strController + "?Apikey=" + apiKey + "&Appname=" + appName + "&Userid=" + iUserId + "&SettingUserid=" + ucustom + "&Settingid=" + sNewId + "&Settingsname=" + Uri.EscapeDataString(sName) + "&Description=" + Uri.EscapeDataString(sDescription ?? string.Empty) + "&languageCode=" + languageCode);

                    WebResponse rspStatus = rqAcctInfo.GetResponse();
                    StreamReader readerStatus = new StreamReader(rspStatus.GetResponseStream());
                    string sResponse = readerStatus.ReadToEnd();
                    // The reload runs before the success dialog, so the new setting is listed
                    // while the message is open. Afterwards the inputs clear and CurrentSel,
                    // bChecking and m_chkDefault return to the values the constructor sets.
                    if (sResponse == "Success")
                    {
                        LoadExistingSettings();
                        MessageWindow messageWindow = new MessageWindow(LorroRen.Resources.Settings_Added_Successfully);
                        messageWindow.ShowDialog();
                        SettingsName = string.Empty;
                        Description = string.Empty;
                        CurrentSel = 0;
                        bChecking = true;
                        m_chkDefault = true;
                    }
                    else
                    {
                        // Unlike delete, a failed add shows a fixed resource message instead of
                        // the server's text. It keeps the entered name and description and sets
                        // CurrentSel to 1.
                        MessageWindow messageWindow = new MessageWindow(LorroRen.Resources.Failed_to_add_settings);
                        messageWindow.ShowDialog();
                        CurrentSel = 1;
                    }

                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "AddSettingsDetailsInSettingsViewModel");

                string s = ex.Message;
            }
        }

        /// <summary>
        /// WriteAllText replaces any earlier content and creates the file if it is missing. A
        /// missing folder throws, and the exception is logged rather than raised.
        /// </summary>
        private void BroadCastUpdateMsg(string msg)
        {
            try
            {
                //Update settings for all users including current user
                File.WriteAllText(GetMessageFilePath(), msg);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "BroadCastUpdateMsgInSettingsViewModel");
            }
        }
        /// <summary>
        /// Static, so other code can find the same machine-wide file without an instance. It joins
        /// the common application data folder, a fixed subfolder and a fixed file name.
        /// </summary>
        public static string GetMessageFilePath()
        {
            return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Dratavex\\BeldaZo"), "BeldaZoMsgs.txt");
        }
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises nothing when no handler is attached, so setters can run before any view binds.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Skips both the assignment and the notification when object.Equals reports the values
        /// equal, and returns whether a change happened. CallerMemberName fills in the calling
        /// property's name, so a setter calling SetProperty(ref _description, value) raises
        /// "Description".
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            if (Equals(storage, value))
                return false;

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
    }
}
