/*
 * Backs the account page. On construction it fetches the user profile, the user's serial list, the
 * report-email option and the available languages from web API endpoints built from
 * CommonSettings. Each fetch is a blocking GET whose JSON or plain-text body is mapped into
 * bindable properties. Commands then let the view activate a serial, change the report option,
 * change the default language or open the subscription page. All of these read the shared
 * CommonSettings.userInfo for the email, username, userID and language. A failure is logged
 * through ErrorAnalytics and leaves the affected properties at earlier or default values.
 */
using BeldaZo.Common;
using LorroRen.Common;
using System;
using System.Windows;
using System.ComponentModel;
using System.IO;
using System.IO.IsolatedStorage;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Runtime.CompilerServices;
using System.Text;
using System.Web.Script.Serialization;
using System.Collections.ObjectModel;
using System.Xml;
using System.Collections.Generic;
using System.Diagnostics;
using System.Net;
using GalaSoft.MvvmLight.Command;
using BeldaZo.Views.Admin;
using LorroRen.Model;
using Application = System.Windows.Application;
using Resources = LorroRen.Resources;
using MessageBox = System.Windows.MessageBox;

namespace BeldaZo.ViewModel.Admin
{
    // The tree's global BeldaZoUserInfoEx (PascalCase) would win over the using above; the app reads this one.
    using BeldaZoUserInfoEx = LorroRen.Model.BeldaZoUserInfoEx;
    public class UserInfoViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// The three report flags stand for the server options 1 (daily), 2 (weekly) and 0 (none).
        /// SetEmailOption turns a number into a flag, and OnUpdateReport turns the flags back into
        /// a number.
        /// </summary>
        private bool _DailyCheck;
        /// <summary>
        /// Holds the language name picked in the list. It is filled by the SelectedItem setter and
        /// sent by OnUpdateLanguage, and it is null until the user picks an item.
        /// </summary>
        string UpdatedLanguage;
        private bool _WeeklyCheck;
        private bool _NoneCheck;

        private string _Name;
        private string _Email;
        private string _License;

        public ObservableCollection<LanguageDetailsFull> _languageDetailsFull;

        private string _TotalActivations;
        private string _UsedActivations;
        private string _DayLeft;
        private string _CreatedOn;
        private string _ProductType;
        private string _SerialNumber;

        private string _SerialText;
        public LanguageDetailsFull _SelectedItem;

        /// <summary>
        /// Holds the culture code written into CultureSettings.xml. GetLanguageId maps the user's
        /// language name onto it. It keeps "en-US" when no listed name matches.
        /// </summary>
        private string XmlWritingString = "en-US";

        /// <summary>
        /// A flat row for the serial list, copied field by field from the API's serial entries.
        /// Every value is kept as the string the server sent.
        /// </summary>
        public class Serial
        {
            public string SerialNumber { get; set; }
            public string DaysLeft { get; set; }
            public string Activations { get; set; }
            public string Used { get; set; }
            public string Product { get; set; }
            public string SerialStatus { get; set; }
        }
        private List<Serial> _serialinfo;

        /// <summary>
        /// The main window whose maincontainer frame OnSubscribe navigates. Nothing in this class
        /// assigns it, so whoever creates the view model has to set it before Subscribe runs.
        /// Otherwise the navigation throws and the error is logged.
        /// </summary>
        public BELDAZO.MainWindow m_main;

        /// <summary>
        /// Each setter changes only its own flag. SetEmailOption sets one flag to true and leaves
        /// the others as they were, except for an unknown option, which clears all three.
        /// </summary>
        public bool DailyCheck
        {
            get
            {
                return _DailyCheck;
            }
            set
            {
                _DailyCheck = value;
                OnPropertyChanged("DailyCheck");
            }
        }
        public bool WeeklyCheck
        {
            get
            {
                return _WeeklyCheck;
            }
            set
            {
                _WeeklyCheck = value;
                OnPropertyChanged("WeeklyCheck");
            }
        }
        public bool NoneCheck
        {
            get
            {
                return _NoneCheck;
            }
            set
            {
                _NoneCheck = value;
                OnPropertyChanged("NoneCheck");
            }
        }
        public string Name
        {
            get
            {
                return _Name;
            }
            set
            {
                _Name = value;
                OnPropertyChanged("Name");
            }
        }
        public string Email
        {
            get
            {
                return _Email;
            }
            set
            {
                _Email = value;
                OnPropertyChanged("Email");
            }
        }
        /// <summary>
        /// Holds display text built from the subscription code, such as "Active License".
        /// OnActivate checks its prefix to refuse a second activation.
        /// </summary>
        public string License
        {
            get
            {
                return _License;
            }
            set
            {
                _License = value;
                OnPropertyChanged("License");
            }
        }

