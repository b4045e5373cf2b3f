/*
 * Code-behind for a WPF sign-up page that checks the form, creates the account through a JSON web
 * service and then sets up a default settings profile for the new user on this device.
 * Submit_Click drives the flow: it validates the fields in order, then calls LoadSettings to load
 * the stored culture into the shared LanguageName and LanguageId fields. It then posts AddNewUser;
 * when the reply holds a positive user id, it writes Login.json, clears the form and calls
 * SaveDefaultSettings. SaveDefaultSettings logs the new user in through LoginAndRetrieveUser,
 * reloads the culture and asks a second endpoint to create a settings profile seeded from
 * LanguageId. Page changes go through the UserFrame of the LoginMain given to the constructor, and
 * most methods catch exceptions and pass them to ErrorAnalytics with their own label.
 */
using System;
using System.Linq;
using System.Net;
using System.IO;
using System.Web;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Newtonsoft.Json;
using BeldaZo.Views.Admin;
using BeldaZo.Common;
using BeldaZo.ViewModel.User;
using LorroRen.Common;
using LorroRen.Model;
using System.Drawing;
using System.Xml;
using System.Windows.Threading;
using System.IO.IsolatedStorage;
using System.Web.Script.Serialization;
using LorroRen;
using LorroRen.Views.User;
using BeldaZo.Model;
using static ST.Core.Lib.CheckNewUpdates;

namespace BeldaZo.Views.User
{
    /// <summary>
    /// Interaction logic for Registration.xaml
    /// </summary>
    public partial class Registration : Page
    {

        /// <summary>
        /// Host window passed in by the caller; its UserFrame is where this page navigates to the
        /// login page.
        /// </summary>
        LoginMain m_main;
        /// <summary>
        /// Defaults used when no stored culture is found; LoadSettings overwrites both from
        /// CultureSettings.xml. LanguageName goes into the AddNewUser body and the settings
        /// request, and LanguageId is sent as Settingidtocopy.
        /// </summary>
        int LanguageId = 1;
        string LanguageName = "English";
        RegisterViewModel viewmodel;
        public Registration(LoginMain main)
        {
            InitializeComponent();
            m_main = main;
            // The `as` cast leaves viewmodel null rather than throwing when DataContext is not a
            // RegisterViewModel.
            viewmodel = this.DataContext as RegisterViewModel;
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            
        }

