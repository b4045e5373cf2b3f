/*
 * Signs a user in through Facebook or Google inside this window, then creates or links the account
 * on the app's web API and opens the main window. The constructor reads the saved culture into
 * LanguageName and LanguageId, then starts one provider flow. For Facebook, FacebookBrowser
 * navigates to an OAuth URL and facebookBrowser_Navigated catches the redirect. For Google,
 * GoogleBrowser shows a code page that GoogleBrowser_LoadCompleted scrapes. Both paths fetch the
 * profile, ask CheckMailId how the email is already registered, and hand off to LoadProfileInfo,
 * which creates the user, links the social login or logs in. LogInUser shares state through
 * CommonSettings: UpdateUrls may rewrite the base URIs that later calls read, and ValidateLogin
 * stores the user record that the subscription check uses.
 */
using Facebook;
using Google.Apis.Plus.v1;
using Google.Apis.Plus.v1.Data;
using BeldaZo.Common;
using BeldaZo.Model;
using BeldaZo.Views.Admin;
using BeldaZo.Views.User;
using LorroRen.Common;
using LorroRen.Model;
using static ST.Core.Lib.CheckNewUpdates;
using System;
using System.Collections.Specialized;
using System.IO;
using System.IO.IsolatedStorage;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Web.Script.Serialization;
using System.Windows;
using System.Windows.Navigation;
using System.Windows.Threading;
using System.Xml;
using Application = System.Windows.Application;
using NameValueCollection = System.Collections.Specialized.NameValueCollection;

