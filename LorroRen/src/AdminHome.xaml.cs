/*
 * Admin landing page that turns each button click into navigation: the handler builds a new admin
 * page and passes it to the main window's maincontainer.Navigate. The MainWindow given to the
 * constructor is kept and handed on to the pages it opens, except SettingsMain, which is built
 * without it. Each handler catches any exception and logs it through
 * ErrorAnalytics.ErrorLogAnalytics with a tag naming the handler, so the click does not crash the
 * window.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using LorroRen.Common;

namespace BELDAZO
{
    public partial class AdminHome : Page
    {
        /// <summary>
        /// Window whose maincontainer hosts every page opened from here; if null, each handler
        /// throws inside its try block and only logs.
        /// </summary>
        private MainWindow m_main;
        public AdminHome(MainWindow main)
        {
            this.InitializeComponent();
            m_main = main;
        }
        private void User_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Views.Admin.UserHome User = new Views.Admin.UserHome(m_main);
                m_main.maincontainer.Navigate(User);
            }
            catch (Exception ex) { ErrorAnalytics.ErrorLogAnalytics(ex, "User_ClickInAdminHome"); }
        }

        private void Settings_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The settings page depends on the logged-in user's product code: "H" opens
                // SettingsMain and "E" opens Settings, while any other value, including null,
                // matches neither branch, so the click does nothing.
                if (BeldaZo.Common.CommonSettings.userInfo.product == "H")
                {
                    Views.Admin.SettingsMain Settings = new Views.Admin.SettingsMain();
                    m_main.maincontainer.Navigate(Settings);
                }else if (BeldaZo.Common.CommonSettings.userInfo.product == "E")
                {
                    Views.Admin.Settings Settings = new Views.Admin.Settings(m_main);
                    m_main.maincontainer.Navigate(Settings);
                }
                
            }
            catch (Exception ex) { ErrorAnalytics.ErrorLogAnalytics(ex, "Settings_ClickInAdminHome"); }
        }

        private void Devices_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Views.Admin.Devices Device = new Views.Admin.Devices(m_main);
                m_main.maincontainer.Navigate(Device);
            }
            catch (Exception ex) { ErrorAnalytics.ErrorLogAnalytics(ex, "Devices_ClickInAdminHome"); }
        }
    }
}
