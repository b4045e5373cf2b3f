/*
 * Login page that must succeed before a registered user may uninstall. The username box is
 * prefilled from the same user file that Wizard1 checks. Uninstall sends the typed credentials to
 * the login web API and parses the JSON reply into BeldaZoUserInfo. It accepts the user only when
 * the reply's status is "ok" and its email exactly matches the stored file content. It then asks
 * the server to remove this machine's device record. Only a "Success" reply writes "true" and
 * shuts down; every other path writes "fail" to the shared result file and keeps the page open,
 * apart from Cancel, which exits.
 */
namespace UnInstallPassword
{
    using BeldaZo.Common;
    using BeldaZo.Views.Admin;
    using Models;
    using System;
    using System.IO;
    using System.Net;
    using System.Net.NetworkInformation;
    using System.Web.Script.Serialization;
    using System.Windows;

    /// <summary>
    /// Interaction logic for Wizard2.xaml
    /// </summary>
    public partial class Wizard2 : System.Windows.Controls.Page
    {
        #region INITIALIZATION SECTION
        /// <summary>
        /// Initialization object for main Window
        /// </summary>
        WizardWindow m_objWizardWindow;

        /// <summary>
        /// Constructor
        /// </summary>
        public Wizard2(WizardWindow main)
        {
            InitializeComponent();
            this.m_objWizardWindow = main;
            // Runs after InitializeComponent because it writes into txtuser, which exists only
            // once the XAML is loaded.
            LoadDefaultLogin();
        }
        #endregion INITIALIZATION SECTION


        #region UIEVENTS SECTION

        /// <summary>
        /// sends the password reminder for the user name in the box
        /// </summary>
        private void ForgetPassword_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                string username = this.txtuser.Text;
                // Stops before any network call when the box is blank. The reminder goes to
                // whatever name is typed, not necessarily the stored one.
                if (string.IsNullOrEmpty(username))
                {
                    MessageWindow msgWindow = new MessageWindow("Enter valid user name");
                    msgWindow.ShowDialog();
                    return;
                }

                // If ApiURLSetting is null, the built-in base address is used. The username is
                // escaped so characters such as "&" or spaces cannot break the query string.
                string myURL = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "https://api.service.example/") + "BeldaZoUserWebApi/RetrievePassword?Appname=BeldaZoWindows&Apikey=YOUR_API_KEY&Username=" + Uri.EscapeDataString(username);
                // The reply is read as plain text. Only the exact body "Success" is turned into
                // the localized confirmation; any other body, such as a server error text, is
                // shown to the user as it is.
                var output = new StreamReader(System.Net.WebRequest.Create(myURL).GetResponse().GetResponseStream()).ReadToEnd();

