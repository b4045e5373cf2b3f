/*
 * Backs a registration form. OnSubmit checks first name, last name, email, password and
 * confirmation in a fixed order, stopping at the first problem with a message window, then checks
 * the email's shape with ValidEmailAddress. A form that passes is sent to the user service's
 * AddUser call. The reply is either one of several known error strings or an integer that selects
 * success, duplicate email or failure. On success the five fields are cleared, ready for another
 * entry.
 */
namespace BeldaZo.ViewModel.User
{
    using GalaSoft.MvvmLight.Command;
    using BeldaZo.Common;
    using LorroRen.Common;
    using LorroRen.Model;
    using System;
    using System.IO;
    using System.Net;
    using System.Web;
    using System.Web.Script.Serialization;

    public class RegisterViewModel: System.ComponentModel.INotifyPropertyChanged
    {
        private string _Firstname;
        private string _Email;
        private string _Password;
        private string _ConfirmPWD;
        private string _LastName;
        

        /// <summary>
        /// Replaced by a real command in the constructor.
        /// </summary>
        public RelayCommand<object> Submit { get; set; } = null;

        public string Firstname
        {
            get { return _Firstname; }
            set
            {
                _Firstname = value;
                OnPropertyChanged("Firstname");
            }
        }

        public string Email
        {
            get { return _Email; }
            set
            {
                _Email = value;
                OnPropertyChanged("Email");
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

        public string ConfirmPWD
        {
            get { return _ConfirmPWD; }
            set
            {
                _ConfirmPWD = value;
                OnPropertyChanged("ConfirmPWD");
            }
        }

        public string LastName
        {
            get { return _LastName; }
            set
            {
                _LastName = value;
                OnPropertyChanged("LastName");
            }
        }

        public RegisterViewModel()
        {
            try
            {
                Submit = new RelayCommand<object>(OnSubmit);

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "RegisterViewModel");

            }
        }

        private void OnSubmit(object obj)
        {
            try
            {
                string firstName, lastName, email, password, confirmPassword;

                firstName = this.Firstname;
                lastName = this.LastName;
                email = this.Email;
                password = this.Password;
                confirmPassword = this.ConfirmPWD;

                // Only the first failing check is reported. An empty password and an empty
                // confirmation give the same prompt, and a mismatch is caught before the length
                // check.
                if (string.IsNullOrEmpty(firstName))
                {
                    BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Please_enter_first_name);
                    messageWindow.ShowDialog();
                    return;
                }
                else if (string.IsNullOrEmpty(lastName))
                {
                    BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Please_enter_last_name);
                    messageWindow.ShowDialog();
                    return;
                }
                else if (string.IsNullOrEmpty(email))
                {
                    BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Please_enter_email);
                    messageWindow.ShowDialog();
                    return;
                }
                else if (string.IsNullOrEmpty(password) || string.IsNullOrEmpty(confirmPassword))
                {
                    BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Please_enter_password);
                    messageWindow.ShowDialog();
                    return;
                }
                else if (password != confirmPassword)
                {
                    BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Password_does_not_match);
                    messageWindow.ShowDialog();
                    return;
                }
                else if (password.Length < 7)
                {
                    BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Password_should_be_at_least_7_);
                    messageWindow.ShowDialog();
                    return;
                }

                // ValidEmailAddress fills this with its message on failure, and that message is
                // shown to the user.
                string error = string.Empty;
                if (ValidEmailAddress(email, ref error))
                { 

                     string baseapiURl = CommonSettings.UserBaseURI;
                    string getBaseToken = "AddUser";
                    string strAppName = CommonSettings.ApplicationName;
                    string apiKey = CommonSettings.ApiKey;
                    
                    // Language and product type are fixed values; every user-entered value is
                    // URL-encoded.
                    WebRequest request1 = WebRequest.Create(baseapiURl + getBaseToken + "?Appname=" + strAppName + "&Apikey=" + apiKey + "&Username=" + HttpUtility.UrlEncode(email) + "&Password=" + HttpUtility.UrlEncode(password) + "&Firstname=" + HttpUtility.UrlEncode(firstName) + "&Lastname=" + HttpUtility.UrlEncode(lastName) + "&Language=English&Producttype=H");

                    WebResponse response1 = request1.GetResponse();
                    var result = new StreamReader(response1.GetResponseStream()).ReadToEnd();

                    // Known error replies are matched exactly, and all of them show the same
                    // create-failed message.
                    if (result == "Invalid apikey" || result == LorroRen.Resources.Invalid_application_name || result == LorroRen.Resources.Authentication_failed_Invalid_ || result == "Failed to process Api")
                    {
                        BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Failed_to_create_user);
                        messageWindow.ShowDialog();
                        return;
                    }
                    else
                    {

                        // Any other reply must parse as an integer. Non-numeric text throws, and
                        // the catch only logs it, so the user sees no message.
                        int resultValue = Convert.ToInt32(result);
                        // A positive value means the user was created. The fields are reset
                        // through their properties, so the bound inputs clear too.
                        if (resultValue > 0)
                        {
                            Firstname = "";
                            LastName = "";
                            Email = "";
                            Password = "";
                            ConfirmPWD = "";
                            BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.User_created_successfully);
                            messageWindow.ShowDialog();
                        }
                        else if (resultValue == -1)
                        {
                            BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.User_with_the_same_email_id_al);
                            messageWindow.ShowDialog();
                        }
                        else
                        {
                            BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow(LorroRen.Resources.Failed_to_create_user);
                            messageWindow.ShowDialog();
                        }
                    }
                }
                else
                {
                    BeldaZo.Views.Admin.MessageWindow messageWindow = new BeldaZo.Views.Admin.MessageWindow(error);
                    messageWindow.ShowDialog();

                    return;
                }

            }
            catch (Exception ex)
            {

                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnSubmitInRegisterViewModel");
            }

        }

        public static bool ValidEmailAddress(string emailAddress, ref string errorMessage)
        {
            try
            {
                if (string.IsNullOrEmpty(emailAddress))
                {
                    errorMessage = LorroRen.Resources.E_mail_address_is_required;
                    return false;
                }
                else
                {
                    // && short-circuits, so when "@" is missing, IndexOf is never called with a
                    // start of -1, which would throw.
                    if (emailAddress.IndexOf("@") > -1 && (emailAddress.IndexOf(".", emailAddress.IndexOf("@")) > emailAddress.IndexOf("@")))
                    {
                        errorMessage = "";
                        return true;
                    }
                    errorMessage = LorroRen.Resources.E_mail_address_must_be_valid_e;
                    return false;
                }
            }
            catch (Exception ex)
            {
                // On an exception the result is false, and errorMessage keeps whatever it held
                // before.
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "ValidEmailAddressInRegisterViewModel");
                return false;
            }
        }

        /// <summary>
        /// Raised by the five field setters, including when OnSubmit clears them.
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
