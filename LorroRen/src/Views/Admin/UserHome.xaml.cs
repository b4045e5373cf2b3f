/*
 * Account home page for the user that works as a menu. Each handler builds a page for user info,
 * password change, subscription or download, passes along the MainWindow it was given, and then
 * navigates the window's maincontainer frame to that page. Passing the window on gives those pages
 * access to the main frame; UserInfo hands it to its view model. Each handler catches and logs its
 * exceptions under a tag made of the handler name plus "InUserHome".
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Interaction logic for UserHome.xaml
    /// </summary>
    public partial class UserHome : Page
    {
        /// <summary>
        /// Set once by the constructor and passed to every child page. If it is null, each handler
        /// throws and logs.
        /// </summary>
        MainWindow m_main;
        public UserHome(MainWindow main)
        {
            InitializeComponent();
            m_main = main;
            BeldaZo.Common.CommonSettings.BackObject = "UserHome";
        }


        #region Control Event

        /// <summary>
        /// Go to UserInfo Page
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void UserInfo_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // UserInfo's constructor dereferences its view model without a catch, so a
                // mismatched DataContext surfaces here as a logged exception.
                UserInfo userinfo = new UserInfo(m_main);
                m_main.maincontainer.Navigate(userinfo);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "UserInfo_ClickInUserHome");
            }
        }


        /// <summary>
        /// Go to ChangePassword Page
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Password_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                ChangePassword changepassword = new ChangePassword(m_main);
                m_main.maincontainer.Navigate(changepassword);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Password_ClickInUserHome");
            }
        }


        /// <summary>
        /// Go to Subscribe Page
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Subscribe_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Subscribe subscribe = new Subscribe(m_main);
                m_main.maincontainer.Navigate(subscribe);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Subscribe_ClickInUserHome");
            }
        }

        private void Download_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Download download = new Download(m_main);
                m_main.maincontainer.Navigate(download);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Download_ClickInUserHome");
            }
        }
        #endregion
    }


}
