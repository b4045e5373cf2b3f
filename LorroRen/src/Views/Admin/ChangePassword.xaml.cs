/*
 * Lets an admin change a user's password on a remote user service. Button_Click runs OnSubmit,
 * which checks the form fields in a fixed order. It then calls CheckLogIn, which asks the
 * service's isUserExists endpoint whether the user signed up as a "normal" account, and only then
 * posts the old and new passwords to ResetPassword. The service base URL, application name and API
 * key all come from CommonSettings and must be set before submitting. Every outcome is shown in a
 * modal MessageWindow, and the fields are cleared once the service replies.
 */
using System;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Web.Script.Serialization;
using BeldaZo.Common;
using BeldaZo.ViewModel.Admin;
using BeldaZo.Model;
using LorroRen.Common;
using LorroRen.Model;
using LorroRen;
using BeldaZo.Views.Admin;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Interaction logic for ChangePassword.xaml
    /// </summary>
    public partial class ChangePassword : Page
    {
        ChangePasswordViewModel viewmodel;
        /// <summary>
        /// The MainWindow argument is not stored. The constructor only records "ChangePassword" in
        /// the shared CommonSettings.BackObject value.
        /// </summary>
        public ChangePassword(MainWindow main)
        {
            InitializeComponent();
            viewmodel = this.DataContext as ChangePasswordViewModel;
            CommonSettings.BackObject = "ChangePassword";
            
        }

        /// <summary>
        /// OnSubmit catches and logs its own exceptions, so this catch only sees failures outside
        /// that block. After logging it rethrows, so the error still reaches the caller of the
        /// event.
        /// </summary>
        private void Button_Click(object sender, RoutedEventArgs e)
        {
                try
                {
                    OnSubmit();
                }
                catch (Exception ex)
                {
                    ErrorAnalytics.ErrorLogAnalytics(ex, "Button_ClickInChangePswdPage");
                    throw;
                }
        }

        //Clear Controls
        private void ClearControls()
        {
            try
            {
                // All four inputs are reset, including the user name, so a retry after any service
                // reply means entering every field again.
                txtUser.Text = string.Empty;
                txtOldPwd.Password = string.Empty;
                txtNewPwd.Password = string.Empty;
                txtConfirmPwd.Password = string.Empty;

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "ClearControls");
            }
        }


        /// <summary>
        /// Checking is user exists in AdvancedUsers database
        /// </summary>
        /// <param name="EmailId"></param>
        /// <returns></returns>
        private bool CheckLogIn(string EmailId)
        {
            try
            {
                // The request URL is the base URL with the method name appended directly and no
                // separator added, so the base must already end where a method name can follow.
                string serviceURL = CommonSettings.AdvancedUserBaseUrl;
                string methodURL = "isUserExists";
                string applicaionName = CommonSettings.ApplicationName;
                string apiKey = CommonSettings.ApiKey;
                // Only the user name is escaped with Uri.EscapeDataString, and a null name becomes
                // empty. The application name and API key are appended as they are.
                WebRequest WSRequest = WebRequest.Create(serviceURL + methodURL + "?Appname=" + applicaionName + "&Apikey=" + apiKey + "&Username=" + Uri.EscapeDataString(EmailId ?? string.Empty));
                // GetResponse blocks the calling UI thread until the service answers. A network
                // failure or an HTTP error status throws and ends in the catch below.
                WebResponse myWebResponse = WSRequest.GetResponse();
                Stream myStream = myWebResponse.GetResponseStream();
                StreamReader myStreamReader = new StreamReader(myStream);
                string content = myStreamReader.ReadToEnd();
                JavaScriptSerializer serializer = new JavaScriptSerializer();
                UserInformation userinformation = new UserInformation();
                // The reply must be JSON that fits UserInformation. Only a SignupType of exactly
                // "normal" (case-sensitive) returns true, so any other signup type is refused, and
                // a null result throws and is refused as well.
                userinformation = serializer.Deserialize<UserInformation>(content);
                if (userinformation.SignupType == "normal")
                    return true;
                else
                    return false;
            }
            catch (Exception)
            {
                // Every failure, including bad JSON, is reported as "not permitted" rather than
                // surfaced to the user.
                return false;
            }
        }

        /// <summary>
        /// Reset User Password in AdvancedUsers database
        /// </summary>
        private void OnSubmit()
        {
            try
            {
                // Checks run in a fixed order: user name, old password, new password,
                // confirmation, then the match. Only the first problem found is reported per
                // click.
                if (string.IsNullOrEmpty(txtUser.Text))
                {
                    MessageWindow msg = new MessageWindow(LorroRen.Resources.Please_enter_User_Name);
                    msg.ShowDialog();
                }
                else if (string.IsNullOrEmpty(txtOldPwd.Password))
                {
                    MessageWindow msg = new MessageWindow(LorroRen.Resources.Please_enter_Old_Password);
                    msg.ShowDialog();
                }
                else
                {
                    var User = txtUser.Text;
                    var OldPassword = txtOldPwd.Password;
                    if (User != null && OldPassword != null)
                    {

                        if (string.IsNullOrEmpty(txtNewPwd.Password))
                        {
                            MessageWindow msg = new MessageWindow(LorroRen.Resources.Please_enter_New_Password);
                            msg.ShowDialog();
                        }
                        else if (string.IsNullOrEmpty(txtConfirmPwd.Password))
                        {
                            MessageWindow msg = new MessageWindow(LorroRen.Resources.Please_enter_Confirm_Password);
                            msg.ShowDialog();
                        }
                        else if (txtNewPwd.Password != txtConfirmPwd.Password)
                        {
                            MessageWindow msg = new MessageWindow(LorroRen.Resources.New_Password_and_Confirm_Passw);
                            msg.ShowDialog();
                        }
                        else
                        {
                            // The permission check comes after all local validation, so no network
                            // call is made until the form is complete.
                            if (CheckLogIn(User))
                            {
                                var NewPassword = txtNewPwd.Password;
                                string strCurrentLine = string.Empty;
                                string baseUrl = CommonSettings.AdvancedUserBaseUrl;
                                string methodName = "ResetPassword";
                                string appName = CommonSettings.ApplicationName;
                                string apiKey = CommonSettings.ApiKey;
                                // The URL is the base plus "ResetPassword", again with no
                                // separator. The fields go in a form-encoded POST body through
                                // UploadValues.
                                string url = baseUrl + methodName;
                                using (var client = new WebClient())
                                {
                                    var pairs =
                                        new NameValueCollection
                                        {
                                { "Apikey", apiKey },
                                { "Appname", appName },
                                { "Username", User },
                                { "Oldpassword", OldPassword },
                                { "Newpassword", NewPassword }
                                        };

                                    var response = client.UploadValues(url, pairs);
                                    // The response bytes are decoded as UTF-8. Success is
                                    // recognised only when the whole body equals "Success"
                                    // exactly.
                                    strCurrentLine = System.Text.Encoding.UTF8.GetString(response);
                                }
                                if (strCurrentLine == "Success")
                                {
                                    MessageWindow msg = new MessageWindow(LorroRen.Resources.User_Password_is_Successfully_);
                                    msg.ShowDialog();
                                    ClearControls();
                                }
                                else
                                {
                                    // Any other body is shown to the user word for word, for
                                    // example an error text sent by the service.
                                    MessageWindow msg = new MessageWindow(strCurrentLine);
                                    msg.ShowDialog();
                                    ClearControls();
                                }
                            }
                            else
                            {
                                // This message is a literal string, not a resource string, so it
                                // is not localized like the other messages.
                                MessageWindow msg = new MessageWindow("You don't have the permission to change password!");
                                msg.ShowDialog();
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Failures from the network or UploadValues are logged here and not shown to the
                // user, and the fields stay filled.
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnSubmit");
            }

        }
    }
}
