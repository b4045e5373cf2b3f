/*
 * Runs the login page of a WPF window: it fills in the user name saved in Login.json in the
 * working directory, and when Login is clicked it passes the typed name and password to a
 * background thread. That thread calls UpdateUrls, which may switch the shared API base URL. It
 * then calls ValidateLogin, which posts the credentials and, on success, stores the user in
 * CommonSettings.userInfo; for some subscriptions ActivateUser registers the computer and the
 * login is repeated. The result leads to the main window, an expired-subscription dialog or an
 * error message, each shown through the application dispatcher. Other buttons navigate the host
 * frame to registration or password recovery, or open a social login window.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Threading;
using System.Web.Script.Serialization;
using BeldaZo.Common;
using BeldaZo.Model;
using System.Windows;
using System.Windows.Controls;
using BeldaZo.ViewModel.User;
using Newtonsoft.Json;
using LorroRen;
using LorroRen.Common;
using LorroRen.Model;
using Application = System.Windows.Application;
using MessageBox = System.Windows.MessageBox;
using TextBox = System.Windows.Controls.TextBox;

namespace BeldaZo.Views.User
{
    // The tree's global BeldaZoUserInfo (PascalCase) would win over the using above; the app reads this one.
    using BeldaZoUserInfo = LorroRen.Model.BeldaZoUserInfo;
    /// <summary>
    /// Login.xaml 의 상호 작용 논리
    /// </summary>
    public partial class Login : Page
    {
        /// <summary>
        /// Host window: its UserFrame is the target for page navigation, and it is closed once the
        /// main window opens.
        /// </summary>
        LoginMain m_main;
        LoginViewModel viewmodel;
        public Login(LoginMain main)
        {
            InitializeComponent();
            // Expects the XAML to set DataContext to a LoginViewModel; otherwise viewmodel is null
            // and the next line throws.
            viewmodel = DataContext as LoginViewModel;
            viewmodel.m_main = main;
            m_main = main;
            // Runs before the two copies below, so a remembered user name reaches the view model
            // as well as the text box.
            this.LoadDefaultLogin();
            viewmodel.UserName = this.User.Text;
            viewmodel.Password = this.passwordBox.Password;
        }
        /// <summary>
        /// Reads Login.json from the current directory and restores only UserName into the text
        /// box. A missing file leaves the box unchanged, and a parse error is logged instead of
        /// thrown.
        /// </summary>
        private void LoadDefaultLogin()
        {
            try
            {
                string strloginDetails = Directory.GetCurrentDirectory();
                strloginDetails += "\\Login.json";
                if (File.Exists(strloginDetails))
                {
                    string strjson = File.ReadAllText(strloginDetails);
                    JavaScriptSerializer jsObj = new JavaScriptSerializer();
                    BeldaZo.Model.User user = new Model.User();
                    user = jsObj.Deserialize<BeldaZo.Model.User>(strjson);
                    this.User.Text = user.UserName;
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadDefaultLoginInLogin");
            }
        }
        /// <summary>
        /// Replaces the current page in the host frame with a registration page that shares the
        /// same host window.
        /// </summary>
        private void createaccount_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Registration reg = new Registration(m_main);
                m_main.UserFrame.Navigate(reg);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "createaccount_ClickInLogin");
            }
        }

        /// <summary>
        /// Like createaccount_Click, but navigates the host frame to the password-recovery page.
        /// </summary>
        private void ForgetPassword_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                ForgotPassword forgot = new ForgotPassword(m_main);
                m_main.UserFrame.Navigate(forgot);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "ForgetPassword_ClickInLogin");
            }

        }

        /// <summary>
        /// Reads both fields here on the UI thread, because WPF controls can't be read from the
        /// worker thread that LoginUser runs on. The busy ring stays visible until a LoginUser path
        /// hides it or closes the window.
        /// </summary>
        private void Login_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                string UserName = User.Text;
                string Password = this.passwordBox.Password;
                this.RingControl.Visibility = Visibility.Visible;
                Thread thrLogin = new Thread(() => LoginUser(UserName, Password));
                thrLogin.Start();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Login_ClickInLogin");
            }

        }
        /// <summary>
        /// Counterpart of LoadDefaultLogin: it overwrites Login.json with a User object that has
        /// only UserName set, so the next start shows this name. The password is not written.
        /// </summary>
        void SaveDefaultLogin(string username)
        {
            try
            {
                BeldaZo.Model.User user = new Model.User();
                user.UserName = username;
                JavaScriptSerializer jsObj = new JavaScriptSerializer();
                string strjson = jsObj.Serialize(user);
                string strloginDetails = Directory.GetCurrentDirectory();
                strloginDetails += "\\Login.json";
                File.WriteAllText(strloginDetails, strjson);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "SaveDefaultLoginInLogin");
            }
        }
        /// <summary>
        /// Calls the device-activation endpoint with the settings, user and computer name in the
        /// query string. It returns 1 only when the body is exactly "Success" and -1 for any other
        /// body or any exception.
        /// </summary>
        int ActivateUser(string userid, string computerid)
        {
            try
            {
                string webaddr = BeldaZo.Common.CommonSettings.UserBaseURI;
                string strwebaddr = "ActivateDevice";
                string AppName = BeldaZo.Common.CommonSettings.ApplicationName;
                string ApiKey = BeldaZo.Common.CommonSettings.ApiKey;
                var httpWebRequest = (HttpWebRequest)WebRequest
                  .Create(webaddr + strwebaddr + "?appname=" + AppName + "&apikey=" + ApiKey +
                      "&username=" + userid + "&Computername=" + computerid);

                var httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
                string response;
                using (var streamReader = new
                StreamReader(httpResponse.GetResponseStream()))
                {
                    response = streamReader.ReadToEnd();

                }

                if (response == "Success")
                {
                    return 1;
                }
                else
                {
                    return -1;
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "ActivateUserInLogin");
                return -1;
            }
        }
        /// <summary>
        /// Asks the server whether this user is secured. Only a Success/200 reply whose
        /// responseContent is the string "false" changes CommonSettings.NewVersionBaseUrl, to the
        /// configured ApiURLSetting (or a built-in default) plus "v2.1/". Every other reply, and
        /// any error, leaves the URL as it is.
        /// </summary>
        public void UpdateUrls(string EmailId)
        {
            try
            {
                string webaddr = BeldaZo.Common.CommonSettings.NewVersionBaseUrl;
                string strwebaddr = "isUserSecured";
                string AppName = BeldaZo.Common.CommonSettings.ApplicationName;
                string ApiKey = BeldaZo.Common.CommonSettings.ApiKey;
                var httpWebRequest = (HttpWebRequest)WebRequest
                  .Create(webaddr + strwebaddr + "?Username=" + EmailId);
                httpWebRequest.Headers.Add("ApiKey:" + ApiKey);
                httpWebRequest.Headers.Add("AppName:" + AppName);

                var httpResponse = (HttpWebResponse)httpWebRequest.GetResponse();
                string response;
                using (var streamReader = new
                StreamReader(httpResponse.GetResponseStream()))
                {
                    response = streamReader.ReadToEnd();
                }
                // ReadToEnd returns an empty string rather than null, so this test always passes;
                // malformed JSON throws and is caught below.
                if (response != null)
                {
                    dynamic blogObject;
                    blogObject = JsonConvert.DeserializeObject(response);
                    string responseStatus = blogObject.responseStatus.status;
                    string responseContent = blogObject.responseStatus.statusCode;

                    if (responseStatus.Equals("Success") && responseContent.Equals("200"))
                    {
                        if ((string)blogObject.responseContent == "false")
                        {
                            CommonSettings.NewVersionBaseUrl = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "https://apibeta.vendor.example/") + "v2.1/";
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "UpdateUrls");
            }
        }
        /// <summary>
        /// Returns one of four results: "Success" (after storing the user in
        /// CommonSettings.userInfo), "unverified", the Invalid_User resource text, or Login_Failed1
        /// for a reply that is not Success/200 or for any exception. Callers compare against the
        /// first two literally.
        /// </summary>
        string ValidateLogin(string userid, string password)
        {
            try
            {
                // Read at call time, so a switch made by UpdateUrls just before this call takes
                // effect here.
                string webaddr = BeldaZo.Common.CommonSettings.NewVersionBaseUrl;
                string strwebaddr = "LoginAndRetrieveUser";
                string AppName = BeldaZo.Common.CommonSettings.ApplicationName;
                string ApiKey = BeldaZo.Common.CommonSettings.ApiKey;
                // The JSON body carries the credentials as key1 (user) and key2 (password).
                var data = new JavaScriptSerializer().Serialize(new { key1 = userid, key2 = password });
                using (WebClient wc = new WebClient())
                {
                    wc.Headers.Add("ApiKey:" + ApiKey);
                    wc.Headers.Add("AppName:" + AppName);
                    wc.Headers.Add("Content-Type:application/json");
                    Uri uri = new Uri(webaddr + strwebaddr);
                    dynamic blogObject = JsonConvert.DeserializeObject(wc.UploadString(uri, "POST", data.ToString()));
                    if (blogObject != null)
                    {
                        string status = blogObject.responseStatus.status;
                        string responseStatus = blogObject.responseStatus.statusCode;

                        if (status.Equals("Success") && responseStatus.Equals("200"))
                        {
                            // Runs before the status check below, so it runs on every Success/200
                            // reply, even when the account status then rejects the login.
                            ChangeStartUpType();
                            BeldaZoUserInfo imUser = new BeldaZoUserInfo();
                            imUser.userID = blogObject.responseContent.UserID;
                            imUser.username = blogObject.responseContent.Username;
                            imUser.email = blogObject.responseContent.Email;
                            imUser.firstName = blogObject.responseContent.FirstName;
                            imUser.lastName = blogObject.responseContent.LastName;
                            imUser.language = blogObject.responseContent.Language;
                            imUser.product = blogObject.responseContent.Product;
                            imUser.status = blogObject.responseContent.Status;
                            imUser.subscription = blogObject.responseContent.Subscription;
                            imUser.daysLeft = blogObject.responseContent.DaysLeft;

                            // The status is compared case-insensitively; for example "OK" or "ok"
                            // both count as a successful login. A null status throws and ends as
                            // Login_Failed1.
                            if (imUser != null && imUser.status.ToLower() == "ok")
                            {
                                CommonSettings.userInfo = imUser;
                                return "Success";
                            }
                            else
                            {
                                if (imUser != null && imUser.status.ToLower() == "unverified")
                                {
                                    return "unverified";
                                }
                                return LorroRen.Resources.Invalid_User;
                            }
                        }
                    }
                }
                return LorroRen.Resources.Login_Failed1;
            }
            catch (Exception ex)
            {
                // Failures that contain the 403 Forbidden message are not logged; like every other
                // exception, they still return Login_Failed1.
                if (!ex.Message.Contains("The remote server returned an error: (403) Forbidden."))
                {
                    ErrorAnalytics.ErrorLogAnalytics(ex, "ValidateLoginInLogin");
                }
                return LorroRen.Resources.Login_Failed1;
            }


        }
        /// <summary>
        /// Starts cmd.exe with no window and with output redirected, then sets arguments that
        /// configure a service named ClientService for delayed automatic start and start it. Every
        /// exception is swallowed, so login carries on whatever happens here.
        /// </summary>
        private void ChangeStartUpType()
        {
            try
            {
                ProcessStartInfo info = new ProcessStartInfo();
                info.RedirectStandardError = true;
                info.RedirectStandardOutput = true;
                info.UseShellExecute = false;
                info.CreateNoWindow = true;
                info.FileName = "cmd.exe";
                Process process = new Process();
                process.StartInfo = info;
                process.Start();
                info.Arguments = "/user:Administrator \"cmd /K sc config ClientService start=delayed-auto\"";
                process.Start();
                info.Arguments = "net start \"ClientService\"";
                process.Start();
            }
            catch (Exception ex)
            {

            }
        }
        /// <summary>
        /// Runs on the worker thread started by Login_Click. Each UI step goes through
        /// Dispatcher.Invoke, which blocks this thread until the dialog is closed. Each error path
        /// hides the busy ring after its message is dismissed.
        /// </summary>
        private void LoginUser(string username, string password)
        {
            try
            {
                if (string.IsNullOrEmpty(username))
                {
                    Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, new System.Action(() =>
                    {
                        BeldaZo.Views.Admin.MessageWindow MsgBox = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Login_Failed_Enter_UserName);
                        MsgBox.ShowDialog();
                        this.RingControl.Visibility = Visibility.Hidden;
                    }));
                }
                else if (string.IsNullOrEmpty(password))
                {
                    Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, new System.Action(() =>
                    {
                        BeldaZo.Views.Admin.MessageWindow MsgBox = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Login_Failed_Enter_Password);
                        MsgBox.ShowDialog();
                        this.RingControl.Visibility = Visibility.Hidden;
                    }));
                }
                else
                {
                    if (username != null && password != null)
                    {
                        // Must come before ValidateLogin, which reads the base URL that this call
                        // may replace.
                        this.UpdateUrls(username);
                        string loginstatus = ValidateLogin(username, password);
                        if (loginstatus == "unverified")
                        {
                            Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, new Action(() =>
                                {
                                    // Shows a dialog built from the current text box value,
                                    // trimmed, rather than from the captured username.
                                    LorroRen.Views.User.CustomMessageBox MsgBox = new LorroRen.Views.User.CustomMessageBox(User.Text.Trim());
                                    MsgBox.ShowDialog();
                                    this.RingControl.Visibility = Visibility.Hidden;
                                }));

                            return;
                        }
                        // Saves the name for the next start only after a successful login.
                        // Subscriptions without "L" also activate this computer; if activation
                        // returns 1, login is validated again so userInfo is refreshed. If
                        // activation fails, the first "Success" is kept.
                        if (loginstatus == "Success")
                        {

                            this.SaveDefaultLogin(username);
                            if (!CommonSettings.userInfo.subscription.Contains("L"))
                            {
                                if (ActivateUser(CommonSettings.userInfo.email, CommonSettings.AuthInfo.ComputerID) > 0)
                                {
                                    loginstatus = ValidateLogin(username, password);
                                }
                            }
                        }
                        if (loginstatus == "Success")
                        {
                            string subscriptionType = CommonSettings.userInfo.subscription;
                            string strDaysLeft = CommonSettings.userInfo.daysLeft;
                            double DaysLeft = 0;
                            // Keeps at most two decimal places before converting. For example,
                            // "12.3456" has the dot at index 2 and length 7, so 7 - 2 + 1 = 6 > 3
                            // and it becomes "12.34"; "12.5" gives 3, so it stays as is. An empty
                            // or null value leaves DaysLeft at 0.
                            if (!string.IsNullOrEmpty(strDaysLeft))
                            {
                                int ndx = strDaysLeft.IndexOf(".");
                                if (ndx >= 0 && (strDaysLeft.Length - ndx) + 1 > 3)
                                {
                                    strDaysLeft = strDaysLeft.Substring(0, ndx + 3);
                                }
                                DaysLeft = Convert.ToDouble(strDaysLeft);
                            }
                            // A subscription starting with "A" counts as active. daysLeft is
                            // stored rounded to a whole number by Convert.ToInt32; for example,
                            // 12.56 becomes "13".
                            if (subscriptionType.StartsWith("A"))
                            {
                                CommonSettings.userInfo.daysLeft = Convert.ToInt32(DaysLeft).ToString();
                                Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, new System.Action(() =>
                                {
                                    BELDAZO.MainWindow window = new BELDAZO.MainWindow();
                                    window.Show();
                                    m_main.Close();
                                }));

                            }
                            else
                            {
                                Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, new System.Action(() =>
                                {
                                    // Every other subscription first shows the
                                    // expired-subscription dialog, which receives the credentials,
                                    // and then turns on free level. If the dialog leaves
                                    // PurchaseOperation set to "Buy", the subscription page opens
                                    // in the browser and the application shuts down. Otherwise the
                                    // main window opens as usual.
                                    BeldaZo.Views.Admin.ExpiredSubscriptionForm expiredsubscription = new Views.Admin.ExpiredSubscriptionForm(username, password);
                                    expiredsubscription.ShowDialog();
                                    CommonSettings.bFreeLevel = true;
                                    if (CommonSettings.PurchaseOperation == "Buy")
                                    {
                                        System.Diagnostics.Process.Start("http://subscribe.vendor.example");
                                        m_main.Close();
                                        Application.Current.Shutdown();
                                        return;
                                    }
                                    BELDAZO.MainWindow window = new BELDAZO.MainWindow();
                                    window.Show();
                                    m_main.Close();
                                }));
                            }

                        }
                        else
                        {
                            // Reached for Invalid_User, Login_Failed1 or any other non-Success
                            // result left after activation.
                            Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, new System.Action(() =>
                            {
                                BeldaZo.Views.Admin.MessageWindow MsgBox = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Login_failed);
                                MsgBox.ShowDialog();
                                this.RingControl.Visibility = Visibility.Hidden;
                            }));
                        }
                    }
                    else
                    {
                        Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, new System.Action(() =>
                        {
                            BeldaZo.Views.Admin.MessageWindow MsgBox = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Login_Failed1);
                            MsgBox.ShowDialog();
                            this.RingControl.Visibility = Visibility.Hidden;
                        }));
                    }
                }


            }
            catch (Exception ex)
            {
                // Any exception in the flow, including a failed number conversion of daysLeft,
                // ends with the generic failure message and hides the busy ring.
                Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, new System.Action(() =>
                {
                    BeldaZo.Views.Admin.MessageWindow MsgBox = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Login_Failed1);
                    MsgBox.ShowDialog();
                    this.RingControl.Visibility = Visibility.Hidden;
                }));
            }

        }

        /// <summary>
        /// Opens a separate social login window for Facebook. It gets the host window, and the enum
        /// is passed as its integer value.
        /// </summary>
        private void BtnFb_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                LorroRen.Views.User.SocialLogIn win = new LorroRen.Views.User.SocialLogIn((int)SocialMedia.FaceBook, m_main);
                win.Show();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "BtnFb_Click");
            }
        }

        /// <summary>
        /// Same as BtnFb_Click, but for the GooglePlus value.
        /// </summary>
        private void BtnGp_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                LorroRen.Views.User.SocialLogIn win = new LorroRen.Views.User.SocialLogIn((int)SocialMedia.GooglePlus, m_main);
                win.Show();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "BtnGp_Click");
            }
        }
    }
}
