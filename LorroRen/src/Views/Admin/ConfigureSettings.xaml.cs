/*
 * Runs a dialog that decides which settings profile the session will use: a brand-new one, a new
 * one based on an existing entry, or an existing entry as it is. The choice is written into shared
 * static fields on CommonSettings rather than returned from the window: the settings ID, language
 * name, name, description and the IsUseExisting flag. The mode handlers only switch which inputs
 * are enabled, and btnOK_Click_1 does all validation and writes the result. A brand-new profile
 * takes its ID from the user's language through LoadLanguage, while language names for existing
 * entries come from a web service through LanguageNameGet.
 */
using BeldaZo.Common;
using LorroRen;
using LorroRen.Common;
using LorroRen.Model;
using System;
using System.IO;
using System.Net;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for ConfigureSettings.xaml
    /// </summary>
    public partial class ConfigureSettings : Window
    {
        /// <summary>
        /// Numeric ID for the user's language, set by LoadLanguage; it stays 1 when the language
        /// string matches none of the names checked there, and btnOK_Click_1 uses it as the
        /// settings ID for a brand-new profile.
        /// </summary>
        private int LanguageId = 1;

        public ConfigureSettings()
        {
            try
            {
                //To handle all graphical representation of elements and begins their execution
                InitializeComponent();
                //Contains the list of available settings
                listviewSettings.ItemsSource = CommonSettings.m_SettingsList;
                //Disable the listSettings it is a new settings
                listviewSettings.IsEnabled = false;
                //Prop to create new setting
                NewSettings.IsChecked = true;
                // Runs at construction so LanguageId already reflects the user's language when OK
                // is pressed.
                LoadLanguage();
                //Use the first existing setting for product H
                if (CommonSettings.userInfo.product == "H" && listviewSettings.Items.Count > 0)
                {
                    listviewSettings.SelectedItem = listviewSettings.Items.GetItemAt(0);
                    CommonSettings.SelectedSettingsID = ((SettingItemComplete)listviewSettings.SelectedItems[0]).ID;
                    CommonSettings.SelectedLanguageName = LanguageNameGet(CommonSettings.SelectedSettingsID);
                    // Same outcome as choosing Exist and pressing OK; the Close call that follows
                    // ends the dialog from inside the constructor without user input.
                    CommonSettings.IsUseExisting = true;
                    this.Close();
                }
            }
            catch (Exception ex)
            {
                // Failures here are only logged, and the window is not closed by this handler.
                ErrorAnalytics.ErrorLogAnalytics(ex, "ConfigureSettings");
            }

        }
        private void listviewSettings_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
        }

        /// <summary>
        /// Brand-new mode: the list is locked because no base entry is needed, while name and
        /// description stay editable.
        /// </summary>
        private void NewSettings_Checked(object sender, RoutedEventArgs e)
        {
            try
            {
                listviewSettings.IsEnabled = false;
                txtDescription.IsEnabled = true;
                txtSettingName.IsEnabled = true;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "NewSettings_CheckedInConfigureSettings");
            }


        }

        /// <summary>
        /// New-from-existing mode: a base entry must be picked from the list, and a new name and
        /// description are also required.
        /// </summary>
        private void NewExist_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                listviewSettings.IsEnabled = true;
                txtDescription.IsEnabled = true;
                txtSettingName.IsEnabled = true;

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "NewExist_ClickInConfigureSettings");
            }


        }

        /// <summary>
        /// Use-existing mode: only the list is usable, since the chosen entry keeps its own name
        /// and description.
        /// </summary>
        private void Exist_Checked(object sender, RoutedEventArgs e)
        {
            try
            {
                listviewSettings.IsEnabled = true;
                txtDescription.IsEnabled = false;
                txtSettingName.IsEnabled = false;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Exist_CheckedInConfigureSettings");
            }


        }

        private void TextBox_TextChanged(object sender, TextChangedEventArgs e)
        {

        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {

        }
        /// <summary>
        /// Maps the user's language name to a numeric ID by exact, case-sensitive string
        /// comparison; for example "Korean" gives 3 and "French" gives 13. A name matching none of
        /// these leaves LanguageId at its previous value, which is 1 unless something set it
        /// earlier.
        /// </summary>
        public void LoadLanguage()
        {
            try
            {
                if (CommonSettings.userInfo.language == "English")
                    LanguageId = 1;
                if (CommonSettings.userInfo.language == "Hindi")
                    LanguageId = 2;
                if (CommonSettings.userInfo.language == "Korean")
                    LanguageId = 3;
                if (CommonSettings.userInfo.language == "Japanese")
                    LanguageId = 4;
                if (CommonSettings.userInfo.language == "Russian")
                    LanguageId = 5;
                if (CommonSettings.userInfo.language == "Arabic")
                    LanguageId = 6;
                if (CommonSettings.userInfo.language == "Spanish")
                    LanguageId = 7;
                if (CommonSettings.userInfo.language == "Italian")
                    LanguageId = 8;
                if (CommonSettings.userInfo.language == "Bengali")
                    LanguageId = 9;
                if (CommonSettings.userInfo.language == "Portuguese")
                    LanguageId = 10;
                if (CommonSettings.userInfo.language == "Turkish")
                    LanguageId = 11;
                if (CommonSettings.userInfo.language == "French")
                    LanguageId = 13;
                if (CommonSettings.userInfo.language == "Chinese")
                    LanguageId = 14;
                if (CommonSettings.userInfo.language == "German")
                    LanguageId = 15;

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadLanguageInConfigureSettings");
            }


        }
        /// <summary>
        /// Validates the chosen mode and writes the result to CommonSettings before closing; each
        /// validation failure shows a message and returns with the dialog still open. The first
        /// check fails when NewSettings is unchecked and nothing is selected, any mode other than
        /// Exist takes the new-profile path, and Exist takes the selected entry as it is.
        /// </summary>
        private void btnOK_Click_1(object sender, RoutedEventArgs e)
        {
            try
            {
                //To check any settings selected or not from the list
                if (NewSettings.IsChecked == false && listviewSettings.SelectedItems.Count == 0)
                {
                    MessageWindow messageWindow = new MessageWindow(LorroRen.Resources.Please_select_existing_setting);
                    messageWindow.ShowDialog();
                    return;
                }
                //for new setting user default settings
                else if (Exist.IsChecked == false)
                {
                    //To check settings name is null or not
                    if (string.IsNullOrEmpty(txtSettingName.Text))
                    {
                        MessageWindow messageWindow = new MessageWindow(LorroRen.Resources.Please_enter_the_settings_name);
                        messageWindow.ShowDialog();
                        txtSettingName.Focus();
                        return;
                    }
                    //To check setting name is already exist or not
                    if (CommonSettings.m_SettingsList != null)
                    {
                        // Names are compared after ToLower, so "Default" and "default" count as
                        // the same name and the new one is rejected.
                        for (int i = 0; i < CommonSettings.m_SettingsList.Count; i++)
                        {
                            if (CommonSettings.m_SettingsList[i].FriendlyName.ToLower() == txtSettingName.Text.ToLower())
                            {
                                MessageWindow messageWindow = new MessageWindow(LorroRen.Resources.A_settings_with_the_same_name_);
                                messageWindow.ShowDialog();
                                txtSettingName.Focus();
                                return;
                            }
                        }
                    }
                    CommonSettings.SelectedSettingName = txtSettingName.Text;
                    CommonSettings.SelectedDescription = txtDescription.Text;
                    //To check new setting or  new setting based on existing 
                    if (NewSettings.IsChecked == true)
                    {
                        // A brand-new profile uses the language ID as its settings ID; for
                        // example, a Korean user gets SelectedSettingsID 3 and
                        // SelectedLanguageName "Korean".
                        CommonSettings.SelectedSettingsID = LanguageId;
                        CommonSettings.SelectedLanguageName = CommonSettings.userInfo.language;
                    }
                    if (NewExist.IsChecked == true)
                    {
                        // Reads the first selected entry; the earlier check has already returned
                        // if NewSettings is unchecked and nothing is selected.
                        CommonSettings.SelectedSettingsID = ((SettingItemComplete)listviewSettings.SelectedItems[0]).ID;
                        CommonSettings.SelectedLanguageName = LanguageNameGet(CommonSettings.SelectedSettingsID);
                    }

                }
                else
                {
                    //To get selected settings language id and name
                    CommonSettings.SelectedSettingsID = ((SettingItemComplete)listviewSettings.SelectedItems[0]).ID;
                    CommonSettings.SelectedLanguageName = LanguageNameGet(CommonSettings.SelectedSettingsID);
                    if (Exist.IsChecked == true)
                    {
                        // IsUseExisting is set only here and in the constructor's automatic path;
                        // the new-profile paths leave it unchanged.
                        CommonSettings.IsUseExisting = true;
                    }
                }
                this.Close();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "btnOK_Click_1InConfigureSettings");
            }
        }

        //Get the language name for respective setting id
        public string LanguageNameGet(int SettingId)
        {
            try
            {
                // Builds the request as the base URL plus "GetSettingsLanguage" with Apikey,
                // Appname and SettingsId query parameters; the whole response body is returned as
                // the language name, with no parsing or trimming.
                string url, method, apikey, appname;
                url = CommonSettings.AdvancedBaseUrl;
                method = "GetSettingsLanguage";
                appname = CommonSettings.ApplicationName;
                apikey = CommonSettings.Apikey;
                //Request to get language name
                HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(url + method + "?Apikey=" + apikey + "&Appname=" + appname + "&SettingsId=" + SettingId);
                //Response for the above request
                HttpWebResponse httpWebResponse = (HttpWebResponse)httpWebRequest.GetResponse();
                //Stream all response from above reponse
                Stream responseStream = httpWebResponse.GetResponseStream();
                //Reading from response stream and returning to method
                return new StreamReader(responseStream).ReadToEnd();

            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LanguageNameGetInConfigureSettings");
                // Any failure, such as a malformed URL, a network error or an HTTP error status
                // raised by GetResponse, is logged and falls back to "English", so callers always
                // receive a string.
                return "English"; //Default Language

            }
        }

        /// <summary>
        /// Closes without touching CommonSettings, so any previously stored selection stays as it
        /// was.
        /// </summary>
        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                this.Close();
            }
            catch(Exception ex)
            {

            }
        }
    }
}
