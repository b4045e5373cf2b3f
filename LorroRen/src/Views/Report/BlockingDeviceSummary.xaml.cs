/*
 * Hosts a set of blocked-activity reports in the SummaryContainer frame and lets a row of tabs
 * switch between them. The constructor keeps the DeviceSummary it is given and opens the calls
 * report. Each working tab handler then builds a fresh report page, navigates the frame to it, and
 * sets the foreground of all six tabs so that only its own is white. Three handlers have empty
 * bodies and change nothing when raised. Exceptions from a handler are caught and passed to
 * ErrorAnalytics with a tag naming the handler and this page.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using BeldaZo;
using LorroRen.Common;


namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for BlockingDeviceSummary.xaml
    /// </summary> 
    public partial class BlockingDeviceSummary : Page
    {
        DeviceSummary objDeviceSummary;
        /// <summary>
        /// The page opens on the blocked-calls report.
        /// </summary>
        public BlockingDeviceSummary(DeviceSummary Summary)
        {
            // SummaryContainer and the tab elements are created by InitializeComponent, so it must
            // run before the frame or any tab is touched.
            InitializeComponent();
            objDeviceSummary = Summary;
            DeviceCallBlockedReport objtoploaction = new DeviceCallBlockedReport();
            // No tab colors are set here, so the tabs keep the foregrounds they start with until
            // one is clicked. There is no try/catch either, so a failure building the first report
            // reaches the code creating this page.
            SummaryContainer.Navigate(objtoploaction);
        }

        /// <summary>
        /// Each tab handler builds a new report page, so nothing from an earlier visit to that tab
        /// is reused. It then recolors all six tabs so only the chosen one is white.
        /// </summary>
        private void TopCategories_Click(object sender, RoutedEventArgs e)
        {
            try
            {

                // If building the report throws, control jumps to the catch before any recoloring,
                // so the previously highlighted tab stays white.
                DeviceCategoryReport objdevicecategory = new DeviceCategoryReport();
                // Navigate swaps what the frame shows for the new page, and the recolor lines run
                // only after it returns.
                SummaryContainer.Navigate(objdevicecategory);
                // All six tabs are set every time because no handler tracks which tab was white;
                // adding a tab means adding a line to every handler.
                TopCategories.Foreground = System.Windows.Media.Brushes.White;
                TopCalls.Foreground = System.Windows.Media.Brushes.Black;
                TopApps.Foreground = System.Windows.Media.Brushes.Black;
                TopGroups.Foreground = System.Windows.Media.Brushes.Black;
                TopKeywords.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;
            }
            catch (Exception ex)
            {
                // The tag names the handler and the page so log entries can be traced back; keep
                // it distinct per handler.
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopCategories_ClickInBlockingDeviceSummary");
            }
        }

        /// <summary>
        /// Opens the keyword report and whitens only TopKeywords, in the same build, navigate and
        /// recolor order as the other handlers.
        /// </summary>
        private void TopKeywords_Click(object sender, RoutedEventArgs e)
        {
            try
            {

                DeviceKeywordBlockedReport objdevicekeyword = new DeviceKeywordBlockedReport();
                SummaryContainer.Navigate(objdevicekeyword);
                TopCategories.Foreground = System.Windows.Media.Brushes.Black;
                TopCalls.Foreground = System.Windows.Media.Brushes.Black;
                TopApps.Foreground = System.Windows.Media.Brushes.Black;
                TopGroups.Foreground = System.Windows.Media.Brushes.Black;
                TopKeywords.Foreground = System.Windows.Media.Brushes.White;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopKeywords_ClickInBlockingDeviceSummary");
            }
        }

        /// <summary>
        /// Opens the group report and whitens only TopGroups.
        /// </summary>
        private void TopGroups_Click(object sender, RoutedEventArgs e)
        {
            try
            {

                DeviceGroupBlockedReport objdevicegroup = new DeviceGroupBlockedReport();
                SummaryContainer.Navigate(objdevicegroup);
                TopCategories.Foreground = System.Windows.Media.Brushes.Black;
                TopCalls.Foreground = System.Windows.Media.Brushes.Black;
                TopApps.Foreground = System.Windows.Media.Brushes.Black;
                TopGroups.Foreground = System.Windows.Media.Brushes.White;
                TopKeywords.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;
            }
            catch (Exception ex)
            {

                ErrorAnalytics.ErrorLogAnalytics(ex, "TopGroups_ClickInBlockingDeviceSummary");
            }
        }

        /// <summary>
        /// With an empty body, raising this leaves the current report and the tab colors as they
        /// are.
        /// </summary>
        private void TopSMS_Click(object sender, RoutedEventArgs e)
        {
        }

        private void TopCalls_Click(object sender, RoutedEventArgs e)
        {
            try
            {

                // This is the same report the constructor shows, built again rather than reused.
                DeviceCallBlockedReport objdevicecalls = new DeviceCallBlockedReport();
                SummaryContainer.Navigate(objdevicecalls);
                TopCategories.Foreground = System.Windows.Media.Brushes.Black;
                // Unlike the constructor, this path does whiten TopCalls. After a click the calls
                // tab shows as selected even though the same report was already the one on screen.
                TopCalls.Foreground = System.Windows.Media.Brushes.White;
                TopApps.Foreground = System.Windows.Media.Brushes.Black;
                TopGroups.Foreground = System.Windows.Media.Brushes.Black;
                TopKeywords.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;
            }
            catch (Exception ex)
            {

                ErrorAnalytics.ErrorLogAnalytics(ex, "TopCalls_ClickInBlockingDeviceSummary");
            }
        }

        /// <summary>
        /// The sites report is opened by TopSites_Click_1, and this handler does nothing.
        /// </summary>
        private void TopSites_Click(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// Opens the apps report and whitens only TopApps.
        /// </summary>
        private void TopApps_Click(object sender, RoutedEventArgs e)
        {
            try
            {

                DeviceAppBlockedReport Objdeviceapps = new DeviceAppBlockedReport();
                SummaryContainer.Navigate(Objdeviceapps);
                TopCategories.Foreground = System.Windows.Media.Brushes.Black;
                TopCalls.Foreground = System.Windows.Media.Brushes.Black;
                TopApps.Foreground = System.Windows.Media.Brushes.White;
                TopGroups.Foreground = System.Windows.Media.Brushes.Black;
                TopKeywords.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopApps_ClickInBlockingDeviceSummary");
            }
        }

        /// <summary>
        /// Opens the sites report and whitens only TopSites. Its log tag keeps the _1 suffix, so a
        /// search for the handler's exact name finds its entries.
        /// </summary>
        private void TopSites_Click_1(object sender, RoutedEventArgs e)
        {
            try
            {

                DeviceSiteBlockedReport objdevicesites = new DeviceSiteBlockedReport();
                SummaryContainer.Navigate(objdevicesites);
                TopCategories.Foreground = System.Windows.Media.Brushes.Black;
                TopCalls.Foreground = System.Windows.Media.Brushes.Black;
                TopApps.Foreground = System.Windows.Media.Brushes.Black;
                TopGroups.Foreground = System.Windows.Media.Brushes.Black;
                TopKeywords.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.White;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopSites_Click_1InBlockingDeviceSummary");
            }
        }

        /// <summary>
        /// The body is empty, and no TopDevices element appears in any recolor list, so no report
        /// or highlight is tied to this handler here.
        /// </summary>
        private void TopDevices_Click(object sender, RoutedEventArgs e)
        {
        }
    }
}
