using System;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// UsageDeviceSummary
    /// </summary>
    public partial class UsageDeviceSummary : Page
    {
        
        private DeviceSummary objDeviceSummary;
        
        /// <summary>
        /// UsageDeviceSummary
        /// </summary>
        public UsageDeviceSummary(DeviceSummary Summary)
        {
            this.InitializeComponent();
            this.objDeviceSummary = Summary;
            DeviceCallUsageReport DeviceCallUsageReport = new DeviceCallUsageReport(this);
            SummaryContainer.Navigate(DeviceCallUsageReport);

        }

        private void TopCalls_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                DeviceCallUsageReport DeviceCallUsageReport = new DeviceCallUsageReport(this);
                SummaryContainer.Navigate(DeviceCallUsageReport);
                TopCalls.Foreground = System.Windows.Media.Brushes.White;
                TopSMS.Foreground = System.Windows.Media.Brushes.Black;
                TopApps.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;
            }

            catch (Exception ex)
            {

                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "TopCalls_ClickInUsageDeviceSummary");
            }
        }
        private void TopSMS_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                DeviceSMSUsageReport DeviceSMSUsageReport = new DeviceSMSUsageReport(this);
                SummaryContainer.Navigate(DeviceSMSUsageReport);
                TopCalls.Foreground = System.Windows.Media.Brushes.Black;
                TopSMS.Foreground = System.Windows.Media.Brushes.White;
                TopApps.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;
            }
            catch (Exception)
            {

                
            }
        }

        private void TopApps_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                DeviceAppUsageReport DeviceAppUsageReport = new DeviceAppUsageReport();
                SummaryContainer.Navigate(DeviceAppUsageReport);

                TopCalls.Foreground = System.Windows.Media.Brushes.Black;
                TopSMS.Foreground = System.Windows.Media.Brushes.Black;
                TopApps.Foreground = System.Windows.Media.Brushes.White;
                TopSites.Foreground = System.Windows.Media.Brushes.Black;
            }
            catch (Exception)
            {

                
            }
        }

        private void TopSites_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                DeviceSiteUsageReport DeviceSiteUsageReport = new DeviceSiteUsageReport();
                SummaryContainer.Navigate(DeviceSiteUsageReport);

                TopCalls.Foreground = System.Windows.Media.Brushes.Black;
                TopSMS.Foreground = System.Windows.Media.Brushes.Black;
                TopApps.Foreground = System.Windows.Media.Brushes.Black;
                TopSites.Foreground = System.Windows.Media.Brushes.White;
            }
            catch (Exception)
            {

                
            }
        }
    }
}
