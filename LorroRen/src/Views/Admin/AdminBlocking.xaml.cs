/*
 * Admin page that works as a menu of blocking reports. Each click handler builds a fresh report
 * page and navigates the MainWindow's maincontainer frame to it, so the report replaces this menu
 * in the main window. The window passed to the constructor is the only shared state, and every
 * handler depends on it. Each handler catches any exception from building the page or navigating
 * and hands it to ErrorLogAnalytics. The tag it passes is the handler name plus the class name,
 * and the current page stays on screen instead of the app crashing.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Interaction logic for AdminBlocking.xaml
    /// </summary>
    public partial class AdminBlocking : Page
    {
        /// <summary>
        /// Window whose maincontainer frame every handler navigates; it is set once in the
        /// constructor. If it is null, each handler throws on Navigate and only logs the error.
        /// </summary>
        MainWindow m_main;
        public AdminBlocking(MainWindow window)
        {
            InitializeComponent();
            m_main = window;
            // Overwrites the shared static BackObject, so after construction it names this page
            // until another page sets it.
            BeldaZo.Common.CommonSettings.BackObject = "AdminBlock";
        }

        private void calls_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // A new instance is made on each click, so every visit starts the report page from
                // its own constructor rather than reusing an earlier one.
                BeldaZo.Views.Report.TopCallsBlocked topcallblocked = new BeldaZo.Views.Report.TopCallsBlocked();
                m_main.maincontainer.Navigate(topcallblocked);
            }
            catch(Exception ex)
            {
                // The tag pattern, handler name plus "InAdminBlocking", identifies the source in
                // the error log, and the other handlers follow it.
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "calls_ClickInAdminBlocking");
            }
        }

        private void Apps_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                BeldaZo.Views.Report.TopAppsBlocked topappsblocked = new BeldaZo.Views.Report.TopAppsBlocked();
                m_main.maincontainer.Navigate(topappsblocked);
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Apps_ClickInAdminBlocking");
            }
        }

        private void Sites_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                BeldaZo.Views.Report.TopSitesBlocked topweb = new BeldaZo.Views.Report.TopSitesBlocked();
                m_main.maincontainer.Navigate(topweb);
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Sites_ClickInAdminBlocking");
            }
        }

        private void devices_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                BeldaZo.Views.Report.TopDeviceBlocked topdevice = new BeldaZo.Views.Report.TopDeviceBlocked();
                m_main.maincontainer.Navigate(topdevice);
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "devices_ClickInAdminBlocking");
            }
        }

        private void Category_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                BeldaZo.Views.Report.TopCategoryBlocked topcategory = new BeldaZo.Views.Report.TopCategoryBlocked();
                m_main.maincontainer.Navigate(topcategory);
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Category_ClickInAdminBlocking");
            }
        }

        private void keywords_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                BeldaZo.Views.Report.TopKeywordsBlocked topkeywords = new BeldaZo.Views.Report.TopKeywordsBlocked();
                m_main.maincontainer.Navigate(topkeywords);
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "keywords_ClickInAdminBlocking");
            }
        }

        private void Blocked_Click(object sender, RoutedEventArgs e)
        {
        }

        private void Groups_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                BeldaZo.Views.Report.TopGroupsBlocked topgroups = new BeldaZo.Views.Report.TopGroupsBlocked();
                m_main.maincontainer.Navigate(topgroups);
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Groups_ClickInAdminBlocking");
            }
        }
    }
}