        /// <summary>
        /// Builds a fresh Login page on each click, bound to the same host, and shows it in the
        /// host's frame.
        /// </summary>
        private void Back_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Login login = new Login(m_main);
                m_main.UserFrame.Navigate(login);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Back_Click");
            }
        }

        private void Button_Click_1(object sender, RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Each failing check shows one message and returns, so the user sees only the first
        /// problem. The order is first name, last name, email, password presence, password match,
        /// and then length.
        /// </summary>
        private void Submit_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                string sFirstName = FirstName.Text;
                string sLastName = LastName.Text;
                string sEmail = Email.Text;
                string sPassword = Password.Password;
                string sConfirmPWD = Confirm.Password;
                // Account type sent to the service: "H" by default, switched to "E" only when the
                // enterprise box is checked.
                string Type = "H";

                if (EnterPrise.IsChecked == true)
                {
                    Type = "E";
                }

                if (String.IsNullOrEmpty(sFirstName))
                {
                    MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.Please_enter_first_name);
                    msgWindow.ShowDialog();
                    return;
                }
                else if (String.IsNullOrEmpty(sLastName))
                {
                    MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.Please_enter_last_name);
                    msgWindow.ShowDialog();
                    return;
                }
                else if (String.IsNullOrEmpty(sEmail))
                {
                    MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.Please_enter_email);
                    msgWindow.ShowDialog();
                    return;
                }
                else if (String.IsNullOrEmpty(sPassword) || String.IsNullOrEmpty(sConfirmPWD))
                {
                    MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.Please_enter_password);
                    msgWindow.ShowDialog();
                    return;
                }
                else if (sPassword != sConfirmPWD)
                {
                    MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.Password_does_not_match);
                    msgWindow.ShowDialog();
                    return;
                }
                else if (sPassword.Length < 7)
                {
                    MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.Password_should_be_at_least_7_);
                    msgWindow.ShowDialog();
                    return;
                }
                // ValidEmailAddress fills errorMessage through ref, and the else branch below
                // shows it when the format check fails.
                string errorMessage = string.Empty;
                if (ValidEmailAddress(sEmail, ref errorMessage))
                {
                        // Reads the stored culture now, so the Language value in the request body
                        // reflects the saved choice rather than the English default.
                        LoadSettings();

                        string BaseUrl = CommonSettings.NewVersionBaseUrl;

                        string methodName = "AddNewUser";
                        string AppName = CommonSettings.ApplicationName;
                        string ApiKey = CommonSettings.ApiKey;

                        dynamic API_Result;
                        // Request body for AddNewUser, built from the raw field values and posted
                        // as JSON with a fixed Handler of "0".
                        var json = new JavaScriptSerializer().Serialize(new
                        {
                            Username = sEmail,
                            Password = sPassword,
                            FirstName = sFirstName,
                            LastName = sLastName,
                            Language = LanguageName,
                            Type = Type,
                            Handler = "0"
                        });
                        using (WebClient wc = new WebClient())
                        {
                            // The service reads the key and the application name from custom
                            // headers, and the JSON content type is set explicitly for the POST.
                            wc.Headers.Add("ApiKey:" + ApiKey);
                            wc.Headers.Add("AppName:" + AppName);
                            wc.Headers.Add("Content-Type:application/json");
                            Uri url = new Uri(BaseUrl + methodName);
                            // UploadString sends the body and returns the reply text.
                            // JsonConvert.DeserializeObject without a target type gives a JSON
                            // object, so the dynamic member access below resolves at run time. An
                            // HTTP error status makes WebClient throw a WebException, which the
                            // catch at the end handles.
                            API_Result = JsonConvert.DeserializeObject(wc.UploadString(url, "POST", json.ToString()));

                        }
                        // When the reply deserializes to null, no message is shown and the form
                        // stays as it was.
                        if (API_Result != null)
                        {
                            String Statusmsg = API_Result.responseStatus.status;
                            String resStatusCode = API_Result.responseStatus.statusCode;
                            String r_message = API_Result.responseStatus.errorDescription;
                            String r_content = API_Result.responseContent;

                            // Service errors are recognised by comparing errorDescription with
                            // localised resource strings and one literal. Any of these rejection
                            // texts yields the same generic failure message.
                            if (r_message == LorroRen.Resources.Invalid_apikey || r_message == LorroRen.Resources.Invalid_application_name || r_message == LorroRen.Resources.Authentication_failed_Invalid_0 || r_message == "Failed to process your request")
                            {
                                MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.Failed_to_create_user0);
                                msgWindow.ShowDialog();
                                return;
                            }
                            else if (r_message == LorroRen.Resources.Email_already_exist)
                            {
                                MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.Email_already_exist);
                                msgWindow.ShowDialog();
                                return;
                            }
                            else if (Statusmsg.Equals("Success") && resStatusCode.Equals("200"))
                            {
                                // responseContent is read as a number. For example, "57" means the
                                // user was created, "-1" means the email is already registered,
                                // and "0" means a general failure. A non-numeric value throws
                                // FormatException, which is logged.
                                int response = Convert.ToInt32(r_content);
                                if (response > 0)
                                {
                                    // This must run before the fields are cleared, because
                                    // SaveDefaultLogin reads the address from Email.Text and not
                                    // from sEmail.
                                    SaveDefaultLogin();
                                    FirstName.Text = "";
                                    LastName.Text = "";
                                    Email.Text = "";
                                    Password.Password = "";
                                    Confirm.Password = "";
                                    MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.User_created_successfully);
                                    msgWindow.ShowDialog();
                                    // Uses the sEmail and sPassword locals captured at the start,
                                    // so clearing the boxes above does not affect the follow-up
                                    // login.
                                    if (!SaveDefaultSettings(sEmail, sPassword))
                                    {
                                        MessageWindow msgWindow1 = new MessageWindow(LorroRen.Resources.Failed_to_add_default_settings);
                                        msgWindow1.ShowDialog();
                                    }
                                    // The page returns to login even when the default settings
                                    // could not be created; that failure only produces a message.
                                    Login login = new Login(m_main);
                                    m_main.UserFrame.Navigate(login);
                                }
                                else if (response == -1)
                                {
                                    MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.User_with_the_same_email_id_al);
                                    msgWindow.ShowDialog();
                                }
                                else
                                {
                                    MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.Failed_to_create_user);
                                    msgWindow.ShowDialog();
                                }
                            }
                            else
                            {
                                MessageWindow msgWindow = new MessageWindow(errorMessage);
                                msgWindow.ShowDialog();
                            }
                        }
                }
                else
                {
                    MessageWindow msgWindow = new MessageWindow(errorMessage);
                    msgWindow.ShowDialog();
                }
            }
            catch (Exception ex)
            {
                // A WebException from UploadString includes the HTTP status in its message, so a
                // 409 reply is shown as a duplicate email. Every other exception is only logged.
                if (ex.Message.Contains("409"))
                {
                    MessageWindow msgWindow = new MessageWindow(LorroRen.Resources.User_with_the_same_email_id_al);
                    msgWindow.ShowDialog();
                }
                else
                {
                    ErrorAnalytics.ErrorLogAnalytics(ex, "Submit_Click");
                }
            }
        }

        /// <summary>
        /// Loads the image file and has ImageResize build a 300 by 300 bitmap with "White" passed
        /// as the fill. It saves the result as JPEG in memory and uploads it to S3 under the key
        /// given in filename. It returns true once Upload completes and false after logging any
        /// exception.
        /// </summary>
        private bool UpdateImage(string filename, string impath)
        {
            try
            {
                System.Drawing.Image __image = System.Drawing.Image.FromFile(impath);
                ImageConverter converter = new ImageConverter();
                byte[] buffer = (byte[])converter.ConvertTo(__image, typeof(byte[]));
                System.Drawing.Image img = new Bitmap(impath);
                ImageTools.ImageResize res = new ImageTools.ImageResize();
                Bitmap bit = res.FixedSize(img, 300, 300, "White");
                MemoryStream ms = new MemoryStream();
                bit.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg);
                byte[] imageresult = ms.GetBuffer();
                // The service URL and the photo bucket name both come from
                // CommonSettings.LoadS3Details.
                S3Credentials obj = CommonSettings.LoadS3Details();
                Amazon.S3.AmazonS3Config config = new Amazon.S3.AmazonS3Config()
                {
                    ServiceURL = obj.serviceURL
                };
                Amazon.S3.AmazonS3Client client = new Amazon.S3.AmazonS3Client("", "", config);

                Amazon.S3.Transfer.TransferUtility util = new Amazon.S3.Transfer.TransferUtility(client);

                var inputStream = new MemoryStream();
                inputStream.Write(imageresult, 0, imageresult.Length);

                // The stream must be rewound after writing, or the upload would read from the end
                // and send nothing.
                inputStream.Position = 0;
                Amazon.S3.Transfer.TransferUtilityUploadRequest otilRequest =
                new Amazon.S3.Transfer.TransferUtilityUploadRequest()
                {
                    BucketName = obj.photoBucketName,
                    Key = filename,
                    InputStream = inputStream
                };

                // TransferUtility.Upload blocks until the transfer ends and throws on failure,
                // which becomes a false return through the catch.
                util.Upload(otilRequest);

                return true;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "UpdateImage");
                return false;
            }
        }
        #region Load Settings

        /// <summary>
        /// Reads CultureSettings.xml from per-user, per-domain isolated storage and maps its
        /// culture code to the LanguageName and LanguageId fields. When the file is missing or
        /// reading fails, the fields keep their current values.
        /// </summary>
        private void LoadSettings()
        {
            try
            {
                IsolatedStorageFile isoStore = IsolatedStorageFile.GetUserStoreForDomain();

                // GetFileNames with the exact file name returns one entry when the file exists, so
                // the file is only opened when present.
                if (isoStore.GetFileNames("CultureSettings.xml").Length > 0)
                {
                    StreamReader sRead = new StreamReader(new IsolatedStorageFileStream("CultureSettings.xml", FileMode.Open, isoStore));

                    XmlTextReader readstr = new XmlTextReader(sRead);
                    // With no resolver, the reader does not fetch external DTDs or entities named
                    // in the file.
                    readstr.XmlResolver = null;

                    while (readstr.Read())
                    {
                        string tagName = readstr.Name;

                        // Every element named Culture is examined, so if the file has several, the
                        // last recognised code wins.
                        if (tagName == "Culture")
                        {
                            string tagValue = readstr.ReadString();

                            // Codes are matched exactly and case-sensitively. For example, "pt-BR"
                            // sets Portuguese and 10, while "en-GB" matches nothing and leaves the
                            // previous values in place.
                            if (tagValue == "es")
                            {
                                LanguageName = "Spanish";
                                LanguageId = 7;
                            }
                            if (tagValue == "hi")
                            {
                                LanguageName = "Hindi";
                                LanguageId = 2;
                            }
                            if (tagValue == "en-US")
                            {
                                LanguageName = "English";
                                LanguageId = 1;
                            }
                            if (tagValue == "pt" || tagValue == "pt-BR")
                            {
                                LanguageName = "Portuguese";
                                LanguageId = 10;
                            }
                            if (tagValue == "fr")
                            {
                                LanguageName = "French";
                                LanguageId = 13;
                            }
                            if (tagValue == "de")
                            {
                                LanguageName = "German";
                                LanguageId = 15;
                            }
                            if (tagValue == "ru")
                            {
                                LanguageName = "Russian";
                                LanguageId = 5;
                            }
                            if (tagValue == "zh-Hans" || tagValue == "zh")
                            {
                                LanguageName = "Chinese";
                                LanguageId = 14;
                            }
                            if (tagValue == "ja")
                            {
                                LanguageName = "Japanese";
                                LanguageId = 4;
                            }
                            if (tagValue == "ar-AE")
                            {
                                LanguageName = "Arabic";
                                LanguageId = 6;
                            }
                            if (tagValue == "bn-IN")
                            {
                                LanguageName = "Bengali";
                                LanguageId = 9;
                            }
                            if (tagValue == "ko")
                            {
                                LanguageName = "Korean";
                                LanguageId = 3;
                            }
                            if (tagValue == "tr")
                            {
                                LanguageName = "Turkish";
                                LanguageId = 11;
                            }
                            if (tagValue == "it")
                            {
                                LanguageName = "Italian";
                                LanguageId = 8;
                            }
                        }
                    }

                    // Both readers are closed so the isolated storage file is released before the
                    // store is closed.
                    readstr.Close();
                    sRead.Close();
                }

                isoStore.Close();
            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "LoadSettings");
            }
        }
        #endregion
        /// <summary>
        /// Second stage of sign-up. It asks for a device name, logs in with the new credentials
        /// and, for a verified user, requests a settings profile for this device. It returns true
        /// when the profile was created with a positive SettingID, and also for an unverified
        /// account after prompting the user to check their email. Every other outcome, including
        /// exceptions, returns false.
        /// </summary>
        private bool SaveDefaultSettings(string email, string pwd)
        {
            try
            {
                // The device dialog is modal. If CommonSettings.Devicename is still empty
                // afterwards, only a warning is shown; the flow continues and sends whatever it
                // holds as Friendlyname.
                DeviceName deviceWindow = new DeviceName();
                deviceWindow.ShowDialog();
                if (String.IsNullOrEmpty(CommonSettings.Devicename))
                {
                    MessageWindow mes = new MessageWindow(LorroRen.Resources.Cannot_get_the_device_friendly);
                    mes.ShowDialog();
                }
                string BaseUrl = CommonSettings.NewVersionBaseUrl;

                string methodName = "LoginAndRetrieveUser";

                string AppName = CommonSettings.ApplicationName;
                string ApiKey = CommonSettings.ApiKey;

                dynamic API_Result;
                // Login request body holding only the email as Username and the password.
                var json = new JavaScriptSerializer().Serialize(new
                {
                    Username = email,
                    Password = pwd


                });
                using (WebClient wc = new WebClient())
                {
                    wc.Headers.Add("ApiKey:" + ApiKey);
                    wc.Headers.Add("AppName:" + AppName);
                    wc.Headers.Add("Content-Type:application/json");
                    Uri url = new Uri(BaseUrl + methodName);
                    API_Result = JsonConvert.DeserializeObject(wc.UploadString(url, "POST", json.ToString()));

                }
                if (API_Result != null)
                {
                    LorroRen.Model.BeldaZoUserInfo obj = new LorroRen.Model.BeldaZoUserInfo();

                    String Statusmsg = API_Result.responseStatus.status;
                    String resStatusCode = API_Result.responseStatus.statusCode;

                    // The user fields are copied from responseContent only on a successful reply;
                    // otherwise obj keeps the values its constructor gave it.
                    if (Statusmsg.Equals("Success") && resStatusCode.Equals("200"))
                    {
                        obj.userID = API_Result.responseContent.UserID;
                        obj.username = API_Result.responseContent.Username;
                        obj.email = API_Result.responseContent.Email;
                        obj.firstName = API_Result.responseContent.FirstName;
                        obj.lastName = API_Result.responseContent.LastName;
                        obj.language = API_Result.responseContent.Language;
                        obj.product = API_Result.responseContent.Product;
                        obj.status = API_Result.responseContent.Status;
                        obj.subscription = API_Result.responseContent.Subscription;
                        obj.daysLeft = API_Result.responseContent.DaysLeft;


                    }
                    // A positive userID means the login succeeded, so the settings profile can be
                    // created for that user.
                    if (obj != null && obj.userID > 0)
                    {
                        // The culture is reloaded so the language id and name in the request match
                        // the stored setting.
                        LoadSettings();
                        // Values are concatenated into the query string. LanguageId selects the
                        // settings set to copy, LanguageName goes in as LanguageCode, and the base
                        // address falls back to a fixed value when ApiURLSetting is null.
                        string Url = (BeldaZoTree.GlobalSettings.ApiURLSetting ?? "http://api.contentfilter.example/") + "BeldaZoAdvancedSettings/CreateNewLanguageSettings?appname=" + CommonSettings.ApplicationName + "&apikey=" + CommonSettings.Apikey + "&Userid=" + obj.userID + "&Devicename=" + CommonSettings.AuthInfo.ComputerID + "&Friendlyname=" + CommonSettings.Devicename + "&Createnew=true&Settingidtocopy=" + LanguageId + "&Newname=BeldaZo Default&Newdesc=Standard settings for BeldaZo&Platform=1&LanguageCode=" + LanguageName;
                        HttpWebRequest request = (HttpWebRequest)WebRequest.Create(Url);
                        // GetResponse throws a WebException for error statuses; the outer catch
                        // logs it and the method returns false.
                        WebResponse response = request.GetResponse();

                        if (response != null)
                        {
                            StreamReader sr = new StreamReader(response.GetResponseStream());

                            string jsonString = sr.ReadToEnd();

                            SettingsForDB obj1 = new SettingsForDB();

                            // The body is deserialized only when it mentions UserID. Otherwise
                            // obj1 stays a newly constructed SettingsForDB, and the SettingID test
                            // below decides the result.
                            if (jsonString.Contains("UserID"))
                            {
                                JavaScriptSerializer jss1 = new JavaScriptSerializer();

                                obj1 = jss1.Deserialize<SettingsForDB>(jsonString);
                            }
                            LoadVersionDetails(obj1.UserID);
                            // Success needs a positive SettingID; any other value makes the caller
                            // show its failure message.
                            if (obj1 != null && obj1.SettingID > 0)
                            {
                                return true;
                            }

                            return false;
                        }
                        else
                        {
                            return false;
                        }
                    }
                    else if (obj != null && obj.status.ToLower() == LorroRen.Resources.unverified)
                    {
                        MessageWindow mes = new MessageWindow(LorroRen.Resources.Check_your_email_and_verify);
                        mes.ShowDialog();
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }

            }
            catch (Exception e)
            {
                ErrorAnalytics.ErrorLogAnalytics(e, "SaveDefaultSettings");
            }
            // Reached only after an exception has been logged.
            return false;
        }

        /// <summary>
        /// Sends a GET to InsertUpdateUserProVer on the advanced base URL with the user id, the
        /// version, platform 1 and InsertOrUpdate set to 1. The reply body is read but not
        /// inspected, and errors are logged under their own label.
        /// </summary>
        public void InsertIntoVersionTable(int UserId, string Version)
        {
            try
            {

                string url = CommonSettings.AdvancedBaseUrl;
                string methodName = "InsertUpdateUserProVer";
                string appname = CommonSettings.ApplicationName;
                string apikey = CommonSettings.ApiKey;
                string Url = url + methodName + "?Apikey=" + apikey + "&Appname=" + appname + "&Userid=" + UserId + "&Platform=1&Version=" + Version + "&InsertOrUpdate=1";
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(Url);
                WebResponse response = request.GetResponse();
                if (response != null)
                {
                    StreamReader sr = new StreamReader(response.GetResponseStream());
                    string jsonString = sr.ReadToEnd();
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "InsertIntoVersionTableInRegistration");
            }
        }

        /// <summary>
        /// Reads AppSettings.json from the current working directory and converts its Version value
        /// to a string. If the file is absent, nothing happens; read or parse errors are logged.
        /// </summary>
        public void LoadVersionDetails(int UserId)
        {
            try
            {
                string path = Directory.GetCurrentDirectory() + "//AppSettings.json";
                if (File.Exists(path))
                {
                    JavaScriptSerializer jss = new JavaScriptSerializer();

                    VersionSettings obj = new VersionSettings();

                    string jsonString = File.ReadAllText(path);

                    obj = jss.Deserialize<VersionSettings>(jsonString);

                    string ver = obj.Version.ToString();
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadVersionDetailsInRegistration");
            }

        }
        /// <summary>
        /// Writes Login.json in the current working directory with the entered email, an empty
        /// password and IsRemember set to false, replacing any earlier file.
        /// </summary>
        private void SaveDefaultLogin()
        {
            try
            {
                BeldaZo.Model.User login = new BeldaZo.Model.User();
                login.UserName = Email.Text;
                login.Password = string.Empty;
                login.IsRemember = false;
                JavaScriptSerializer jss = new JavaScriptSerializer();
                string ProfileList = jss.Serialize(login);
                File.WriteAllText(Directory.GetCurrentDirectory() + "\\Login.json", ProfileList);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "SaveDefaultLogin");
            }
        }
        #region Email Validation

        public static bool ValidEmailAddress(string emailAddress, ref string errorMessage)
        {
            // Return true if emailAddress is in valid e-mail format.

            if (String.IsNullOrEmpty(emailAddress))
            {
                errorMessage = LorroRen.Resources.E_mail_address_is_required;
                return false;
            }
            int atIndex = emailAddress.IndexOf("@");
            if (atIndex > -1 && emailAddress.IndexOf(".", atIndex) > atIndex)
            {
                errorMessage = "";
                return true;
            }
            else
            {
                errorMessage = LorroRen.Resources.E_mail_address_must_be_valid_e;
                return false;
            }
        }
        #endregion

        /// <summary>
        /// Opens SocialLogIn with mode 1 as a non-modal window sharing the same host; any exception
        /// here is caught with no message or log.
        /// </summary>
        private void BtnFb_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                SocialLogIn obj = new SocialLogIn(1, m_main);
                obj.Show();
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Same as the handler above but passes mode 2 to SocialLogIn.
        /// </summary>
        private void BtnGp_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                SocialLogIn obj = new SocialLogIn(2, m_main);
                obj.Show();
            }
            catch (Exception ex)
            {
            }
        }
    }
}
