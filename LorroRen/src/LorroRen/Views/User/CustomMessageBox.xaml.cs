/*
 * Shows a verification reminder and lets the user close it or ask for the verification email to be
 * sent again. The constructor stores the address, which the resend handler later passes to the web
 * API along with key and application headers. The JSON reply is checked for success. On success
 * the dialog closes and a confirmation window opens; otherwise an error window opens. Exceptions
 * in either handler are logged under the handler's name.
 */
#region

using System;
using System.IO;
using System.Net;
using System.Windows;
using BeldaZo.Common;
using BeldaZo.Views.Admin;
using LorroRen.Common;
using Newtonsoft.Json;

#endregion

namespace LorroRen.Views.User
{
    public partial class CustomMessageBox
    {
        /// <summary>
        /// Address supplied by the caller; it is sent as the Username query value on resend.
        /// </summary>
        private readonly string MailID;

        public CustomMessageBox(string MailID)
        {
            InitializeComponent();
            this.MailID = MailID;
            ErrorMsg.Text = LorroRen.Resources.Please_check_your_email_and_ve;
        }

        private void Close_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Setting DialogResult closes the window when it was opened with ShowDialog.
                DialogResult = true;
            }
            catch (Exception exception)
            {
                ErrorAnalytics.ErrorLogAnalytics(exception, "Close_ClickInCustomMessageBox");
            }
        }

        private void Resnd_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var ApiUrl = CommonSettings.NewVersionBaseUrl;
                var action = "ResendVerificationMail";
                var AppName = CommonSettings.ApplicationName;
                var ApiKey = CommonSettings.ApiKey;
                // The URL is the base URL, then the action name, then the query, e.g. base +
                // "ResendVerificationMail?Username=" + MailID.
                var requestdetails = (HttpWebRequest) WebRequest.Create(ApiUrl + action + "?Username=" + MailID);
                requestdetails.Headers.Add("ApiKey:" + ApiKey);
                requestdetails.Headers.Add("AppName:" + AppName);
                dynamic jsonresult;
                // GetResponse throws WebException for HTTP error statuses, which goes to the catch
                // below.
                var jSonResult = new StreamReader(requestdetails.GetResponse().GetResponseStream()).ReadToEnd();
                if (jSonResult != null)
                {
                    jsonresult = JsonConvert.DeserializeObject(jSonResult);
                    // Both status fields are read as strings, and all three values must match for
                    // success.
                    string statusCode = jsonresult.responseStatus.status;
                    string statuscode = jsonresult.responseStatus.statusCode;
                    // Any status or content other than success shows the error message.
                    if (statusCode.Equals("Success") && statuscode.Equals("200") && (string) jsonresult.responseContent == "Success")
                        {
                            // Closes this dialog before the confirmation window is shown.
                            DialogResult = true;
                            var warningMsg = new MessageWindow(LorroRen.Resources.We_have_sent_you_a_Verificatio);
                            warningMsg.ShowDialog();
                        }
                        else
                        {
                            var warningMsg = new MessageWindow(LorroRen.Resources.An_error_occurred_while_sendin);
                            warningMsg.ShowDialog();
                        }
                }
            }
            catch (Exception exception)
            {
                // Network, parsing or missing-field errors are only logged, and the user sees no
                // message.
                ErrorAnalytics.ErrorLogAnalytics(exception, "Resnd_ClickInCustomMessageBox");
            }
        }
    }
}