namespace LorroRen.Views.User
{
    // The tree's global BeldaZoUserInfo (PascalCase) would win over the using above; the app reads this one.
    using BeldaZoUserInfo = LorroRen.Model.BeldaZoUserInfo;
    /// <summary>
    /// Interaction logic for SocialLogIn.xaml
    /// </summary>
    public partial class SocialLogIn : Window
    {
        /// <summary>
        /// The login window that opened this one; LogInUser closes it after the main window is
        /// shown.
        /// </summary>
        LoginMain m_main;
        /// <summary>
        /// Holds the raw Google authorization code scraped from the page, set just before it is
        /// exchanged for a token.
        /// </summary>
        public string m_initialAuthCode = string.Empty;
        /// <summary>
        /// Language defaults are English with id 1 until LoadSettings finds a matching saved
        /// culture; both values are sent when the account and its default settings are created.
        /// </summary>
        private int LanguageId = 1;
        private string LanguageName = "English";
        /// <summary>
        /// A SocialItem of 2 selects Google, and any other value starts the Facebook flow.
        /// LoadSettings runs first so the language fields are set before any account can be
        /// created.
        /// </summary>
        public SocialLogIn(int SocialItem, LoginMain Main)
        {
            this.InitializeComponent();
            m_main = Main;
            LoadSettings();

            if (SocialItem == 2)
            {
                this.LogInUsingGoogle();
            }
            else
            {
                LogInUsingFacebook();
            }
        }
        /// <summary>
        /// Attaches the navigation and message handlers before Navigate so the first redirect is
        /// seen. When GetLoginUrl returns null nothing is attached and the browser keeps its
        /// visibility. Each call adds the handlers again, so two calls would run them twice per
        /// navigation.
        /// </summary>
        private void LogInUsingFacebook()
        {
            try
            {
                string loginUrl = GetLoginUrl();
                if (loginUrl != null)
                {
                    FacebookBrowser.Navigated += new System.Windows.Navigation.NavigatedEventHandler(facebookBrowser_Navigated);
                    FacebookBrowser.MessageHook += new System.Windows.Interop.HwndSourceHook(webBrowser_MessageHook);
                    FacebookBrowser.Visibility = Visibility.Visible;
                    FacebookBrowser.Navigate(loginUrl);
                }
            }
            catch (Exception)
            {

            }
        }
        /// <summary>
        /// Message hook on the browser host. For message code 16 the Facebook browser is hidden and
        /// the message is marked handled. Every other message passes through with a zero result.
        /// </summary>
        private IntPtr webBrowser_MessageHook(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
        {
            try
            {
                if (msg == 16)//hide when  windows(facebook) close success.
                {
                    FacebookBrowser.Visibility = Visibility.Hidden;
                    handled = true;
                }
                return IntPtr.Zero;
            }
            catch (Exception)
            {
                return IntPtr.Zero;
            }
        }
        /// <summary>
        /// Runs after a successful Facebook redirect. It exchanges the code for a token, reads the
        /// profile and passes it on. The Facebook user id is also sent as the password, and
        /// SocialType comes from SocialMedia.FaceBook. Any exception is swallowed, which leaves the
        /// browser hidden and shows no message.
        /// </summary>
        public async void LoginSucceeded(FacebookOAuthResult oauthResult)
        {
            try
            {
                FacebookBrowser.Visibility = Visibility.Hidden;
                // GetAccessToken must finish first, because GetUser needs the token it returns;
                // both calls block the UI thread.
                var user = GetUser(GetAccessToken(oauthResult));
                string FirstName = user.first_name;
                string Id = user.id;
                string LastName = user.last_name;
                string Email = user.email;
                string SocialNetwork = "Facebook";
                string Password = Id;
                int SocialType = (int)SocialMedia.FaceBook;
                // A null result means either no existing account or a failed lookup;
                // LoadProfileInfo treats both as a new user.
                string Type = CheckMailId(Email);
                LoadProfileInfo(Type, SocialNetwork, FirstName, LastName, Email, Password, SocialType);
            }
            catch (Exception)
            {
            }
        }
        private static string GetMd5Hash(MD5 md5Hash, string input)
        {
            byte[] bytes = md5Hash.ComputeHash(Encoding.UTF8.GetBytes(input));
            StringBuilder strBuilder = new StringBuilder();
            for (int i = 0; i < bytes.Length; i++)
            {
                strBuilder.Append(bytes[i].ToString("x2"));
            }
            string md5Hashed = strBuilder.ToString();
            return md5Hashed;
        }
        /// <summary>
        /// Calls the Graph /me endpoint for the listed fields. The result is dynamic, so
        /// LoginSucceeded reads its members by name with no compile-time check.
        /// </summary>
        public static dynamic GetUser(string token)
        {
            var parameters = new
            {
                fields = "first_name,last_name,email,picture,gender",
                access_token = token
            };
            return new FacebookClient().Get("/me", parameters);
        }
        /// <summary>
        /// Exchanges the one-time code from the redirect for an access token. Under OAuth the
        /// redirect_uri must match the one GetLoginUrl sent, or the exchange is rejected.
        /// </summary>
        public static string GetAccessToken(FacebookOAuthResult oauthResult)
        {
            dynamic result = new FacebookClient().Get("/oauth/access_token", new
            {
                client_id = "YOUR_FACEBOOK_APP_ID",
                client_secret = "YOUR_FACEBOOK_APP_SECRET",
                redirect_uri = "https://www.facebook.com/connect/login_success.html",
                code = oauthResult.Code
            });

            return result.access_token;
        }
        /// <summary>
        /// Fires on every page load in the Facebook browser. Pages that are not the OAuth callback
        /// fail TryParseOAuthCallbackUrl and are ignored, so only the final redirect reaches the
        /// success or failure branch.
        /// </summary>
        void facebookBrowser_Navigated(object sender, System.Windows.Navigation.NavigationEventArgs e)
        {
            try
            {
                FacebookClient fb = new FacebookClient();
                FacebookOAuthResult oauthResult;

                if (!fb.TryParseOAuthCallbackUrl(e.Uri, out oauthResult))
                {
                    return;
                }

                if (oauthResult.IsSuccess)
                {
                    this.LoginSucceeded(oauthResult);
                }
                else
                {
                    this.LoginFailed(oauthResult);
                }
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// On a failed or denied callback the browser stays visible so the user can retry; the
        /// error details in result are not read.
        /// </summary>
        public void LoginFailed(FacebookOAuthResult result)
        {
            FacebookBrowser.Visibility = Visibility.Visible;
        }
        /// <summary>
        /// Builds the OAuth dialog URL with a code response and popup layout. Its redirect target
        /// must equal the one in GetAccessToken. It returns null on any error, and
        /// LogInUsingFacebook then skips navigation.
        /// </summary>
        public static string GetLoginUrl()
        {
            try
            {
                var parameters = new
                {
                    client_id = "YOUR_FACEBOOK_APP_ID",   //this is the app id from the create facebook app step
                    redirect_uri = "https://www.facebook.com/connect/login_success.html",
                    response_type = "code",
                    display = "popup",
                    scope = "email,publish_stream"
                };

                var fb = new FacebookClient();
                var loginUrl = fb.GetLoginUrl(parameters);
                return loginUrl.ToString();
            }
            catch (Exception)
            {
                return null;
            }
        }
        /// <summary>
        /// Reads CultureSettings.xml from the user's isolated store and maps its Culture element to
        /// LanguageName and LanguageId. When the file is absent or holds an unlisted code, both
        /// fields keep their previous values.
        /// </summary>
        private void LoadSettings()
        {
            try
            {
                IsolatedStorageFile CultureSettings = IsolatedStorageFile.GetUserStoreForDomain();
                // GetFileNames returns the names that match, so a length of zero means nothing has
                // been saved.
                if (CultureSettings.GetFileNames("CultureSettings.xml").Length != 0)
                {
                    StreamReader CultureReader = new StreamReader(new IsolatedStorageFileStream("CultureSettings.xml", FileMode.Open, CultureSettings));
                    using (XmlTextReader CultureTextReader = new XmlTextReader(CultureReader))
                    {
                        // A null resolver stops the reader from loading external DTDs or entities.
                        CultureTextReader.XmlResolver = null;
                        while (CultureTextReader.Read())
                        {
                            // Only nodes named Culture are acted on. If the file has several, each
                            // one that matches a listed code overwrites the last.
                            switch (CultureTextReader.Name)
                            {
                                case "Culture":
                                    // Codes are compared exactly and case-sensitively. For
                                    // example, "es" gives Spanish with id 7, "pt" and "pt-BR" both
                                    // give Portuguese with id 10, and an unlisted code such as
                                    // "en-GB" changes nothing.
                                    string langcode = CultureTextReader.ReadString();
                                    if (langcode == "es") //spanish
                                    {
                                        LanguageName = "Spanish";
                                        LanguageId = 7; //spanish
                                    }
                                    if (langcode == "hi") //hindi
                                    {
                                        LanguageName = "Hindi";
                                        LanguageId = 2;//hindi
                                    }
                                    if (langcode == "en-US")
                                    {
                                        LanguageName = "English";
                                        LanguageId = 1;// english
                                    }
                                    if (langcode == "pt" || langcode == "pt-BR")
                                    {
                                        LanguageName = "Portuguese";
                                        LanguageId = 10;//porturguese
                                    }
                                    if (langcode == "fr")
                                    {
                                        LanguageName = "French";
                                        LanguageId = 13;//french
                                    }
                                    if (langcode == "de")
                                    {
                                        LanguageName = "German";
                                        LanguageId = 15;//german
                                    }
                                    if (langcode == "ru")
                                    {
                                        LanguageName = "Russian";
                                        LanguageId = 5;//russian
                                    }
                                    if (langcode == "zh-Hans" || langcode == "zh")
                                    {
                                        LanguageName = "Chinese";
                                        LanguageId = 14;//chinese
                                    }
                                    if (langcode == "ja")
                                    {
                                        LanguageName = "Japanese";
                                        LanguageId = 4;//japanese
                                    }
                                    if (langcode == "ar-AE")
                                    {
                                        LanguageName = "Arabic";
                                        LanguageId = 6;//arabic
                                    }
                                    if (langcode == "bn-IN")
                                    {
                                        LanguageName = "Bengali";
                                        LanguageId = 9;//bengali
                                    }
                                    if (langcode == "ko")
                                    {
                                        LanguageName = "Korean";
                                        LanguageId = 3;//korean
                                    }
                                    if (langcode == "tr")
                                    {
                                        LanguageName = "Turkish";
                                        LanguageId = 11;//turkish
                                    }
                                    if (langcode == "it")
                                    {
                                        LanguageName = "Italian";
                                        LanguageId = 8;//italian
                                    }
                                    break;
                            }
                        }
                        CultureTextReader.Close();
                        CultureReader.Close();
                    }
                }

                // Releases the store handle whether or not the file was found.
                CultureSettings.Close();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadSettings");
            }
        }
		/// <summary>
		/// Opens the Google consent page in GoogleBrowser. The out-of-band redirect_uri makes
		/// Google show the code on a page instead of redirecting, and GoogleBrowser_LoadCompleted
		/// scrapes it from there. The scope value holds two scopes separated by a space.
		/// </summary>
		private void LogInUsingGoogle()
        {
            try
            {
                string authorizationUrl = string.Format(
               "https://accounts.google.com/o/oauth2/auth?" +
               "response_type=code&" +
               "client_id={0}&" +
               "redirect_uri={1}&" +
               "scope={2}",
               "YOUR_GOOGLE_CLIENT_ID",
               "urn:ietf:wg:oauth:2.0:oob",
              "https://www.googleapis.com/auth/plus.login https://www.googleapis.com/auth/userinfo.email");
                // A malformed URL would throw here and be logged through ErrorAnalytics; the
                // browser would then stay hidden.
                Uri url = new Uri(authorizationUrl);
                GoogleBrowser.Navigate(url);
                GoogleBrowser.Visibility = Visibility.Visible;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LogInUsingGoogle");
            }
        }
        /// <summary>
        /// Posts the scraped code to Google's token endpoint as form fields and returns the
        /// access_token field, not the refresh token. client_id and redirect_uri must match those
        /// in LogInUsingGoogle. It returns null on any network or parse error, and GetProfileInfo
        /// then sends an empty access_token.
        /// </summary>
        private string GetRefreshAuthCode(string initialauth)
        {
            try
            {
                string RefreshAuth = string.Empty;
                string posturl = "https://www.googleapis.com/oauth2/v3/token";
                using (WebClient client = new WebClient())
                {
                    byte[] responsebytes = client.UploadValues(posturl, new NameValueCollection()
                {
                    { "code", initialauth },
                    { "client_id", "YOUR_GOOGLE_CLIENT_ID" },
                    { "client_secret", "YOUR_GOOGLE_CLIENT_SECRET" },
                    { "redirect_uri", "urn:ietf:wg:oauth:2.0:oob" },
                    { "grant_type", "authorization_code" }
                });
                    string responsebody = Encoding.UTF8.GetString(responsebytes);
                    JavaScriptSerializer js = new JavaScriptSerializer();
                    AuthToken tok = js.Deserialize<AuthToken>(responsebody);
                    // Only access_token is read; the other fields of AuthToken are filled but
                    // ignored here.
                    RefreshAuth = tok.access_token;
                }
                return RefreshAuth;
            }
            catch (Exception)
            {
                return null;
            }
        }
        /// <summary>
        /// Shape of the token endpoint's JSON. JavaScriptSerializer matches property names to JSON
        /// keys, so these names follow the snake-case keys.
        /// </summary>
        private class AuthToken
        {
            public string access_token { get; set; }
            public string token_type { get; set; }
            public double expires_in { get; set; }
            public string refresh_token { get; set; }
            public string id_token { get; set; }
        }
        /// <summary>
        /// Calls isUserExists for the email and returns SignupType from the JSON reply;
        /// LoadProfileInfo compares it against "facebook", "gplus" and "normal". It returns null on
        /// any error, so a network failure looks the same as an unknown user.
        /// </summary>
        private string CheckMailId(string EmailId)
        {
            try
            {
                // The base URL falls back to a fixed host when ApiURLSetting is null; every URL
                // built in this class uses the same rule.
                String Url = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.service.example/") + "IMLAdvancedUserSettings/isUserExists" + "?Appname=" + "BeldaZoWindows" + "&Apikey=" + CommonSettings.ApiKey + "&Username=" + EmailId;
                WebRequest myrequest1 = WebRequest.Create(Url);
                WebResponse myResponse1 = myrequest1.GetResponse();
                StreamReader sr = new StreamReader(myResponse1.GetResponseStream());
                string results = sr.ReadToEnd();
                JavaScriptSerializer Serializer = new JavaScriptSerializer();
                UserInformation IMLUserInfo = new UserInformation();
                // If the reply deserializes to null, reading SignupType throws and the catch
                // returns null.
                IMLUserInfo = Serializer.Deserialize<UserInformation>(results);
                string SignupType = IMLUserInfo.SignupType;
                return SignupType;
            }
            catch (Exception)
            {
                return null;
            }
        }


        /// <summary>
        /// Registers a new account through AddNewUser and, on success, creates default settings and
        /// then logs in.
        /// </summary>
        private void InsertIntoTable(string FirstName, string LastName, string EmailId, string Password, int Type)
        {
            try
            {
                // Producttype is fixed to H, Language sends the name string rather than the id,
                // and SignUpType carries the SocialMedia value passed in.
                string Url = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.service.example/") + "IMLAdvancedUserSettings/AddNewUser" + "?Appname=" + "BeldaZoWindows" + "&Apikey=" + CommonSettings.ApiKey + "&Username=" + EmailId + "&Password=" + Password + "&Firstname=" + FirstName + "&Lastname=" + LastName + "&Language=" + LanguageName + "&Producttype=H" + "&SignUpType=" + Type;
                WebRequest myrequest1 = WebRequest.Create(Url);
                WebResponse myResponse1 = myrequest1.GetResponse();
                StreamReader sr = new StreamReader(myResponse1.GetResponseStream());
                string UserInfo = sr.ReadToEnd();
                // The four known error strings are checked before parsing, because none of them
                // would convert to an integer.
                if (UserInfo == LorroRen.Resources.Invalid_apikey || UserInfo == LorroRen.Resources.Invalid_application_name || UserInfo == LorroRen.Resources.Authentication_failed_Invalid_0 || UserInfo == "Failed to process Api")
                {
                    MessageWindow message = new MessageWindow(LorroRen.Resources.Failed_to_create_user0);
                    message.ShowDialog();
                    return;
                }
                else
                {
                    // A positive reply is the new user id and -1 means the email already exists;
                    // zero and other negatives show nothing. A reply that is not a number throws
                    // here and is swallowed silently.
                    int id = Convert.ToInt32(UserInfo);
                    if (id > 0)
                    {
                        MessageWindow message = new MessageWindow(LorroRen.Resources.User_created_successfully);
                        message.ShowDialog();
                        // Default settings must succeed before login is attempted. On failure the
                        // message is shown and this window stays open.
                        if (!SaveDefaultSettings(EmailId, Password))
                        {
                            MessageWindow mess = new MessageWindow(LorroRen.Resources.Failed_to_add_default_settings);
                            mess.ShowDialog();
                            return;
                        }
                        else
                        {
                            LogInUser(EmailId, Password);
                            this.Close();
                        }
                    }
                    else if (id == -1)
                    {
                        MessageWindow messageWindow = new MessageWindow(LorroRen.Resources.User_with_the_same_email_id_al);
                        messageWindow.ShowDialog();
                    }
                }
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Shows the DeviceName dialog modally to fill CommonSettings.Devicename. It then logs in
        /// to get the new user id and asks the server to create a language settings record copied
        /// from LanguageId. It returns true when a SettingID above zero comes back, and also for an
        /// unverified account after prompting an email check. It returns false otherwise or on any
        /// error.
        /// </summary>
        private bool SaveDefaultSettings(string email, string pwd)
        {
            try
            {
                DeviceName DeviceName = new DeviceName();
                DeviceName.ShowDialog();
                // An empty device name only shows a warning; the request continues with an empty
                // Friendlyname.
                if (string.IsNullOrEmpty(CommonSettings.Devicename))
                {
                    MessageWindow messageWindow = new MessageWindow(LorroRen.Resources.Cannot_get_the_device_friendly);
                    messageWindow.ShowDialog();
                }
                String Url = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.service.example/") + "BeldaZoUserWebApi/LoginandRetreiveUser" + "?Appname=" + "BeldaZoWindows" + "&Apikey=" + CommonSettings.Apikey + "&Username=" + email + "&Password=" + pwd;
                WebRequest myrequest = WebRequest.Create(Url);
                WebResponse myResponse = myrequest.GetResponse();
                StreamReader sr = new StreamReader(myResponse.GetResponseStream());
                string results = sr.ReadToEnd();

                BeldaZoUserInfo BeldaZoUserInfo = new BeldaZoUserInfo();
                // Only replies containing UserID are deserialized; otherwise the freshly
                // constructed object is what gets tested below.
                if (results.Contains("UserID"))
                {
                    JavaScriptSerializer Serializer = new JavaScriptSerializer();
                    BeldaZoUserInfo = Serializer.Deserialize<BeldaZoUserInfo>(results);
                }
                if (BeldaZoUserInfo != null && BeldaZoUserInfo.userID > 0)
                {
                    // Reads the culture again so LanguageId and LanguageName match the saved
                    // setting now. For example, with "fr" saved, Settingidtocopy is 13 and
                    // LanguageCode is French.
                    LoadSettings();
                    String Url1 = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.service.example/") + "BeldaZoAdvancedSettings/CreateNewLanguageSettings" + "?appname=" + CommonSettings.ApplicationName + "&apikey=" + CommonSettings.Apikey + "&Userid=" + BeldaZoUserInfo.userID + "&Devicename=" + CommonSettings.AuthInfo.ComputerID + "&Friendlyname=" + CommonSettings.Devicename + "&Createnew=true&Settingidtocopy=" + LanguageId + "&Newname=BeldaZo Default&Newdesc=Standard settings for BeldaZo" + "&Platform=1&LanguageCode=" + LanguageName;
                    WebRequest myrequest1 = WebRequest.Create(Url1);
                    WebResponse myResponse1 = myrequest1.GetResponse();
                    StreamReader sr1 = new StreamReader(myResponse1.GetResponseStream());
                    string results1 = sr1.ReadToEnd();
                    SettingsForDB SettingsForDB = new SettingsForDB();
                    if (results1.Contains("UserID"))
                    {
                        JavaScriptSerializer Serializer = new JavaScriptSerializer();
                        SettingsForDB = Serializer.Deserialize<SettingsForDB>(results1);
                    }
                    // Version recording starts on a background thread whether or not the settings
                    // call succeeded, using the UserID from the settings reply.
                    LoadVersionDetails(SettingsForDB.UserID);
                    if (SettingsForDB != null && SettingsForDB.SettingID > 0)
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
                else if (BeldaZoUserInfo != null && BeldaZoUserInfo.status.ToLower() == LorroRen.Resources.unverified)
                {
                    // Reached when userID is not positive and the lowercased status equals the
                    // unverified resource. Returning true sends InsertIntoTable on to LogInUser,
                    // where ValidateLogin reports unverified so no main window opens, and this
                    // window then closes.
                    MessageWindow messages = new MessageWindow(LorroRen.Resources.Check_your_email_and_verify);
                    messages.ShowDialog();
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "SaveDefaultSettings");
                return false;
            }
        }
        /// <summary>
        /// Reads Version from AppSettings.json in the working directory, or uses "1.1.1" when the
        /// file is missing. The value is posted from a new thread so the request does not block the
        /// UI. Errors inside the thread are logged by InsertIntoVersionTable; only file and parse
        /// errors reach this catch.
        /// </summary>
        public void LoadVersionDetails(int UserId)
        {
            try
            {
                string VersionPath = Directory.GetCurrentDirectory() + "//AppSettings.json";
                if (File.Exists(VersionPath))
                {
                    JavaScriptSerializer Serializer = new JavaScriptSerializer();
                    VersionSettings VersionSettings = new VersionSettings();
                    string myFileContents = File.ReadAllText(VersionPath);
                    VersionSettings = Serializer.Deserialize<VersionSettings>(myFileContents);
                    string Version = VersionSettings.Version.ToString();
                    // The lambda captures UserId and Version by value at this point, so later
                    // changes to the fields cannot affect it.
                    var thread = new Thread(() =>
                    {
                        InsertIntoVersionTable(UserId, Version);
                    });
                    thread.Start();
                }
                else
                {
                    var thread = new Thread(() =>
                    {
                        InsertIntoVersionTable(UserId, "1.1.1");
                    });
                    thread.Start();
                }

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadVersionDetailsInRegistration");
            }
        }
        /// <summary>
        /// Sends the version to InsertUpdateUserProVer under AdvancedBaseUrl, which UpdateUrls may
        /// have rewritten, with InsertOrUpdate set to 1. The reply text is read but not checked.
        /// </summary>
        public void InsertIntoVersionTable(int UserId, string Version)
        {
            try
            {
                string BaseUrl = CommonSettings.AdvancedBaseUrl;
                string ApiName = "InsertUpdateUserProVer";
                string ApplicationName = CommonSettings.ApplicationName;
                string Apikey = CommonSettings.ApiKey;
                String Url = BaseUrl + ApiName + "?Apikey=" + Apikey + "&Appname=" + ApplicationName + "&Userid=" + UserId + "&Platform=1" + "&Version=" + Version + "&InsertOrUpdate=" + 1;
                WebRequest myrequest = WebRequest.Create(Url);
                WebResponse myResponse = myrequest.GetResponse();
                StreamReader sr = new StreamReader(myResponse.GetResponseStream());
                string VersionInfo = sr.ReadToEnd();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "InsertIntoVersionTableInRegistration");
            }
        }
        /// <summary>
        /// Chooses the next step from the sign-up type the server holds for this email.
        /// </summary>
        private void LoadProfileInfo(string Type, string SocialNetwork, string FirstName, string LastName, string Email, string Password, int SocialType)
        {
            try
            {
                // Both a null result and the literal text "null" mean no account exists yet, so
                // one is created with these profile values.
                if (Type == "null" || Type == null)
                {
                    InsertIntoTable(FirstName, LastName, Email, Password, SocialType);
                }
                else if (Type == "facebook" && SocialType == 2)
                {
                    // The "facebook" type with SocialType 2, "gplus" with SocialType 1, and any
                    // "normal" account ask whether to link the social login. Any other combination
                    // falls through to a direct login.
                    MessageBoxResult result = MessageBox.Show("Do you want to Integrate " + SocialNetwork + " account to BeldaZo?", "Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question);
                    if (result == MessageBoxResult.Yes)
                    {
                        // Yes calls UpdateUserLoginWithSocialLogin and logs in only when the reply
                        // is exactly "Success"; No closes this window.
                        String Url = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.service.example/") + "IMLAdvancedUserSettings/UpdateUserLoginWithSocialLogin" + "?Apikey=" + CommonSettings.ApiKey + "&Appname=" + "BeldaZoWindows" + "&username=" + Email + "&password=" + Password + "&signUpType=" + SocialType;
                        WebRequest myrequest = WebRequest.Create(Url);
                        WebResponse myResponse = myrequest.GetResponse();
                        StreamReader sr = new StreamReader(myResponse.GetResponseStream());
                        string results = sr.ReadToEnd();
                        // Any other reply leaves this window open with no message.
                        if (results == "Success")
                        {
                            LogInUser(Email, Password);
                            this.Close();
                        }

                    }
                    else if (result == MessageBoxResult.No)
                    {
                        this.Close();
                    }

                }
                else if (Type == "gplus" && SocialType == 1)
                {
                    MessageBoxResult result = MessageBox.Show("Do you want to Integrate " + SocialNetwork + " account to BeldaZo?", "Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question);
                    if (result == MessageBoxResult.Yes)
                    {
                        String Url = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.service.example/") + "IMLAdvancedUserSettings/UpdateUserLoginWithSocialLogin" + "?Apikey=" + CommonSettings.ApiKey + "&Appname=" + "BeldaZoWindows" + "&username=" + Email + "&password=" + Password + "&signUpType=" + SocialType;
                        WebRequest myrequest = WebRequest.Create(Url);
                        WebResponse myResponse = myrequest.GetResponse();
                        StreamReader sr = new StreamReader(myResponse.GetResponseStream());
                        string results = sr.ReadToEnd();
                        if (results == "Success")
                        {
                            LogInUser(Email, Password);
                            this.Close();
                        }

                    }
                    else if (result == MessageBoxResult.No)
                    {
                        this.Close();
                    }

                }
                else if(Type == "normal")
                {
                    MessageBoxResult result = MessageBox.Show("Do you want to Integrate " + SocialNetwork + " account to BeldaZo?", "Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question);
                    if (result == MessageBoxResult.Yes)
                    {
                        String Url = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.service.example/") + "IMLAdvancedUserSettings/UpdateUserLoginWithSocialLogin" + "?Apikey=" + CommonSettings.ApiKey + "&Appname=" + "BeldaZoWindows" + "&username=" + Email + "&password=" + Password + "&signUpType=" + SocialType;
                        WebRequest myrequest = WebRequest.Create(Url);
                        WebResponse myResponse = myrequest.GetResponse();
                        StreamReader sr = new StreamReader(myResponse.GetResponseStream());
                        string results = sr.ReadToEnd();
                        if (results == "Success")
                        {
                            LogInUser(Email, Password);
                            this.Close();
                        }

                    }
                    else if (result == MessageBoxResult.No)
                    {
                        this.Close();
                    }
                }
                else
                {
                    // Reached when the existing sign-up type matches neither rule above, so the
                    // account is assumed to be already linked.
                    LogInUser(Email, Password);
                    this.Close();
                }
            }
            catch (Exception)
            {

            }
        }
        /// <summary>
        /// Fetches the Google+ profile with the token in the query string and deserializes it into
        /// the Person type. It contains no await, so it runs to completion on the calling UI
        /// thread.
        /// </summary>
        private async Task GetProfileInfo(string authtok)
        {
            try
            {
                string jsonresult = new StreamReader(((HttpWebRequest)HttpWebRequest.Create("https://www.googleapis.com/plus/v1/people/me?" + "access_token=" + authtok)).GetResponse().GetResponseStream()).ReadToEnd();
                JavaScriptSerializer js = new JavaScriptSerializer();
                Person person = new Person();
                person = js.Deserialize<Person>(jsonresult);
                string FirstName = person.Name.GivenName;
                string Id = person.Id;
                string LastName = person.Name.FamilyName;
                // Emails[0] throws when the profile has no email list. The catch then ends the
                // flow silently with the browser still visible.
                string Email = person.Emails[0].Value;
                string Type = CheckMailId(Email);
                GoogleBrowser.Visibility = Visibility.Hidden;
                // The profile is passed on unless all four fields are empty; one non-empty value
                // is enough.
                if (!(string.IsNullOrEmpty(FirstName) && string.IsNullOrEmpty(Id) && string.IsNullOrEmpty(LastName) && string.IsNullOrEmpty(Email)))
                {
                    // The Google id is sent as the password, as the Facebook id is in
                    // LoginSucceeded.
                    LoadProfileInfo(Type, "Google", FirstName, LastName, Email, Id, (int)SocialMedia.GooglePlus);
                }
            }
            catch (Exception)
            {

            }
        }
        /// <summary>
        /// Runs after each Google page load and reads the body HTML.
        /// </summary>
        private void GoogleBrowser_LoadCompleted(object sender, NavigationEventArgs e)
        {
            try
            {
                // The document is read through dynamic COM access, so a missing body throws and is
                // swallowed below.
                string title = ((dynamic)GoogleBrowser.Document).body.outerHTML;
                // On the out-of-band page, the code is cut from between "value" and "</body>". The
                // slice runs from "value" up to one character before "</body>", then drops 7
                // leading and 1 trailing characters. For example, value="abc"> directly before
                // </body> gives the slice value="abc" and the result abc. Any other markup in that
                // span yields wrong text or an exception.
                if (title.Contains("Please copy this code"))
                {
                    string RefreshAuth = string.Empty;
                    int start = title.IndexOf("value");
                    int end = title.IndexOf("</body>");
                    int substring = end - start;
                    substring = substring - 1;
                    string refineoutput = title.Substring(start, substring);
                    int outputlength = refineoutput.Length;
                    outputlength = outputlength - 8;
                    string result = refineoutput.Substring(7, outputlength);
                    this.m_initialAuthCode = result;
                    RefreshAuth = GetRefreshAuthCode(result);
                    // The task is not awaited, but GetProfileInfo never awaits, so it has already
                    // finished when this line returns.
                    var res = GetProfileInfo(RefreshAuth);
                }
                else if (title.Contains("You denied access to the application"))
                {
                    // On denial only the browser is hidden; the window stays open.
                    GoogleBrowser.Visibility = Visibility.Hidden;
                }

            }
            catch (Exception)
            {

            }
        }


        //**************LogIn**********//
        public void UpdateUrls(string EmailId)
        {
            // Asks isSecuredConnection about this user. Only a reply of exactly "false" rewrites
            // the five base URIs in CommonSettings to the configured API host. ValidateLogin,
            // ActivateUser and InsertIntoVersionTable read those URIs, and any other reply leaves
            // them unchanged.
            try
            {
                String BaseUrl = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.service.example/") + "IMLAdvancedUserSettings/";
                String ApiName = "isSecuredConnection";
                String ApplicationName = CommonSettings.ApplicationName;
                String Apikey = CommonSettings.ApiKey;
                String Url = BaseUrl + ApiName + "?appname=" + ApplicationName + "&apikey=" + Apikey + "&UserName=" + EmailId;
                WebRequest myrequest = WebRequest.Create(Url);
                WebResponse myResponse = myrequest.GetResponse();
                StreamReader sr = new StreamReader(myResponse.GetResponseStream());
                string results = sr.ReadToEnd();
                if (results == "false")
                {
                    CommonSettings.SettingsBaseURI = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.service.example/") + "BeldaZoSettingsWebApi/";
                    CommonSettings.UserBaseURI = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.service.example/") + "BeldaZoUserWebApi/";
                    CommonSettings.ReportBaseURI = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.service.example/") + "BeldaZoReportWebApi/";
                    CommonSettings.AdvancedBaseUrl = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.service.example/") + "BeldaZoAdvancedSettings/";
                    CommonSettings.AdvancedUserBaseUrl = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.service.example/") + "IMLAdvancedUserSettings/";
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "UpdateUrls");
            }
        }
        /// <summary>
        /// Logs in through LoginandRetreiveUser under UserBaseURI and maps the reply to a string
        /// code. "Success" is returned after the user is stored in CommonSettings.userInfo; the
        /// other codes are "unverified" and resource messages.
        /// </summary>
        private string ValidateLogin(string userid, string password)
        {
            try
            {
                String BaseUrl = CommonSettings.UserBaseURI;
                String ApiName = "LoginandRetreiveUser";
                String ApplicationName = CommonSettings.ApplicationName;
                String Apikey = CommonSettings.ApiKey;
                String Url = BaseUrl + ApiName + "?Appname=" + ApplicationName + "&Apikey=" + Apikey + "&Username=" + userid + "&Password=" + password;
                WebRequest myrequest = WebRequest.Create(Url);
                WebResponse myResponse = myrequest.GetResponse();
                StreamReader sr = new StreamReader(myResponse.GetResponseStream());
                string results = sr.ReadToEnd();
                // A reply of the text "null" shows the login-failed dialog. A user object whose
                // status is null throws on ToLower, so it reaches the catch and shows the same
                // dialog.
                if (results != "null" && results != null)
                {
                    BeldaZoUserInfo BeldaZoUserInfo = new BeldaZoUserInfo();
                    if (results.Contains("UserID"))
                    {
                        JavaScriptSerializer ser = new JavaScriptSerializer();
                        BeldaZoUserInfo = ser.Deserialize<BeldaZoUserInfo>(results);
                    }
                    if ((BeldaZoUserInfo != null) && (BeldaZoUserInfo.status.ToLower() == "ok"))
                    {
                        //Save user information to global User object                        
                        CommonSettings.userInfo = BeldaZoUserInfo;
                        return "Success";
                    }
                    else if ((BeldaZoUserInfo != null) && (BeldaZoUserInfo.status.ToLower() == "unverified"))
                    {
                        return "unverified";
                    }
                    else
                    {
                        return LorroRen.Resources.Invalid_User;
                    }
                }
                else
                {
                    MessageWindow text = new MessageWindow(LorroRen.Resources.Login_failed);
                    text.ShowDialog();
                    return LorroRen.Resources.Login_Failed1;
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "ValidateLoginInLogin");
                MessageWindow txt = new MessageWindow(LorroRen.Resources.Login_failed);
                txt.ShowDialog();
                return LorroRen.Resources.Login_Failed1;
            }
        }

        private void SaveDefaultLogin(string username)
        {
            try
            {
                BeldaZo.Model.User User = new BeldaZo.Model.User();
                User.UserName = username;
                JavaScriptSerializer UserSerializer = new JavaScriptSerializer();
                var t = UserSerializer.Serialize(User);
                System.IO.File.WriteAllText(Directory.GetCurrentDirectory() + "\\Login.json", t);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "SaveDefaultLoginInLogin");
            }
        }
        /// <summary>
        /// Activates this computer for the user through ActivateDevice. It returns 1 only for an
        /// exact "Success" reply, and -1 for any other reply or an error.
        /// </summary>
        private int ActivateUser(string userid, string computerid)
        {
            try
            {
                String BaseUrl = CommonSettings.UserBaseURI;
                String ApiName = "ActivateDevice";
                String ApplicationName = CommonSettings.ApplicationName;
                String Apikey = CommonSettings.ApiKey;
                String Url = BaseUrl + ApiName + "?appname=" + ApplicationName + "&apikey=" + Apikey + "&username=" + userid + "&Computername=" + computerid;
                WebRequest myrequest = WebRequest.Create(Url);
                WebResponse myResponse = myrequest.GetResponse();
                StreamReader sr = new StreamReader(myResponse.GetResponseStream());
                string results = sr.ReadToEnd();
                if (results == "Success")
                {
                    return 1;
                }
                return -1;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "ActivateUserInLogin");
                return -1;
            }
        }
        /// <summary>
        /// Runs the full login. UpdateUrls comes first so the base URIs are settled before
        /// ValidateLogin reads them. Any result other than "Success" ends here without a message
        /// from this method.
        /// </summary>
        private void LogInUser(string Email, string Password)
        {
            try
            {
                UpdateUrls(Email);
                string UserValid = ValidateLogin(Email, Password);
                if (UserValid == "Success")
                {
                    // A subscription string without "L" triggers device activation. When
                    // activation succeeds, login is validated again so userInfo is refreshed.
                    if (!CommonSettings.userInfo.subscription.Contains("L"))
                    {
                        if (ActivateUser(CommonSettings.userInfo.email, CommonSettings.AuthInfo.ComputerID) > 0)
                        {
                            UserValid = ValidateLogin(Email, Password);
                        }
                    }
                }
                if (UserValid == "Success")
                {
                    string Subitem = CommonSettings.userInfo.subscription;
                    string days = CommonSettings.userInfo.daysLeft;
                    double leftdays = 0;
                    // daysLeft is cut to at most two decimals before parsing. For example,
                    // "12.3456" has its dot at index 2 and 7-2+1=6 exceeds 3, so it becomes
                    // "12.34". With "5.5", 3-1+1=3 does not exceed 3, so it stays.
                    if (!string.IsNullOrEmpty(days))
                    {
                        int index = days.IndexOf(".");
                        if (index >= 0 && days.Length - index + 1 > 3)
                        {
                            days = days.Substring(0, index + 3);
                        }
                        leftdays = Convert.ToDouble(days);
                    }
                    // A subscription starting with "A" opens the main window directly, with
                    // daysLeft rounded to a whole number. Convert.ToInt32 rounds half to even, so
                    // 12.34 gives "12" and 2.5 gives "2".
                    if (Subitem.StartsWith("A"))
                    {
                        CommonSettings.userInfo.daysLeft = (Convert.ToInt32(leftdays)).ToString();
                        // Window work is marshalled to the UI thread through the dispatcher, and
                        // the login window closes after the main window is shown.
                        Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, new Action(() =>
                        {
                            BELDAZO.MainWindow MainWindow = new BELDAZO.MainWindow();
                            MainWindow.Show();
                            m_main.Close();
                        }));
                    }
                    else
                    {
                        // Other subscriptions show the expired form modally; after it closes, the
                        // app is marked free level. A PurchaseOperation of "Buy" opens the
                        // subscription page and requests shutdown. Otherwise the main window opens
                        // at free level.
                        Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, new Action(() =>
                        {
                            ExpiredSubscriptionForm ExpiredSubscriptionForm = new ExpiredSubscriptionForm(Email, Password);
                            ExpiredSubscriptionForm.ShowDialog();
                            CommonSettings.bFreeLevel = true;
                            if (CommonSettings.PurchaseOperation == "Buy")
                            {
                                System.Diagnostics.Process.Start("http://subscribe.service.example");
                                this.Close();
                                Application.Current.Shutdown();
                            }
                            BELDAZO.MainWindow MainWindow = new BELDAZO.MainWindow();
                            MainWindow.Show();
                            m_main.Close();
                        }));
                    }
                }
            }
            catch (System.Exception)
            {
            }
        }
    }
}