        public RelayCommand<object> UpdateLanguage { get; set; }
        public ObservableCollection<LanguageDetailsFull> LanguageDetailsFull
        {
            get
            {
                return _languageDetailsFull;
            }
            set
            {
                _languageDetailsFull = value;
                OnPropertyChanged("LanguageDetailsFull");
            }
        }


        public string TotalActivations
        {
            get
            {
                return _TotalActivations;
            }
            set
            {
                _TotalActivations = value;
                OnPropertyChanged("TotalActivations");
            }
        }
        public string UsedActivations
        {
            get
            {
                return _UsedActivations;
            }
            set
            {
                _UsedActivations = value;
                OnPropertyChanged("UsedActivations");
            }
        }
        public string DayLeft
        {
            get
            {
                return _DayLeft;
            }
            set
            {
                _DayLeft = value;
                OnPropertyChanged("DayLeft");
            }
        }
        public string CreatedOn
        {
            get
            {
                return _CreatedOn;
            }
            set
            {
                _CreatedOn = value;
                OnPropertyChanged("CreatedOn");
            }
        }
        public string ProductType
        {
            get
            {
                return _ProductType;
            }
            set
            {
                _ProductType = value;
                OnPropertyChanged("ProductType");
            }
        }
        public string SerialNumber
        {
            get
            {
                return _SerialNumber;
            }
            set
            {
                _SerialNumber = value;
                OnPropertyChanged("SerialNumber");
            }
        }

        public string SerialText
        {
            get
            {
                return _SerialText;
            }
            set
            {
                _SerialText = value;
                OnPropertyChanged("SerialText");
            }
        }

        /// <summary>
        /// Copies the chosen item's Language into UpdatedLanguage and raises no change
        /// notification. Assigning null throws when Language is read.
        /// </summary>
        public LanguageDetailsFull SelectedItem
        {
            get { return _SelectedItem; }
            set
            {
                _SelectedItem = value;
                UpdatedLanguage = SelectedItem.Language;
            }
        }

        public List<Serial> SerialInfo
        {
            get
            {
                return _serialinfo;
            }
            set
            {
                _serialinfo = value;
                OnPropertyChanged("SerialInfo");
            }
        }

        public RelayCommand<object> Activate { get; set; }
        public RelayCommand<object> Subscribe { get; set; }
        public RelayCommand<object> UpdateReport { get; set; }

