/*
 * User information page: the constructor gives its UserInfoViewModel the MainWindow, and
 * cbLanguage's Initialized handler preselects the saved language. SelIndex reads
 * CommonSettings.userInfo.language and maps it to a fixed index in cbLanguage, so the combo box
 * items must stay in that exact order. The handler calls SelIndex inside a second catch that
 * clears the selection if anything escapes.
 */
using BeldaZo.ViewModel.Admin;
using System;
using System.Windows;
using System.Windows.Controls;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Interaction logic for UserInfo.xaml
    /// </summary>
    public partial class UserInfo : Page
    {
        UserInfoViewModel viewmodel;
        public UserInfo(MainWindow main)
        {
            InitializeComponent();
            // Unlike Settings, this constructor has no catch, so if the DataContext is not a
            // UserInfoViewModel the next line throws to whoever creates the page.
            viewmodel = this.DataContext as UserInfoViewModel;
            viewmodel.m_main = main;
            BeldaZo.Common.CommonSettings.BackObject = "UserInfo";
        }
        #region Controls Events

        private void TextBox_TextChanged(object sender, TextChangedEventArgs e)
        {

        }
        private void RadioButton_Checked(object sender, RoutedEventArgs e)
        {

        }

        #endregion

        /// <summary>
        /// Maps the stored language name to its position in cbLanguage. The indices follow the
        /// AvailableLanguage list in language-id order, so "French" is item 11.
        /// </summary>
        public void SelIndex()
        {
            try
            {
                // Comparisons are exact and case-sensitive, so "english" or a name with extra
                // spaces matches nothing and leaves SelectedIndex unchanged. The ifs are
                // independent, but at most one can match because the names differ. For example, a
                // stored "Turkish" fails the first ten tests, sets index 10, and then fails the
                // last three.
                if (BeldaZo.Common.CommonSettings.userInfo.language == "English")
                {
                    cbLanguage.SelectedIndex = 0;
                }
                if (BeldaZo.Common.CommonSettings.userInfo.language == "Hindi")
                {
                    cbLanguage.SelectedIndex = 1;
                }
                if (BeldaZo.Common.CommonSettings.userInfo.language == "Korean")
                {
                    cbLanguage.SelectedIndex = 2;
                }
                if (BeldaZo.Common.CommonSettings.userInfo.language == "Japanese")
                {
                    cbLanguage.SelectedIndex = 3;
                }
                if (BeldaZo.Common.CommonSettings.userInfo.language == "Russian")
                {
                    cbLanguage.SelectedIndex = 4;
                }
                if (BeldaZo.Common.CommonSettings.userInfo.language == "Arabic")
                {
                    cbLanguage.SelectedIndex = 5;
                }
                if (BeldaZo.Common.CommonSettings.userInfo.language == "Spanish")
                {
                    cbLanguage.SelectedIndex = 6;
                }
                if (BeldaZo.Common.CommonSettings.userInfo.language == "Italian")
                {
                    cbLanguage.SelectedIndex = 7;
                }
                if (BeldaZo.Common.CommonSettings.userInfo.language == "Bengali")
                {
                    cbLanguage.SelectedIndex = 8;
                }
                if (BeldaZo.Common.CommonSettings.userInfo.language == "Portuguese")
                {
                    cbLanguage.SelectedIndex = 9;
                }
                if (BeldaZo.Common.CommonSettings.userInfo.language == "Turkish")
                {
                    cbLanguage.SelectedIndex = 10;
                }
                if (BeldaZo.Common.CommonSettings.userInfo.language == "French")
                {
                    cbLanguage.SelectedIndex = 11;
                }
                if (BeldaZo.Common.CommonSettings.userInfo.language == "Chinese")
                {
                    cbLanguage.SelectedIndex = 12;
                }
                if (BeldaZo.Common.CommonSettings.userInfo.language == "German")
                {
                    cbLanguage.SelectedIndex = 13;
                }
            }
            catch(Exception ex)
            {
                // A null userInfo throws on the first test and is logged here, leaving the
                // selection unchanged.
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "SelIndexInUserInfo");
            }
        }

        /// <summary>
        /// Runs on Loaded, once the bound language list is in the combo box. SelIndex relies only
        /// on CommonSettings.
        /// </summary>
        private void cbLanguage_Initialized(object sender, EventArgs e)
        {
            try
            {
                // SelIndex catches its own exceptions, so the catch below runs only if something
                // escapes that handler, such as an error thrown while logging.
                SelIndex();
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "cbLanguage_InitializedInUserInfo");
                // Index -1 clears the selection, so no language is shown rather than a leftover
                // one.
                cbLanguage.SelectedIndex = -1;
            }
        }
    }
}
