/*
 * Window shown for an expired subscription that holds the user's credentials and lets them choose
 * Cancel, Activate or Buy, or uninstall the product. The three choice buttons only write a string
 * into the shared PurchaseOperation setting and close. Uninstall logs in against the web API. On
 * success it asks the API to drop this computer, clears the stored user file, starts the
 * uninstaller from the current directory and shuts the application down. Small text files under
 * the common application data folder hold the state: the message file, the stored user and the
 * uninstall result.
 */
using BeldaZo;
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Web.Script.Serialization;
using System.Windows;
using System.Windows.Interop;

namespace BeldaZo.Views.Admin
{
    public partial class ExpiredSubscriptionForm
    {
        /// <summary>
        /// GWL_STYLE selects the window style word and WS_SYSMENU is its system-menu bit;
        /// Window_Loaded clears that bit.
        /// </summary>
        private const int GWL_STYLE = -16;
        private const int WS_SYSMENU = 0x80000;

        [DllImport("user32.dll", SetLastError = true)]
        private static extern int GetWindowLong(IntPtr hWnd, int nIndex);
        [DllImport("user32.dll")]
        static extern int SetWindowLong(IntPtr hWnd, int nIndex, int dwNewLong);
        /// <summary>
        /// Credentials passed to the constructor, which UninstallProduct sends as query parameters.
        /// </summary>
        string Email;
        string UserPassword;
        public ExpiredSubscriptionForm(string UserName, string Password)
        {
            InitializeComponent();

            Email = UserName;
            UserPassword = Password;
            // Writes "uninstall" into the message file as soon as the form is built, overwriting
            // whatever was there.
            SaveResultToMessage("uninstall");
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
        }

        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Each choice button sets PurchaseOperation before closing, so code that runs
                // after Close sees the choice; Cancel uses the resource string instead of a
                // literal.
                BeldaZo.Common.CommonSettings.PurchaseOperation = LorroRen.Resources.Cancel;