        /// <summary>
        /// Calls RetrieveUserDetails for userInfo.email with a synchronous WebRequest and
        /// deserializes the body into BeldaZoUserDetails. Each serial is then copied into a Serial
        /// row. A null Serials list leaves SerialInfo empty. A network or JSON error is logged and
        /// keeps whatever rows were added before it.
        /// </summary>
        public void LoadUserSerialDetails()
        {
            try
            {
                // The list is replaced before the request, so a failed call leaves an empty list
                // rather than the previous rows.
                SerialInfo = new List<Serial>();
                // calling the web api to get users serials 
                string Uri = CommonSettings.UserBaseURI,
                    postString = "RetrieveUserDetails",
                    appname = CommonSettings.ApplicationName,
                    apikey = CommonSettings.ApiKey;

                // Parameter values are appended to the query as they are. The call blocks the
                // caller until the whole body has been read.
                string content = new StreamReader(
                    WebRequest.Create(
                            Uri + postString + "?Apikey=" + apikey +
                            "&Appname=" + appname + "&username=" + CommonSettings.userInfo.email)
                        .GetResponse()
                        .GetResponseStream()).ReadToEnd();

                JavaScriptSerializer jsonSerializer = new JavaScriptSerializer();
                BeldaZoUserDetails result = jsonSerializer.Deserialize<BeldaZoUserDetails>(content);

                if (result.Serials != null)
                {
                    foreach (var serial in result.Serials)
                    {
                        var serialItem = new Serial();
                        serialItem.SerialNumber = serial.SerialNumber;
                        serialItem.Activations = serial.Activations;
                        serialItem.DaysLeft = serial.DaysLeft;
                        serialItem.Product = serial.Product;
                        serialItem.SerialStatus = serial.SerialStatus;
                        serialItem.Used = serial.Used;
                        SerialInfo.Add(serialItem);
                    }

                }
            }
            catch (Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error,"LoadUserSerialDetailsInUserInfoViewModel");
            }
        }

        /// <summary>
        /// Calls AvailableLanguage and treats the body as a language list only when it contains the
        /// text "LanguageId". Any other body, an empty JSON array included, is treated as a lost
        /// connection and a modal message is shown. Each LanguageDetails entry is copied into a
        /// LanguageDetailsFull with the same four fields.
        /// </summary>
        public void LoadLanguageDetails()
        {
            try
            {
                // The new collection is assigned and announced before the request, so the list
                // shown is empty when the call fails.
                LanguageDetailsFull = new ObservableCollection<LanguageDetailsFull>();
                string Uri = CommonSettings.AdvancedUserBaseUrl,
                    postString = "AvailableLanguage",
                    appname = CommonSettings.ApplicationName,
                    apikey = CommonSettings.ApiKey;

                string content = new StreamReader(
                                    WebRequest
                                    .Create(Uri + postString + "?apiKey=" + apikey + "&ApplicationName=" + appname)
                                    .GetResponse()
                                    .GetResponseStream())
                                    .ReadToEnd();

                List<LanguageDetails> result = new List<LanguageDetails>();

                if (content.Contains("LanguageId"))
                {
                    JavaScriptSerializer jsonSerializer = new JavaScriptSerializer();
                    result = jsonSerializer.Deserialize<List<LanguageDetails>>(content);

                    if(result != null)
                    {
                        foreach (var lang in result)
                        {
                            LanguageDetailsFull langdetails = new LanguageDetailsFull();

                            langdetails.LanguageId = lang.LanguageId;
                            langdetails.Language = lang.Language;
                            langdetails.LanguageName = lang.LanguageName;
                            langdetails.LanguageCode = lang.LanguageCode;

                            LanguageDetailsFull.Add(langdetails);
                        }
                    }
                    OnPropertyChanged("LanguageDetailsFull");
                }
                else
                {
                    MessageWindow message = new MessageWindow("Network connection lost!!!");
                    message.ShowDialog();
                }
            }
            catch (Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error,"LoadLanguageDetailsInUserInfoViewModel");
            }
        }

        /// <summary>
        /// Runs four blocking loads in order: profile, serials, email option, then languages. Only
        /// after that does it create the commands. Each load catches and logs its own errors, so
        /// the commands are still created when a load fails.
        /// </summary>
        public UserInfoViewModel()
        {
            try
            {
                LoadUserInfo();
                LoadUserSerialDetails();
                // A value of -1 means no usable option: the server replied "Success" or "Failed",
                // or the call failed. In that case all three report flags stay false.
                int Option = GetDailyEmailOption();
                if (Option >= 0)
                {
                    SetEmailOption(Option);
                }
                LoadLanguageDetails();
                Activate = new RelayCommand<object>(OnActivate);
                Subscribe = new RelayCommand<object>(OnSubscribe);
                UpdateReport = new RelayCommand<object>(OnUpdateReport);
                UpdateLanguage = new RelayCommand<object>(OnUpdateLanguage);
            }
            catch (Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error,"UserInfoViewModel");
            }
        }

        /// <summary>
        /// Maps the exact, case-sensitive language name in userInfo.language to the culture code in
        /// XmlWritingString. For example, "Arabic" gives "ar-AE" and "Bengali" gives "bn-IN". An
        /// unlisted name keeps the previous value, which starts as "en-US".
        /// </summary>
        private void GetLanguageId()
        {
            try
            {
                if (CommonSettings.userInfo.language == "English")
                {
                    XmlWritingString = "en-US";
                }
                if (CommonSettings.userInfo.language == "Hindi")
                {
                    XmlWritingString = "hi";
                }
                if (CommonSettings.userInfo.language == "Korean")
                {
                    XmlWritingString = "ko";
                }
                if (CommonSettings.userInfo.language == "Japanese")
                {
                    XmlWritingString = "ja";
                }
                if (CommonSettings.userInfo.language == "Russian")
                {
                    XmlWritingString = "ru";
                }
                if (CommonSettings.userInfo.language == "Arabic")
                {
                    XmlWritingString = "ar-AE";
                }
                if (CommonSettings.userInfo.language == "Spanish")
                {
                    XmlWritingString = "es";
                }
                if (CommonSettings.userInfo.language == "Italian")
                {
                    XmlWritingString = "it";
                }
                if (CommonSettings.userInfo.language == "Bengali")
                {
                    XmlWritingString = "bn-IN";
                }
                if (CommonSettings.userInfo.language == "Portuguese")
                {
                    XmlWritingString = "pt";
                }
                if (CommonSettings.userInfo.language == "Turkish")
                {
                    XmlWritingString = "tr";
                }
                if (CommonSettings.userInfo.language == "French")
                {
                    XmlWritingString = "fr";
                }
                if (CommonSettings.userInfo.language == "Chinese")
                {
                    XmlWritingString = "zh";
                }
                if (CommonSettings.userInfo.language == "German")
                {
                    XmlWritingString = "de";
                }
            }
            catch (Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error, "GetLanguageIdInUserInfoViewModel");
            }
        }

        #region "Events"

        /// <summary>
        /// Asks for confirmation, then sends UpdateDefaultLanguage with the picked language and the
        /// user id. On a success status it stores the language, maps it to a culture code, writes
        /// CultureSettings.xml, tells the user, starts a new copy of the app and ends this one. A
        /// non-success status does nothing visible. With no item picked, UpdatedLanguage is null
        /// and is sent as an empty value. Because the method is async void, errors after the await
        /// are caught only by the catch here.
        /// </summary>
        public async void OnUpdateLanguage(object obj)
        {
            try
            {
                if(MessageBox.Show(Resources.Are_you_sure_want_to_update_la,"BeldaZo",MessageBoxButton.YesNo,MessageBoxImage.Warning) == MessageBoxResult.Yes)
                {
                    using (var client = new HttpClient())
                    {
                        string Uri = CommonSettings.AdvancedUserBaseUrl,
                            postString = "UpdateDefaultLanguage",
                            appname = CommonSettings.ApplicationName,
                            apiKey = CommonSettings.ApiKey;
                        string path = Uri + postString + "?apiKey=" + apiKey + "&ApplicationName=" + appname + "&language=" + UpdatedLanguage + "&userid=" + CommonSettings.userInfo.userID;

                        // GetAsync receives the same absolute URL, so BaseAddress plays no part in
                        // resolving it.
                        client.BaseAddress = new Uri(path);
                        client.DefaultRequestHeaders.Accept.Clear();
                        client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));

                        HttpResponseMessage response = await client.GetAsync(path);
                        if (response.IsSuccessStatusCode)
                        {
                            var content = await response.Content.ReadAsStringAsync();
                            // The order matters here. GetLanguageId reads userInfo.language, so
                            // that field must be updated first. SaveSettings then writes the
                            // XmlWritingString that GetLanguageId has just set.
                            CommonSettings.userInfo.language = UpdatedLanguage;
                            GetLanguageId();
                            SaveSettings();
                            MessageWindow message = new MessageWindow(Resources.Restart_your_application_to_fi);
                            message.ShowDialog();
                            // Starts the entry assembly's file (ResourceAssembly.Location) first.
                            // Environment.Exit(0) then ends this process at once, even while the
                            // Shutdown call is still pending.
                            Process.Start(System.Windows.Application.ResourceAssembly.Location);
                            Application.Current.Shutdown();
                            Environment.Exit(0);
                        }
                    }
                }
            }
            catch (Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error,"OnUpdateLanguageInUserInfoViewModel");
            }
        }

        /// <summary>
        /// Writes CultureSettings.xml in the user's domain-scoped isolated store; FileMode.Create
        /// replaces any existing file. The file has a CultureSettings root holding StartupMode "1"
        /// and Culture set to XmlWritingString. The writer is flushed and closed before the stream
        /// and the store are closed.
        /// </summary>
        void SaveSettings()
        {
            try
            {
                IsolatedStorageFile isoStore = IsolatedStorageFile.GetUserStoreForDomain();
                IsolatedStorageFileStream oStream = new IsolatedStorageFileStream("CultureSettings.xml", FileMode.Create, isoStore);
                XmlTextWriter textWritter = new XmlTextWriter(oStream, Encoding.UTF8);
                textWritter.Formatting = Formatting.Indented;

                textWritter.WriteStartDocument();
                textWritter.WriteStartElement("CultureSettings");

                textWritter.WriteStartElement("StartupMode");
                textWritter.WriteString("1");
                textWritter.WriteEndElement();

                textWritter.WriteStartElement("Culture");
                textWritter.WriteString(XmlWritingString);
                textWritter.WriteEndElement();

                textWritter.WriteEndElement();
                textWritter.Flush();
                textWritter.Close();
                oStream.Close();
                isoStore.Close();
            }
            catch(Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error,"SaveSettingsInUserInfoViewModel");
            }
        }

        /// <summary>
        /// Option 1 sets DailyCheck, 2 sets WeeklyCheck and 0 sets NoneCheck, and any other value
        /// clears all three. The constructor passes only values of 0 or more, so that last branch
        /// runs for 3 and above.
        /// </summary>
        void SetEmailOption(int Option)
        {
            try
            {
                if (Option == 1)
                {
                    DailyCheck = true;
                }
                else
                {
                    if(Option == 2)
                    {
                        WeeklyCheck = true;
                    }
                    else
                    {
                        if(Option == 0)
                        {
                            NoneCheck = true;
                        }
                        else
                        {
                            WeeklyCheck = NoneCheck = DailyCheck = false;
                        }
                    }
                }
            }
            catch (Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error, "SetEmailOptionInUserInfoViewModel");
            }
        }

        /// <summary>
        /// Reads the user's report option as plain text. The literal replies "Success" and "Failed"
        /// mean there is no option and give -1. Any other body must be an integer, such as "2". A
        /// non-numeric body makes Convert.ToInt32 throw, which is logged and also returns -1.
        /// </summary>
        int GetDailyEmailOption()
        {
            try
            {
                string Uri = CommonSettings.SettingsBaseURI,
                    postString = "GetDailyEmailoption",
                    appname = CommonSettings.ApplicationName,
                    apikey = CommonSettings.ApiKey;
                string content = new StreamReader
                    (
                        WebRequest
                        .Create(Uri + postString + "?appname=" + appname + "&apikey=" + apikey+ "&Userid="+ CommonSettings.userInfo.userID + "&Email=" + CommonSettings.userInfo.email)
                        .GetResponse().GetResponseStream()
                    ).ReadToEnd();

                if(content.Equals("Success")|| content.Equals("Failed"))
                {
                    return -1;
                }
                return Convert.ToInt32(content);
            }
            catch(Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error,"GetDailyEmailOptionInUserInfoViewModel");
                return -1;
            }
        }

        /// <summary>
        /// Turns the flags back into a send option, with Daily winning over Weekly and anything
        /// else giving 0. For example, DailyCheck false with WeeklyCheck true sends 2. The request
        /// is made only when userID is positive and username is not empty. Only the exact reply
        /// "Success" shows the success message.
        /// </summary>
        private void OnUpdateReport(object obj)
        {
            try
            {
                string Email = CommonSettings.userInfo.username;
                int UserId = CommonSettings.userInfo.userID;
                int SendOption = 0;

                if(DailyCheck == true)
                {
                    SendOption = 1;
                }
                else
                {
                    if(WeeklyCheck == true)
                    {
                        SendOption = 2;
                    }
                }

                if (UserId > 0)
                {
                    if(!String.IsNullOrEmpty(Email) && (UserId > 0))
                    {
                        // update daily email settings via the webapi
                        string Uri = CommonSettings.SettingsBaseURI,
                            postString = "UpdateDailyEmailoption",
                            appname = CommonSettings.ApplicationName,
                            apikey = CommonSettings.ApiKey;
                        string content = new StreamReader
                            (
                                WebRequest
                                .Create(Uri + postString + "?appname=" + appname + "&apikey=" + apikey+ "&Sendoption="+SendOption+
                                    "&Userid="+UserId+ "&Email=" + Email)
                                .GetResponse().GetResponseStream()
                            ).ReadToEnd();

                        if(content == "Success")
                        {
                            MessageWindow message = new MessageWindow(Resources.Updated_successfully0);
                            message.ShowDialog();
                        }
                        else
                        {
                            MessageWindow message = new MessageWindow(Resources.Failed_to_update_daily_email_o);
                            message.ShowDialog();
                        }
                    }
                }
            }
            catch(Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error,"OnUpdateReportInUserInfoViewModel");
            }
        }
        /// <summary>
        /// Builds the subscription page around the main window and navigates the main frame to it.
        /// </summary>
        private void OnSubscribe(object obj)
        {
            // navigate to subscriptions page 
            try
            {
                BELDAZO.Views.Admin.Subscribe sub = new BELDAZO.Views.Admin.Subscribe(this.m_main);
                m_main.maincontainer.Navigate(sub);
            }
            catch (Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error, "OnSubscribeInUserInfoViewModel");
            }
        }
        /// <summary>
        /// Returns silently when no username is set. Otherwise it requires a serial in SerialText
        /// and refuses when License already starts with "Active License", as it does for the
        /// subscription code "AL". It then calls ActivateSerial. Only on the exact reply "Success"
        /// does it refresh the profile through UpdateActivationStatus and clear the entry box.
        /// </summary>
        private void OnActivate(object obj)
        {
            try
            {
                string email = CommonSettings.userInfo.username;
                if (String.IsNullOrEmpty(email))
                {
                    return;
                }

                string serial = SerialText;
                if (String.IsNullOrEmpty(serial))
                {
                    MessageWindow message = new MessageWindow(Resources.Please_enter_Serial_Number);
                    message.ShowDialog();
                    return;
                }

                if (License.StartsWith("Active License"))
                {
                    MessageWindow message = new MessageWindow(Resources.User_is_already_activated);
                    message.ShowDialog();
                    return;
                }
                string Uri = CommonSettings.UserBaseURI,
                    postString = "ActivateSerial",
                    appname = CommonSettings.ApplicationName,
                    apikey = CommonSettings.ApiKey;
                string content = new StreamReader
                        (
                            WebRequest
                            .Create(Uri + postString + "?Appname=" + appname + "&Apikey=" + apikey + "&Username=" + email+
                            "&Serialnumber="+serial)
                            .GetResponse().GetResponseStream()
                        ).ReadToEnd();

                // check if the activate serial web api returns success
                if (content == "Success")
                {
                    MessageWindow message = new MessageWindow(Resources.Your_serial_is_activated_succe);
                    message.ShowDialog();
                    UpdateActivationStatus();
                    SerialText = "";
                }
                else
                {
                    MessageWindow message = new MessageWindow(Resources.Failed_to_activate_serial_numb);
                    message.ShowDialog();
                }

            }
            catch(Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error,"OnActivateInUserInfoViewModel");
            }
        }

        // function to update serial activtion status 
        protected void UpdateActivationStatus()
        {
            // Fetches RetreiveUserInfo by username and refreshes the displayed profile. The body
            // is parsed only when it contains "UserPassword"; otherwise the freshly built
            // BeldaZoUserInfoEx is used. Unlike LoadUserInfo, it shows expired codes as "Expired
            // Trial" or "Expired License" rather than "Free Level".
            try
            {
                string email = CommonSettings.userInfo.username;

                if (String.IsNullOrEmpty(email))
                {
                    return;
                }
                BeldaZoUserInfoEx user = new BeldaZoUserInfoEx();
                string Uri = CommonSettings.UserBaseURI, postString = "RetreiveUserInfo", appname = CommonSettings.ApplicationName,
                    apikey = CommonSettings.ApiKey;
                string content = new StreamReader(
                            WebRequest.Create(Uri + postString + "?Appname=" + appname + "&Apikey=" + apikey +
                                    "&Username=" + email).GetResponse().GetResponseStream()).ReadToEnd();
                if (content.Contains("UserPassword"))
                {
                    JavaScriptSerializer jsonSerializer = new JavaScriptSerializer();
                    user = jsonSerializer.Deserialize<BeldaZoUserInfoEx>(content);
                }

                if (user != null)
                {
                    // The joining space means name is never empty, so Name never becomes "None".
                    // For example, a null first and last name give " ".
                    var name = user.firstName + " " + user.lastName;
                    Name = string.IsNullOrEmpty(name) ? "None" : name;
                    Email = string.IsNullOrEmpty(user.email) ? "None" : user.email;
                    // Expands the subscription code by replacing letters in the order A, E, T, L.
                    // For example, "AL" becomes "Active License" and "ET" becomes "Expired Trial".
                    // None of the inserted words contain an uppercase letter that a later step
                    // replaces, so each code letter expands only once.
                    name = user.subscription.Replace("A", "Active ");
                    name = name.Replace("E", "Expired ");
                    name = name.Replace("T", "Trial");
                    name = name.Replace("L", "License");
                    License = string.IsNullOrEmpty(name) ? "None" : name;

                    TotalActivations = string.IsNullOrEmpty(user.activations) ? "0" : user.activations;
                    UsedActivations = string.IsNullOrEmpty(user.used) ? "0" : user.used;
                    DayLeft = string.IsNullOrEmpty(user.daysLeft) ? "0" : user.daysLeft;
                    CreatedOn = string.IsNullOrEmpty(user.createdOn) ? "None" : user.createdOn;

                    // The trimmed product code is read by its first letter: "P" gives the
                    // Professional label, "H" the Home label and "E" the Enterprise label. Any
                    // other code is shown trimmed as it is.
                    name = user.product.Trim();
                    if (name.StartsWith("P"))
                    {
                        name = "BeldaZo Professional";
                    }
                    else if (name.StartsWith("H"))
                    {
                        name = "BeldaZo Home";
                    }
                    else if (name.StartsWith("E"))
                    {
                        name = "BeldaZo Enterprise";
                    }
                    ProductType = string.IsNullOrEmpty(name) ? "None" : name;
                    SerialNumber = string.IsNullOrEmpty(user.serial) ? "None" : user.serial;
                }
            }
            catch(Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error,"UpdateActivationStatusInUserInfoViewModel");
            }
        }
        #endregion

        /// <summary>
        /// Makes the same request as UpdateActivationStatus, but keyed by userInfo.email and with
        /// no null check on the parsed user. Any values set before an exception stay in place.
        /// </summary>
        public void LoadUserInfo()
        {
            try
            {
                BeldaZoUserInfoEx user = new BeldaZoUserInfoEx();
                
                string Uri = CommonSettings.UserBaseURI, postString = "RetreiveUserInfo", appname = CommonSettings.ApplicationName,
                    apikey = CommonSettings.ApiKey;

                string content = new StreamReader(
                            WebRequest.Create(Uri + postString + "?Appname=" + appname + "&Apikey=" + apikey +
                                    "&Username=" + CommonSettings.userInfo.email).GetResponse().GetResponseStream()).ReadToEnd();
                if (content.Contains("UserPassword"))
                {
                    JavaScriptSerializer jsonSerializer = new JavaScriptSerializer();
                    user = jsonSerializer.Deserialize<BeldaZoUserInfoEx>(content);
                }
                
                var name = user.firstName + " " + user.lastName;
                Name = string.IsNullOrEmpty(name) ? "None" : name;
                Email = string.IsNullOrEmpty(user.email) ? "None" : user.email;
                name = user.subscription.Replace("A", "Active ");
                name = name.Replace("E", "Expired ");
                name = name.Replace("T", "Trial");
                name = name.Replace("L", "License");

                CreatedOn = string.IsNullOrEmpty(user.createdOn) ? "None" : user.createdOn;
                
                // Only exact matches are remapped, so the codes "ET" and "EL" are both shown as
                // "Free Level". Any other text is shown as expanded.
                if (name == "Expired Trial" || name == "Expired License")
                    License = "Free Level";
                else
                {
                    License = string.IsNullOrEmpty(name) ? "None" : name;
                }
                TotalActivations = string.IsNullOrEmpty(user.activations) ? "0" : user.activations;
                UsedActivations = string.IsNullOrEmpty(user.used) ? "0" : user.used;
                DayLeft = string.IsNullOrEmpty(user.daysLeft) ? "0" : user.daysLeft;

                name = user.product.Trim();
                if (name.StartsWith("P"))
                {
                    name = "BeldaZo Professional";
                }
                else if (name.StartsWith("H"))
                {
                    name = "BeldaZo Home";
                }
                else if (name.StartsWith("E"))
                {
                    name = "BeldaZo Enterprise";
                }
                ProductType = string.IsNullOrEmpty(name) ? "None" : name;
                SerialNumber = string.IsNullOrEmpty(user.serial) ? "None" : user.serial;
            }
            catch(Exception error)
            {
                ErrorAnalytics.ErrorLogAnalytics(error,"LoadUserInfoInUserInfoViewModel");
            }
        }

        #region "INotifyPropertyChanged Members"

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises PropertyChanged only when some view has subscribed.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        /// <summary>
        /// Returns false and skips the notification when object.Equals reports no change.
        /// CallerMemberName supplies the calling property's name.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value))
            {
                return false;
            }

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
        #endregion
    }
}