                MessageWindow message = new MessageWindow(output == "Success" ? LorroRen.Resources.Your_password_is_sent_to_your_ + username : output);
                message.ShowDialog();
            }
            catch (Exception ex)
            {
                // Network and HTTP errors end up here and are shown as the raw exception message.
                System.Windows.MessageBox.Show(ex.Message);
            }
        }

        private void Next_Click(object sender, System.Windows.RoutedEventArgs e)
        {

        }

        private void Cancel_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                
                // "fail" is recorded before the dialog, so the result file already holds it while
                // the message is on screen.
                this.SaveResult("fail");

                BeldaZo.Views.Admin.MessageWindow objMessageWindow = new BeldaZo.Views.Admin.MessageWindow("Uninstallation canceled");
                objMessageWindow.ShowDialog();

                System.Windows.Application.Current.Shutdown();
            }
            catch (Exception ex)
            {
            }
        }
        #endregion UIEVENTS SECTION

        #region READ EMAIL SASS  SECTION

        /// <summary>
        /// Reads User Email (BELDAZO FILE)
        /// </summary>
        private string LoadUserEmail()
        {
            try
            {
                string LostPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);
                // Same file that LoadDefaultLogin and Wizard1 read; its whole content is treated
                // as the registered email.
                LostPath = Path.Combine(LostPath, @"Dratavex\BeldaZo\BeldaZoUser.txt");

                string strContent = string.Empty;
                if (File.Exists(LostPath))
                {
                    strContent = File.ReadAllText(LostPath);
                }
                return strContent;
            }
            catch (Exception ex)
            {
                // Any read error is treated as "no registered user", which leads Uninstall_Click
                // to the no-login branch.
                return string.Empty;
            }

        }

        #endregion  READ EMAIL SASS  SECTION

        #region DEFAULT LOGIN SECTION

        /// <summary>
        /// Reads Default Email objFromfile
        /// </summary>
        private void LoadDefaultLogin()
        {
            try
            {
                string LostPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);
                LostPath = Path.Combine(LostPath, @"Dratavex\BeldaZo\BeldaZoUser.txt");

                string strContent = string.Empty;
                if (File.Exists(LostPath))
                {
                    strContent = File.ReadAllText(LostPath);
                    // The full file text goes into the box unchanged, including any trailing line
                    // break. If reading fails, the box simply stays empty.
                    this.txtuser.Text = strContent.ToString();
                }


            }
            catch (Exception ex)
            {

            }
        }

        #endregion DEFAULT LOGIN SECTION

        #region RESULT SSECTION

        /// <summary>
        /// Save result to file (BeldaZo directory)
        /// saves both success and fail operation result.
        /// </summary>
        /// <param name="result"></param>
        private void SaveResult(string result)
        {
            try
            {
                string strPath = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), @"Dratavex\BeldaZo\BeldaZoUninstallResult.txt");

                // Overwrites the previous result, so after several attempts only the last outcome
                // remains.
                System.IO.File.WriteAllText(strPath, result);
            }
            catch (Exception ex)
            {
            }
        }

        #endregion RESULT SSECTION

        #region UNINSTALLATION SECTION

        /// <summary>
        /// verifies the user and continues the uninstall
        /// </summary>
        private void Uninstall_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                string FileContent = LoadUserEmail();
                // With no stored user there is nothing to check credentials against, so this
                // behaves like the direct uninstall on Wizard1.
                if (string.IsNullOrEmpty(FileContent))
                {
                    this.SaveResult("true");
                    this.InitMachineID();
                    System.Windows.Application.Current.Shutdown();
                }
                else
                {
                    string username = this.txtuser.Text;
                    string password = this.txtPassword.Password;

                    // Both fields must be non-empty before the server is contacted. Each check
                    // shows its own message and returns without touching the result file.
                    if (string.IsNullOrEmpty(username))
                    {
                        MessageWindow msgWindow = new MessageWindow("Enter valid user name");
                        msgWindow.ShowDialog();
                        return;
                    }

                    if (string.IsNullOrEmpty(password))
                    {
                        MessageWindow msgWindow = new MessageWindow("Enter valid Password");
                        msgWindow.ShowDialog();
                        return;
                    }

                    // The OR adds TLS 1.2 to the protocols already enabled, without removing any.
                    // The setting applies to the whole process, so it also covers the later
                    // RemoveDevice request.
                    ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls12;
                    // Both values are escaped so that characters such as "&" or "=" in a password
                    // cannot split the query.
                    string myURL = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "https://api.service.example/") + "BeldaZoUserWebApi/LoginandRetreiveUser?Appname=BeldaZoWindows&Apikey=YOUR_API_KEY&Username=" + Uri.EscapeDataString(username) + "&Password=" + Uri.EscapeDataString(password);
                    var wR = System.Net.WebRequest.Create(myURL);
                    var resStream = wR.GetResponse().GetResponseStream();
                    var rTxt = new StreamReader(resStream);
                    var output = rTxt.ReadToEnd();

                    var serializer = new JavaScriptSerializer();
                    // JavaScriptSerializer matches JSON keys to the properties of BeldaZoUserInfo
                    // by name. A reply that is not valid JSON throws and is handled by the catch
                    // at the end, which records "fail".
                    BeldaZoUserInfo info = serializer.Deserialize<BeldaZoUserInfo>(output);

                    if (info != null && info.status.ToLower() == "ok")
                    {
                        if (FileContent == info.email)
                        {
                            BeldaZo.Views.Admin.MessageWindow objMessageWindow = new BeldaZo.Views.Admin.MessageWindow("Authentication Success! Uninstallation continues...");
                            objMessageWindow.ShowDialog();

                            // Must run before RemoveDevice so that
                            // CommonSettings.AuthInfo.ComputerID is loaded, or newly created, for
                            // this machine.
                            InitMachineID();

                            bool bRet = this.RemoveDevice(info.userID, CommonSettings.AuthInfo.ComputerID);
                            if (bRet)
                            {
                                this.SaveResult("true");
                                System.Windows.Application.Current.Shutdown();
                            }
                            else
                            {
                                // The page stays open after "fail" is written, so the user can try
                                // again.
                                BeldaZo.Views.Admin.MessageWindow msgWindow = new BeldaZo.Views.Admin.MessageWindow("Failed to remove device");
                                msgWindow.ShowDialog();
                                this.SaveResult("fail");
                            }
                        }
                        else
                        {
                            MessageWindow msgWindow = new MessageWindow("Invalid user");
                            msgWindow.ShowDialog();
                            this.SaveResult("fail");
                        }


                    }
                    else if (info != null && info.status.ToLower() == "unverified")
                    {
                        MessageWindow msgWindow = new MessageWindow("Please check your email and verify the account");
                        msgWindow.ShowDialog();
                        this.SaveResult("fail");
                    }
                    else
                    {
                        MessageWindow msgWindow = new MessageWindow("Invalid user");
                        msgWindow.ShowDialog();
                        this.SaveResult("fail");
                    }
                }


            }

            catch (Exception ex)
            {
                // Covers network, HTTP and parsing errors. The result is set to "fail" and the
                // page stays open.
                System.Windows.MessageBox.Show(ex.Message);
                this.SaveResult("fail");
            }

        }

        #region REMOVE DEVICE
        /// <summary>
        /// removes the device from the user's account on the server
        /// </summary>
        private bool RemoveDevice(int UserID, string ComputerID)
        {
            try
            {
                // The user ID comes from the login reply and the computer ID from AuthInfo; both
                // are added to the query as given.
                string myURL = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "https://api.service.example/") + "BeldaZoSettingsWebApi/RemoveDevice?" +
                "Appname=BeldaZoWindows" +
                "&Apikey=YOUR_API_KEY" +
                "&Userid=" + UserID.ToString() +
                "&ComputerID=" + ComputerID;

                var wR = System.Net.WebRequest.Create(myURL);
                var resStream = wR.GetResponse().GetResponseStream();
                var rTxt = new StreamReader(resStream);
                var output = rTxt.ReadToEnd();

                // Only the exact body "Success" counts. Any other text, and any exception below,
                // returns false, so the caller treats a network error the same as a refusal.
                if (output == "Success")
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        #endregion REMOVE DEVICE
        /// <summary>
        /// This method to init the MachineID
        /// </summary>
        private void InitMachineID()
        {
            try
            {
                // Same rule as on Wizard1: keep the registry identity only if it loads and is
                // valid, otherwise CreateAsNew. LoadUFromRegistry runs either way.
                bool noNew = CommonSettings.AuthInfo.LoadCFromRegistry();
                if (noNew)
                {
                    if (!CommonSettings.AuthInfo.IsValid())
                        noNew = false;
                }

                if (!noNew)
                {
                    CommonSettings.AuthInfo.CreateAsNew();
                }

                CommonSettings.AuthInfo.LoadUFromRegistry();
            }
            catch (Exception ex)
            {
            }
        }

        #endregion UNINSTALLATION SECTION

        #region BUTTON SECTION
        /// <summary>
        /// Redirects you the back page
        /// </summary>
        private void Back_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            try
            {
                // Going back counts as an unfinished uninstall, so "fail" is recorded before
                // leaving this page.
                this.SaveResult("fail");

                // A new Wizard1 reads the user file again in its constructor, so the first page
                // reflects the current file.
                Wizard1 objWizard1 = new Wizard1(this.m_objWizardWindow);
                this.m_objWizardWindow.mainContainer.Navigate(objWizard1);
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// opens google login (a web browser)
        /// </summary>
        private void BtnGp_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Opens a separate, non-modal window. Nothing in this page reads a result back
                // from it.
                LorroRen.Views.User.SocialLogIn objGmailLogin = new LorroRen.Views.User.SocialLogIn(2, null);
                objGmailLogin.Show();
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// opens facebook login (a web browser)
        /// </summary>
        private void BtnFb_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                LorroRen.Views.User.SocialLogIn objFbLogin = new LorroRen.Views.User.SocialLogIn(1, null);
                objFbLogin.Show();
            }
            catch (Exception ex)
            {
            }
        }
        #endregion BUTTON SECTION

        /// <summary>
        /// Shape of the login API's JSON reply. The lowercase property names are what the
        /// serializer matches against the JSON keys. This page reads only userID, email and status.
        /// </summary>
        public class BeldaZoUserInfo
        {
            public int userID { get; set; }
            public string username { get; set; }
            public string email { get; set; }
            public string firstName { get; set; }
            public string lastName { get; set; }
            public string language { get; set; }
            public string product { get; set; }
            public string status { get; set; }
            public string subscription { get; set; }
            public string daysLeft { get; set; }
            public string serialStatus { get; set; }
        }
    }
}
