/*
 * A view model for a password form. It exposes four string properties for binding and two
 * commands, Submit and Retrieve, which run OnSubmit and OnRetrieve. OnRetrieve first calls
 * CheckLogIn, which sends a GET to isUserExists on AdvancedUserBaseUrl. Only when the returned
 * user's SignupType is "normal" does it send a GET to RetrievePassword on UserBaseURI. OnSubmit
 * checks the fields in a fixed order and then posts them to ResetPassword. Both commands show the
 * outcome in a modal MessageWindow, and they log exceptions through ErrorAnalytics instead of
 * showing them.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using GalaSoft.MvvmLight.Command;
using LorroRen;
using LorroRen.Common;
using System.Net;
using System.IO;
using System.Web.Script.Serialization;
using System.Collections.Specialized;
using BeldaZo.Common;
using BeldaZo.Views.Admin;

// ReSharper disable CheckNamespace

namespace BeldaZo.ViewModel.Admin
// ReSharper restore CheckNamespace
{
    public class ChangePasswordViewModel : INotifyPropertyChanged
    {
        #region variable
        private string _UserName;
        private string _OldPassword;
        private string _NewPassword;
        private string _ConfirmPassword;
        #endregion
        #region Public Properities
        /// <summary>
        /// Every setter raises PropertyChanged, even when the new value equals the old one, because
        /// it writes the field directly rather than calling SetProperty.
        /// </summary>
        public string UserName
        {
            get { return _UserName; }
            set
            {
                _UserName = value;
                OnPropertyChanged("UserName");
            }
        }
        public string OldPassword
        {
            get { return _OldPassword; }
            set
            {
                _OldPassword = value;
                OnPropertyChanged("OldPassword");
            }
        }
        public string NewPassword
        {
            get { return _NewPassword; }
            set
            {
                _NewPassword = value;
                OnPropertyChanged("NewPassword");
            }
        }
        public string ConfirmPassword
        {
            get { return _ConfirmPassword; }
            set
            {
                _ConfirmPassword = value;
                OnPropertyChanged("ConfirmPassword");
            }
        }

        /// <summary>
        /// The command parameter is passed to OnSubmit and OnRetrieve, but neither method reads it;
        /// they use the bound properties instead.
        /// </summary>
        public RelayCommand<object> Submit { get; set; }
        public RelayCommand<object> Retrieve { get; set; }
        #endregion
        #region constructor
        public ChangePasswordViewModel()
        {
            // If creating a command throws, the exception is swallowed, and that command property
            // and any later one stay null.
            try 
            {
                Submit = new RelayCommand<object>(OnSubmit);
                Retrieve = new RelayCommand<object>(OnRetrieve);
            }
            catch (Exception)
            {
            }
        }
        #endregion
        #region authentication
        /// <summary>
        /// Returns true only when the response deserializes to a UserInformation whose SignupType
        /// is exactly "normal", case-sensitive. A different value, an HTTP error status
        /// (GetResponse throws), a body that is not JSON or a null result all end in the catch and
        /// return false.
        /// </summary>
        private bool CheckLogIn(string EmailId)
        {
            try
            {
                var tempuri = CommonSettings.AdvancedUserBaseUrl + "isUserExists" + "?Appname=" + CommonSettings.ApplicationName + "&Apikey=" + CommonSettings.ApiKey + "&Username=" + Uri.EscapeDataString(EmailId);
                var webReq = HttpWebRequest.Create(tempuri);
                var sr = new StreamReader(webReq.GetResponse().GetResponseStream());
                var input = sr.ReadToEnd();
                var js = new JavaScriptSerializer();
                LorroRen.Model.UserInformation userInformation = new LorroRen.Model.UserInformation();
                // Deserialize returns a new object, so the instance created on the line above is
                // replaced.
                userInformation = js.Deserialize<LorroRen.Model.UserInformation>(input);
                if (userInformation.SignupType == "normal")
                {
                    return true;
                }
                return false;
            }
            catch (Exception)
            {
                return false;
            }
        }
        #endregion
        #region private methods
        /// <summary>
        /// An empty user name gets the prompt. A name that fails CheckLogIn, including one where
        /// the service could not be reached, gets the generic "Unable to process" text. Only a
        /// confirmed "normal" account reaches RetrievePassword.
        /// </summary>
        private void OnRetrieve(object obj)
        {
            
            try
            {
                var username = UserName;
                if (string.IsNullOrEmpty(username))
                {
                    var messageWindow = new MessageWindow(Resources.Please_enter_User_Name);
                    messageWindow.ShowDialog();
                }
                else if (CheckLogIn(username))
                {

                    // This request uses UserBaseURI, while the existence check in CheckLogIn uses
                    // AdvancedUserBaseUrl.
                    string header = CommonSettings.UserBaseURI;
                    string url = "RetrievePassword";
                    string appname = CommonSettings.ApplicationName;
                    string apikey = CommonSettings.ApiKey;
                    var tempuri = header + url + "?Appname=" + appname + "&Apikey=" + apikey + "&Username=" + Uri.EscapeDataString(username);
                    var webReq = HttpWebRequest.Create(tempuri);
                    var sr = new StreamReader(webReq.GetResponse().GetResponseStream());
                    var input = sr.ReadToEnd();
                    // The body must equal "Success" exactly, with no quotes, whitespace or
                    // newline. Any other body is shown to the user word for word as the message.
                    if (input == "Success")
                    {
                        var messageWindow = new MessageWindow(Resources.Your_password_is_sent_to_your_);
                        messageWindow.ShowDialog();
                    }
                    else
                    {
                        var messageWindow = new MessageWindow(input);
                        messageWindow.ShowDialog();
                    }
                }
                else
                {
                    var messageWindow = new MessageWindow("Unable to process the request!");
                    messageWindow.ShowDialog();
                }
            }
            catch (Exception ex)
            {

                // A failure here, such as an HTTP error from RetrievePassword, is only logged, so
                // the user sees no dialog.
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnRetrieveInBlockingViewModel");
            }

        }

        /// <summary>
        /// The checks run in order: UserName, OldPassword, NewPassword, ConfirmPassword, then
        /// whether the two new passwords match. The first one that fails shows its message and ends
        /// the method. For example, UserName "amy" with an empty OldPassword shows only the
        /// old-password prompt.
        /// </summary>
        private void OnSubmit(object obj)
        {
            try
            {
                if (string.IsNullOrEmpty(UserName))
                {
                    var messageWindow = new MessageWindow(Resources.Please_enter_User_Name);
                    messageWindow.ShowDialog();
                }
                else if (string.IsNullOrEmpty(OldPassword))
                {
                    var messageWindow = new MessageWindow(Resources.Please_enter_Old_Password);
                    messageWindow.ShowDialog();
                }
                else
                {
                    var username = UserName;
                    var oldPassword = OldPassword;
                    // Reaching this branch means both values already passed the IsNullOrEmpty
                    // checks above, so this condition always holds here.
                    if (username != null && oldPassword != null)
                    {
                        if (string.IsNullOrEmpty(NewPassword))
                        {
                            var messageWindow = new MessageWindow(Resources.Please_enter_New_Password);
                            messageWindow.ShowDialog();
                        }
                        else if (string.IsNullOrEmpty(ConfirmPassword))
                        {
                            var messageWindow = new MessageWindow(Resources.Please_enter_Confirm_Password);
                            messageWindow.ShowDialog();
                        }
                        else if (NewPassword != ConfirmPassword)
                        {
                            var messageWindow = new MessageWindow(Resources.New_Password_and_Confirm_Passw);
                            messageWindow.ShowDialog();
                        }
                        else
                        {
                            var newpassword = NewPassword;
                            using (var client = new WebClient())
                            {
                                var baseuri = CommonSettings.UserBaseURI;
                                var methodname = "ResetPassword";
                                var appname = CommonSettings.ApplicationName;
                                var apikey = CommonSettings.ApiKey;
                                var tempuri = baseuri + methodname ;
                // UploadValues sends these pairs as a form-encoded POST body, so, unlike the
                // Retrieve request, nothing is added to the URL query.
                var values = new NameValueCollection
                {
                    {"Apikey", apikey},
                    {"Appname" , appname},
                    {"Username" , username},
                    {"Oldpassword", oldPassword},
                    {"Newpassword", newpassword}
                };
                                var response = client.UploadValues(tempuri, values);

                                // The reply is decoded as UTF-8 whatever charset the server
                                // declares. It must then equal "Success" exactly to count as
                                // success.
                                string result = System.Text.Encoding.UTF8.GetString(response);
                                if (result == "Success")
                                {
                                    var messageWindow = new MessageWindow(Resources.User_Password_is_Successfully_);
                                    messageWindow.ShowDialog();
                                }
                                else
                                {
                                    var messageWindow = new MessageWindow(result);
                                    messageWindow.ShowDialog();
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {

                // Network or server errors from UploadValues are only logged here, and no dialog
                // is shown.
                ErrorAnalytics.ErrorLogAnalytics(ex, "OnSubmitInBlockingViewModel");
            
            }
        }
        #endregion
        #region Property Implementation
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Does nothing when no handler is attached.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Raises PropertyChanged and returns true only when the value differs by Equals.
        /// CallerMemberName supplies the calling property's name when none is passed.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value,
            [CallerMemberName] string propertyName = null)
        {
            if (Equals(storage, value))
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