                base.Close();
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Cancel_ClickInExpiredSubscriptionForm");
            }
        }

        private void Activate_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                BeldaZo.Common.CommonSettings.PurchaseOperation = "Activate";
                base.Close();
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Activate_ClickInExpiredSubscriptionForm");
            }
        }

        private void Buy_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                BeldaZo.Common.CommonSettings.PurchaseOperation = "Buy";
                base.Close();
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Buy_ClickInExpiredSubscriptionForm");
            }
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                var hwnd = new WindowInteropHelper(this).Handle;
                // Reads the current style, masks out WS_SYSMENU and writes it back, which hides
                // the title-bar system menu and close button; errors are ignored and the window
                // keeps its default frame.
                SetWindowLong(hwnd, GWL_STYLE, GetWindowLong(hwnd, GWL_STYLE) & ~WS_SYSMENU);
            }
            catch (Exception ex)
            {
            }
        }
        private void Close_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Shuts down the whole application, not just this window.
                Application.Current.Shutdown();
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Returns the contents of the stored user file, or an empty string when the file is
        /// missing or reading fails.
        /// </summary>
        private string LoadUserEmail()
        {
            try
            {
                string appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                string sOptionFile = System.IO.Path.Combine(appDataPath, @"Dratavex\BeldaZo\BeldaZoUser.txt");
                string sRes = string.Empty;
                if (System.IO.File.Exists(sOptionFile))
                {
                    sRes = System.IO.File.ReadAllText(sOptionFile);
                }
                return sRes;
            }
            catch (Exception ex)
            {
                return string.Empty;
            }
        }
        /// <summary>
        /// Overwrites the message file with result, creating it if needed; any error, such as a
        /// missing folder, is swallowed.
        /// </summary>
        private void SaveResultToMessage(string result)
        {
            try
            {
                string appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                string sOptionFile = System.IO.Path.Combine(appDataPath, @"Dratavex\BeldaZo\BeldaZoMsgs.txt");
                System.IO.File.WriteAllText(sOptionFile, result);
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Writes the uninstall result file; UninstallProduct stores "fail" here when login does
        /// not succeed.
        /// </summary>
        private void SaveResult(string result)
        {
            try
            {
                string appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                string sOptionFile = System.IO.Path.Combine(appDataPath, @"Dratavex\BeldaZo\BeldaZoUninstallResult.txt");
                System.IO.File.WriteAllText(sOptionFile, result);

            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Loads the C part of AuthInfo from the registry and, if that fails or the loaded data is
        /// not valid, creates new data with CreateAsNew; the U part is then loaded from the
        /// registry whichever branch ran, unless something threw first.
        /// </summary>
        private void InitMachineID()
        {
            try
            {
                bool bLoaded = true;
                if (!Common.CommonSettings.AuthInfo.LoadCFromRegistry())
                {
                    bLoaded = false;
                }
                if (bLoaded)
                {
                    if (!Common.CommonSettings.AuthInfo.IsValid())
                    {
                        bLoaded = false;
                    }
                }
                if (!bLoaded)
                {
                    Common.CommonSettings.AuthInfo.CreateAsNew();
                }
                Common.CommonSettings.AuthInfo.LoadUFromRegistry();
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Asks the web API to remove ComputerID for UserID and returns true only when the response
        /// body is exactly Success; any other body or any exception gives false. For example,
        /// UserID 42 and ComputerID "a b" produce Userid=42&amp;ComputerID=a%20b.
        /// </summary>
        private bool RemoveDevice(int UserID, string ComputerID)
        {
            try
            {
                string strRequest = string.Format((BeldaZoTree.GlobalSettings.ApiURLSetting ?? "https://api.vendor.example/") + "BeldaZoSettingsWebApi/RemoveDevice?Appname=YOUR_APP_NAME&Apikey=YOUR_API_KEY&Userid={0}&ComputerID={1}", UserID, Uri.EscapeDataString(ComputerID ?? string.Empty));
                HttpWebRequest webrequest = (HttpWebRequest)WebRequest.Create(strRequest);
                StreamReader streamreader = new StreamReader(webrequest.GetResponse().GetResponseStream());
                string Result = streamreader.ReadToEnd();
                if (Result == "Success")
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

        /// <summary>
        /// Shape of the JSON returned by the login call; JavaScriptSerializer fills these
        /// properties from matching JSON member names, and only userID and status are read here.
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
        /// <summary>
        /// Logs in with the stored Email and UserPassword and branches on the returned status,
        /// compared in lower case. Status "ok" runs the uninstall path whether or not RemoveDevice
        /// succeeds; "unverified" and any other status show a message and write "fail" to the
        /// result file. A null status or a network error ends in the silent catch, and nothing is
        /// written.
        /// </summary>
        private void UninstallProduct()
        {
            try
            {
                if (string.IsNullOrEmpty(LoadUserEmail()))
                {
                    string email = Email;
                }
                string strRequest = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "https://api.vendor.example/") + "BeldaZoUserWebApi/LoginandRetreiveUser?Appname=YOUR_APP_NAME&Apikey=YOUR_API_KEY&Username=" + Uri.EscapeDataString(Email ?? string.Empty) + "&Password=" + Uri.EscapeDataString(UserPassword ?? string.Empty);
                HttpWebRequest webrequest = (HttpWebRequest)WebRequest.Create(strRequest);
                StreamReader streamreader = new StreamReader(webrequest.GetResponse().GetResponseStream());
                string Result = streamreader.ReadToEnd();

                JavaScriptSerializer serializer = new JavaScriptSerializer();
                BeldaZoUserInfo objuser = serializer.Deserialize<BeldaZoUserInfo>(Result);
                if (objuser != null && objuser.status.ToLower() == "ok")
                {
                    if (RemoveDevice(objuser.userID, BeldaZo.Common.CommonSettings.AuthInfo.ComputerID))
                    {
                        RemoveUser("");
                        string strFilePath = Directory.GetCurrentDirectory();
                        // The uninstaller path is built from the process's current directory, not
                        // the executable's folder, and the application shuts down right after
                        // starting it.
                        Process.Start(System.IO.Path.Combine(new string[] { strFilePath + "\\unins000.exe" }));
                        Application.Current.Shutdown();
                    }
                    else
                    {
                        RemoveUser("");
                        string strFilePath = Directory.GetCurrentDirectory();
                        Process.Start(System.IO.Path.Combine(new string[] { strFilePath + "\\unins000.exe" }));
                        Application.Current.Shutdown();
                    }
                }
                else if (objuser != null && objuser.status.ToLower() == "unverified")
                {
                    MessageWindow msgwin = new MessageWindow("Please check your email and verify the account");
                    msgwin.ShowDialog();
                    SaveResult("fail");
                }
                else
                {
                    MessageWindow msgwin = new MessageWindow("Invalid user");
                    msgwin.ShowDialog();
                    SaveResult("fail");
                }
            }
            catch (Exception ex)
            {

            }
        }

        /// <summary>
        /// Writes result to the same uninstall result file as SaveResult.
        /// </summary>
        private void Remove(string result)
        {
            try
            {
                string appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                string sOptionFile = System.IO.Path.Combine(appDataPath, @"Dratavex\BeldaZo\BeldaZoUninstallResult.txt");
                System.IO.File.WriteAllText(sOptionFile, result);
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Overwrites the stored user file that LoadUserEmail reads; passing an empty string clears
        /// it.
        /// </summary>
        private void RemoveUser(string result)
        {
            try
            {
                string appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                string sOptionFile = System.IO.Path.Combine(appDataPath, @"Dratavex\BeldaZo\BeldaZoUser.txt");
                System.IO.File.WriteAllText(sOptionFile, result);
            }
            catch (Exception ex)
            {
            }
        }

        private void Uninstall_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Runs the whole login and uninstall flow on the UI thread, so the window waits on
                // the blocking web requests.
                UninstallProduct();
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Uninstall_ClickInExpiredSubscriptionForm");
            }
        }
    }
}
