/*
 * Backs the login form. It validates the user name and password, then signs in against the user
 * service. On success it saves the credentials to Login.json in the current directory, publishes
 * the returned user in CommonSettings.userInfo, opens the main window and closes the host. The
 * constructor reads Login.json back when the file exists and fills the form only if the saved
 * Remember flag is true. Passwords in the file are Windows DPAPI ciphertext in Base64, tied to the
 * current user account, and are decrypted on load.
 */
namespace BeldaZo.ViewModel.User
{
    using GalaSoft.MvvmLight.Command;
    using BeldaZo.Common;
    using BeldaZo.Views.User;
    using LorroRen.Common;
    using LorroRen.Model;
    using System;
    using System.ComponentModel;
    using System.IO;
    using System.Net;
    using System.Security.Cryptography;
    using System.Text;
    using System.Web;
    using System.Windows;
    using System.Web.Script.Serialization;

    public class LoginViewModel:System.ComponentModel.INotifyPropertyChanged
    {
        private string _UserName;
        private string _Password;
        private bool _Remember;
        /// <summary>
        /// Host window. It is closed after a successful login, so it must be set before Submit
        /// runs.
        /// </summary>
        public LoginMain m_main;
        /// <summary>
        /// The user object last built by SaveDefaultLogin for writing to Login.json.
        /// </summary>
        public BeldaZo.Model.User m_objUser;

        public string UserName
        {
            get { return _UserName; }
            set
            {
                _UserName = value;
                OnPropertyChanged("UserName");
            }
        }

        public string Password
        {
            get { return _Password; }
            set
            {
                _Password = value;
                OnPropertyChanged("Password");
            }
        }

        public bool Remember
        {
            get { return _Remember; }
            set
            {
                _Remember = value;
                OnPropertyChanged("Remember");
            }
        }

        /// <summary>
        /// Replaced by a real command in the constructor.
        /// </summary>
        public RelayCommand<object> Submit { get; set; } = null;

        public LoginViewModel()
        {
            try
            {
                Submit = new RelayCommand<object>(OnLogin);

                // The path is built from the current directory, not the executable's folder, so
                // which file is found depends on where the process was started.
                if (File.Exists(Directory.GetCurrentDirectory() + "\\Login.json"))
                {
                    LoadDefaultLogin();
                }

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoginViewModel");

            }
        }

        /// <summary>
        /// Writes UserName, the protected Password and Remember as JSON, overwriting any earlier
        /// file. The file is written even when Remember is false; LoadDefaultLogin then ignores its
        /// contents.
        /// </summary>
        private void SaveDefaultLogin()
        {
            try
            {
                m_objUser = new BeldaZo.Model.User();
                m_objUser.UserName = UserName;
                m_objUser.Password = ProtectPassword(Password);
                m_objUser.IsRemember = Remember;

                JavaScriptSerializer _javaScriptSerialize = new JavaScriptSerializer();
                string strJson = _javaScriptSerialize.Serialize(m_objUser);

                string strCurDir = Directory.GetCurrentDirectory();
                File.WriteAllText(strCurDir + "\\Login.json", strJson);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "SaveDefaultLoginInLoginViewModel");
            }

        }

