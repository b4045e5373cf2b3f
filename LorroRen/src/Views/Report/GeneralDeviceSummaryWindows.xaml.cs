/*
 * Hosts a Page whose SummaryContainer frame shows either a DeviceAppReport or a DeviceWebReport,
 * switched by the AppSummary and WebSummary buttons. Each switch navigates the frame to a new page
 * instance and colors the active button's text white and the other button's text black, so the
 * colors mark the report in view.
 */
#region

using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

#endregion

namespace BeldaZo.Views.Report
{
    /// <summary>
    ///     Interaction logic for GeneralDeviceSummaryWindows.xaml
    /// </summary>
    public partial class GeneralDeviceSummaryWindows : Page
    {
        private DeviceSummary objSummary;

        public GeneralDeviceSummaryWindows(DeviceSummary summary)
        {
            // Opens on the app report, so the app button starts highlighted.
            InitializeComponent();
            var appReport = new DeviceAppReport();
            SummaryContainer.Navigate(appReport);
            AppSummary.Foreground = Brushes.White;
            WebSummary.Foreground = Brushes.Black;
        }

        private void AppSummary_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // A fresh DeviceAppReport is created on every click rather than reusing an earlier
                // one.
                var appReport = new DeviceAppReport();
                SummaryContainer.Navigate(appReport);
                AppSummary.Foreground = Brushes.White;
                WebSummary.Foreground = Brushes.Black;
            }
            catch (Exception ex)
            {
                // Errors go to the shared logger tagged with the handler and page name, rather
                // than escaping the click handler.
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "AppSummary_ClickInGeneralDeviceSummaryWindows");
            }
        }

        private void WebSummary_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var webReport = new DeviceWebReport();
                SummaryContainer.Navigate(webReport);
                WebSummary.Foreground = Brushes.White;
                AppSummary.Foreground = Brushes.Black;
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "WebSummary_ClickInGeneralDeviceSummaryWindows");
            }
        }
    }
}
