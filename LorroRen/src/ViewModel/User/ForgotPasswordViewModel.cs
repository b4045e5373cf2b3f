/*
 * Backs a forgot-password form. OnSubmit, run through the Submit command, sends the entered user
 * name to the user service's RetrievePassword call and shows the reply in a message window. On the
 * exact reply "Success" it navigates the host's UserFrame back to a Login page, so m_main must be
 * assigned before the command runs. CheckLogIn separately asks the service whether an account
 * exists and reports whether it signed up as "normal".
 */
namespace BeldaZo.ViewModel.User
{
    using GalaSoft.MvvmLight.Command;
    using BeldaZo.Common;
    using BeldaZo.Views.Admin;
    using BeldaZo.Views.User;
    using LorroRen.Common;
    using LorroRen.Model;
    using System;
    using System.Net;
    using System.Windows.Controls;
    using System.IO;
    using System.Web;
    using System.Web.Script.Serialization;
 

    public class ForgotPasswordViewModel:System.ComponentModel.INotifyPropertyChanged
    {
        string _Email;
       /// <summary>
       /// Host window. After a successful reset it is passed to the new Login page, and its
       /// UserFrame is navigated there.
       /// </summary>
       public LoginMain m_main;

        public string Email
        {
            get { return _Email; }
            set
            {
                _Email = value;
                OnPropertyChanged("Email");
            }
        }

        public RelayCommand<object> Submit { get; set; }

        public ForgotPasswordViewModel()
        {
            try
            {
                Submit = new RelayCommand<object>(OnSubmit);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "ForgotPasswordViewModel");

            }
        }

        /// <summary>
        /// Calls isUserExists with the URL-encoded name and returns true only when the parsed
        /// user's SignupType equals "normal", compared case-sensitively. Any exception, including a
        /// network failure or a body that parses to null, yields false.
        /// </summary>
        private bool CheckLogIn(string EmailId)
        {
            try
            {
                string apiUrl = CommonSettings.AdvancedUserBaseUrl;
                string restUrl = "isUserExists";
                string strAppName = CommonSettings.ApplicationName;
                string apiKey = CommonSettings.ApiKey;
                WebRequest request1 = WebRequest.Create(apiUrl + restUrl + "?Appname=" + strAppName + "&Apikey=" + apiKey + "&Username=" + HttpUtility.UrlEncode(EmailId));
                WebResponse response1 = request1.GetResponse();
                var stream1 = new StreamReader(response1.GetResponseStream()).ReadToEnd();

                JavaScriptSerializer json_serializer = new JavaScriptSerializer();
                UserInformation objUsr = json_serializer.Deserialize<UserInformation>(stream1);

                if (objUsr.SignupType == "normal")
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }


        }

        private void OnSubmit(object obj)
        {
            try
            {
                string emailId, resetPasswordResult;
                emailId = this.Email;
                // A null or empty name shows a prompt and sends no request.
                if (string.IsNullOrEmpty(emailId))
                {
                    MessageWindow messageWindow = new MessageWindow(  LorroRen.Resources.Please_enter_User_Name);
                    messageWindow.ShowDialog();
                    return;
                }

                string ResetPasswordUrl = CommonSettings.UserBaseURI;
                string restUrl = "RetrievePassword";
                string strAppName = CommonSettings.ApplicationName;
                string apiKey = CommonSettings.ApiKey;

                WebRequest request1 = WebRequest.Create(ResetPasswordUrl + restUrl + "?Appname=" + strAppName + "&Apikey=" + apiKey + "&Username=" + HttpUtility.UrlEncode(emailId));
                WebResponse response1 = request1.GetResponse();
                resetPasswordResult = new StreamReader(response1.GetResponseStream()).ReadToEnd();

                // The comparison is exact, so any other text, even "success" in lower case, takes
                // the else branch and is shown word for word as the message.
                if (resetPasswordResult == "Success")
                {
                    MessageWindow messageWindow = new MessageWindow( LorroRen.Resources.Your_password_is_sent_to_your_);
                    messageWindow.ShowDialog();
                    Login li = new Login(this.m_main);
                    this.m_main.UserFrame.Navigate(li);

                }
                else
                {
                    MessageWindow messageWindow = new MessageWindow(resetPasswordResult);
                    messageWindow.ShowDialog();
                    return;
                }
            }
            catch (Exception ex)
            {

                // Network and navigation failures are only logged; the user sees no message.
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "OnSubmitInForgotPasswordViewModel");
            }

        }
        /// <summary>
        /// Raised when Email changes, so the bound field stays in step.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {

            // Raises only when at least one handler is subscribed.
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