        private void OnLogin(object obj)
        {
            try
            {
                LoginUser();

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "SaveDefaultLoginInLoginViewModel");
            }

        }

        /// <summary>
        /// If the file parses to null or has IsRemember false, the form is left empty.
        /// </summary>
        private void LoadDefaultLogin()
        {
            try
            {
                string strCurDir = Directory.GetCurrentDirectory();
                string strJson = File.ReadAllText(strCurDir + "\\Login.json");
                JavaScriptSerializer json_serializer = new JavaScriptSerializer();
                BeldaZo.Model.User objUser = new BeldaZo.Model.User();
                objUser = json_serializer.Deserialize<BeldaZo.Model.User>(strJson);
                if (objUser == null || !objUser.IsRemember)
                    return;

                this.UserName = objUser.UserName;
                this.Password = UnprotectPassword(objUser.Password);
                this.Remember = objUser.IsRemember;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadDefaultLoginInLoginViewModel");
            }

        }

        /// <summary>
        /// Encrypts with DPAPI in CurrentUser scope, so only the same Windows account can decrypt
        /// the result. Null or empty input is returned unchanged, so an empty field is never
        /// encrypted.
        /// </summary>
        private static string ProtectPassword(string password)
        {
            if (string.IsNullOrEmpty(password))
                return password;
            byte[] data = ProtectedData.Protect(Encoding.UTF8.GetBytes(password), null, DataProtectionScope.CurrentUser);
            return Convert.ToBase64String(data);
        }

        /// <summary>
        /// Reverses ProtectPassword. Text that is not valid Base64, or that the current account
        /// cannot decrypt, is returned exactly as stored and fills the password box as it is.
        /// </summary>
        private static string UnprotectPassword(string stored)
        {
            if (string.IsNullOrEmpty(stored))
                return stored;
            try
            {
                byte[] data = ProtectedData.Unprotect(Convert.FromBase64String(stored), null, DataProtectionScope.CurrentUser);
                return Encoding.UTF8.GetString(data);
            }
            catch (FormatException)
            {
                return stored;
            }
            catch (CryptographicException)
            {
                return stored;
            }
        }

        private void LoginUser()
        {
            try
            {
                // Checks run in order, empty name first and then empty password. Each failure
                // shows a message and sends no request.
                if (string.IsNullOrEmpty(UserName))
                {
                    BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Login_Failed_Enter_LOGIN_name0);
                    messageWindow.ShowDialog();
                    return;
                }
                else if (string.IsNullOrEmpty(Password))
                {
                    BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow( "Login Failed! Enter password");
                    messageWindow.ShowDialog();
                    return;
                }
                else
                {
                    string username = UserName;
                    string password = Password;

                    if (username != null && password != null)
                    {
                        string baseapiURl = CommonSettings.UserBaseURI;
                        string getBaseToken = "LoginandRetreiveUser";
                        string strAppName = CommonSettings.ApplicationName;
                        string apiKey = CommonSettings.ApiKey;

                       string  url = baseapiURl + getBaseToken + "?Appname=" + strAppName + "&Apikey=" + apiKey + "&Username=" + HttpUtility.UrlEncode(username) + "&Password=" + HttpUtility.UrlEncode(password);
                        WebRequest request = WebRequest.Create(url);

                        WebResponse response = request.GetResponse();
                        var stream = new StreamReader(response.GetResponseStream()).ReadToEnd();
                        BeldaZoUserInfo userResponse = new BeldaZoUserInfo();

                        // The body is parsed only when it contains "UserID". Otherwise
                        // userResponse stays the freshly constructed instance, and its status
                        // decides the outcome.
                        if (stream.Contains("UserID"))
                        {
                            JavaScriptSerializer json_serializer = new JavaScriptSerializer();
                            userResponse = json_serializer.Deserialize<BeldaZoUserInfo>(stream);
                        }

                        // status is lower-cased before the comparison, so "OK" and "ok" both count
                        // as success.
                        if (userResponse != null && userResponse.status.ToLower() == "ok")
                        {
                            // Credentials are saved before CommonSettings.userInfo is assigned.
                            // That assignment happens before the main window is created, so
                            // anything the window builds already sees the signed-in user. The host
                            // is closed last.
                            this.SaveDefaultLogin();  
                            CommonSettings.userInfo = userResponse;

                            BELDAZO.MainWindow mainWindow = new BELDAZO.MainWindow();
                            mainWindow.Show();
                            this.m_main.Close();
                        }
                        else
                        {
                            BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow(  LorroRen.Resources.Login_Failed2);
                            messageWindow.ShowDialog();
                            return;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Network and parse failures are only logged; no message window is shown.
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoginUserInLoginViewModel");
            }
        }
        /// <summary>
        /// Raised by the UserName, Password and Remember setters.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {

            if (this.PropertyChanged != null)
                PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
        }
        /// <summary>
        /// Assigns and notifies only when object.Equals reports a difference, and returns whether
        /// it did. CallerMemberName fills in the property name.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value,[System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            if (object.Equals(storage, value)) return false;

            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }
    }
}
