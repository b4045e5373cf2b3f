using System;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// UsageDeviceSummaryWindows
    /// </summary>
    public partial class UsageDeviceSummaryWindows : Page
    {
        
        /// <summary>
        /// UsageDeviceSummaryWindows
        /// </summary>
        public UsageDeviceSummaryWindows()
        {
            
            this.InitializeComponent();
            DeviceAppUsageReport DeviceAppUsageReport = new DeviceAppUsageReport();
            SummaryContainer.Navigate(DeviceAppUsageReport);
            TopApps.Foreground = System.Windows.Media.Brushes.White;
            TopSites.Foreground = System.Windows.Media.Brushes.Black;
        }

        private void TopApps_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                DeviceAppUsageReport DeviceAppUsageReport = new DeviceAppUsageReport();
                SummaryContainer.Navigate(DeviceAppUsageReport);
                TopApps.Foreground = System.Windows.Media.Brushes.White;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "TopApps_ClickInUsageDeviceSummaryWindows");
            }
        }

        private void TopSites_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                DeviceSiteUsageReport DeviceSiteUsageReport = new DeviceSiteUsageReport();
                SummaryContainer.Navigate(DeviceSiteUsageReport);
                TopApps.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.White;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "TopSites_ClickInUsageDeviceSummaryWindows");
            }
        }
    }
}
