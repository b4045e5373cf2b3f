/*
 * Code-behind for a report menu page whose buttons each build a report page and navigate the main
 * window's frame to it. The constructor stores the main window for those navigations and writes
 * this page's name into the shared CommonSettings.BackObject. The web, device, blocking and usage
 * handlers discard exceptions silently, while the blocking-by-device and blocking-by-category
 * handlers log them.
 */
using System;
using System.Windows;
using System.Windows.Controls;

using BeldaZo.Common;


using BELDAZO;
using BELDAZO.Views.Admin;
using BeldaZo.Views.Report;
using Newtonsoft.Json;

namespace LorroRen.Views.Report
{
    /// <summary>
    /// Interaction logic for SimpleReport.xaml
    /// </summary>
    public partial class SimpleReport : Page
    {
        MainWindow m_main;
        public SimpleReport(MainWindow main)
        {
            this.InitializeComponent();
            m_main = main;
            // The same static is also written by other pages, such as SimpleSettingsWindow, so it
            // holds the name of whichever of them was constructed last.
            CommonSettings.BackObject = "SimpleReport";
        }

        private void Web_Click(object sender, RoutedEventArgs e)
        {
            // An exception here is swallowed, which leaves the current page displayed and writes
            // no log entry.
            try
            {
                 // AdminWebReport and AdminDeviceReport receive the main window, while the
                 // blocking and usage pages below are created without it.
                 AdminWebReport map = new AdminWebReport(m_main);
                 m_main.maincontainer.Navigate(map);
            }
            catch (Exception)
            {
            }
        }

        private void devices_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                BeldaZo.Views.Report.AdminDeviceReport map = new BeldaZo.Views.Report.AdminDeviceReport(m_main);
                m_main.maincontainer.Navigate(map);
            }
            catch (Exception)
            {
            }
        }

        private void Category_Click(object sender, RoutedEventArgs e)
        {

        }

        private void Sites_Click(object sender, RoutedEventArgs e)
        {

        }

        private void siteusage_Click(object sender, RoutedEventArgs e)
        {

        }

        private void blocking_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Each click navigates to a new instance, so no state carries over from an earlier
                // visit to this report.
                BeldaZo.Views.Report.TopSitesBlocked map = new BeldaZo.Views.Report.TopSitesBlocked();
                m_main.maincontainer.Navigate(map);
            }
            catch (Exception)
            {
            }
        }

        private void usage_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                BeldaZo.Views.Report.TopSiteUsage map = new BeldaZo.Views.Report.TopSiteUsage();
                m_main.maincontainer.Navigate(map);
            }
            catch (Exception)
            {
            }
        }

        private void blockingDevice_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                BeldaZo.Views.Report.TopDeviceBlocked map = new BeldaZo.Views.Report.TopDeviceBlocked();
                m_main.maincontainer.Navigate(map);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "devices_ClickInAdminBlocking");
            }
        }

        private void blockingCat_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                BeldaZo.Views.Report.TopCategoryBlocked map = new BeldaZo.Views.Report.TopCategoryBlocked();
                m_main.maincontainer.Navigate(map);
            }
            catch (Exception ex)
            {
                // This logs under the same label as blockingDevice_Click, so entries from the two
                // buttons share one name.
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "devices_ClickInAdminBlocking");
            }
        }
    }
}
