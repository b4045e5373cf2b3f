/*
 * Hosts a tabbed summary of blocked activity, with SummaryContainer navigating to a new report
 * page on each button click. Only the four buttons TopCategories, TopGroups, TopKeywords and
 * TopSites have their Foreground changed: the active one turns white and the rest turn black.
 * Handlers whose view has no button among those four set all four black. Any exception in a
 * handler is caught and passed to ErrorAnalytics with a tag made from the handler and class name,
 * so the page stays open.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using BeldaZo;
using BeldaZo.Common;
using LorroRen.Common;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for BlockingDeviceSummaryWindows.xaml
    /// </summary> 
    public partial class BlockingDeviceSummaryWindows : Page
    {
        public BlockingDeviceSummaryWindows()
        {
            InitializeComponent();
            // The page opens on the sites report, so TopSites starts white, matching what
            // TopSites_Click_1 sets.
            DeviceSiteBlockedReport objDeviceSites = new DeviceSiteBlockedReport();
            SummaryContainer.Navigate(objDeviceSites);
            TopCategories.Foreground = System.Windows.Media.Brushes.Black;
            TopGroups.Foreground = System.Windows.Media.Brushes.Black;
            TopKeywords.Foreground = System.Windows.Media.Brushes.Black;
            TopSites.Foreground = System.Windows.Media.Brushes.White;
        }

        private void TopCategories_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // A new page is built on every click, so its view model comes from a fresh XAML
                // DataContext and no earlier report state carries over.
                DeviceCategoryReport objdevicecategory = new DeviceCategoryReport();
                SummaryContainer.Navigate(objdevicecategory);
                TopCategories.Foreground = System.Windows.Media.Brushes.White;
                TopGroups.Foreground = System.Windows.Media.Brushes.Black;
                TopKeywords.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;
            }
            catch (Exception ex)
            {
                // The tag joins the handler name and the class name, which tells apart errors from
                // the handlers of this page.
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopCategories_ClickInBlockingDeviceSummaryWindows");
            }
        }

        private void TopKeywords_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The keywords view gets the same fresh-page navigation, and TopKeywords is the
                // one button set white.
                DeviceKeywordBlockedReport objdevicekeyword = new DeviceKeywordBlockedReport();
                SummaryContainer.Navigate(objdevicekeyword);
                TopCategories.Foreground = System.Windows.Media.Brushes.Black;
                TopGroups.Foreground = System.Windows.Media.Brushes.Black;
                TopKeywords.Foreground = System.Windows.Media.Brushes.White;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;
            }
            catch (Exception ex)
            {

                ErrorAnalytics.ErrorLogAnalytics(ex, "TopKeywords_ClickInBlockingDeviceSummaryWindows");
            }
        }

        private void TopGroups_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The groups report is built and shown in the same way, with only TopGroups set
                // white.
                DeviceGroupBlockedReport objdevicegroup = new DeviceGroupBlockedReport();
                SummaryContainer.Navigate(objdevicegroup);
                TopCategories.Foreground = System.Windows.Media.Brushes.Black;
                TopGroups.Foreground = System.Windows.Media.Brushes.White;
                TopKeywords.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;
            }
            catch (Exception ex)
            {

                ErrorAnalytics.ErrorLogAnalytics(ex, "TopGroups_ClickInBlockingDeviceSummaryWindows");
            }
        }

        private void TopSMS_Click(object sender, RoutedEventArgs e)
        {
        }

        private void TopCalls_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Calls has no button among the four that are recoloured, so all of them are set
                // black and none looks active.
                DeviceCallBlockedReport objdevicecalls = new DeviceCallBlockedReport();
                SummaryContainer.Navigate(objdevicecalls);
                TopCategories.Foreground = System.Windows.Media.Brushes.Black;
                TopGroups.Foreground = System.Windows.Media.Brushes.Black;
                TopKeywords.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;

            }
            catch (Exception ex)
            {

                ErrorAnalytics.ErrorLogAnalytics(ex, "TopCalls_ClickInBlockingDeviceSummaryWindows");
            }
        }

        private void TopSites_Click(object sender, RoutedEventArgs e)
        {
        }

        private void TopApps_Click(object sender, RoutedEventArgs e)
        {
            try
            {

                // Apps, like calls, has no matching button among the four, so all four are set
                // black.
                DeviceAppBlockedReport Objdeviceapps = new DeviceAppBlockedReport();
                SummaryContainer.Navigate(Objdeviceapps);
                TopCategories.Foreground = System.Windows.Media.Brushes.Black;
                TopGroups.Foreground = System.Windows.Media.Brushes.Black;
                TopKeywords.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopApps_ClickInBlockingDeviceSummaryWindows");
            }
        }

        private void TopSites_Click_1(object sender, RoutedEventArgs e)
        {
            try
            {
                // This handler sets the same sites page and colours as the constructor, bringing
                // the view back to its opening state.
                DeviceSiteBlockedReport objdevicesites = new DeviceSiteBlockedReport();
                SummaryContainer.Navigate(objdevicesites);
                TopCategories.Foreground = System.Windows.Media.Brushes.Black;
                TopGroups.Foreground = System.Windows.Media.Brushes.Black;
                TopKeywords.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.White;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "TopSites_Click_1InBlockingDeviceSummaryWindows");
            }
        }
    }
}
