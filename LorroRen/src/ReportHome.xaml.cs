/*
 * Report menu page: each button builds a fresh report page for web, app, call, SMS, usage,
 * blocking or device data and navigates the main window's maincontainer to it, passing along the
 * MainWindow received at construction. No state is kept besides that window reference, so handlers
 * can run in any order and every click yields a new page instance. Each handler catches exceptions
 * and logs them through ErrorAnalytics.ErrorLogAnalytics with a handler-specific tag instead of
 * letting them escape the click event.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using LorroRen.Common;

namespace BELDAZO
{
    public partial class ReportHome : Page
    {
        /// <summary>
        /// Shared with every report page opened here; if it is null, m_main.maincontainer throws,
        /// the exception is caught and logged, and no navigation happens.
        /// </summary>
        private MainWindow m_main;
        public ReportHome(MainWindow main)
        {
            this.InitializeComponent();
            m_main = main;
        }

        private void Web_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Views.Admin.AdminWebReport WebReport = new Views.Admin.AdminWebReport(m_main);
                m_main.maincontainer.Navigate(WebReport);
            }
            catch (Exception ex) { ErrorAnalytics.ErrorLogAnalytics(ex, "Web_ClickInReportHome"); }
        }

        private void App_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Views.Admin.AdminAppReport AppReport = new Views.Admin.AdminAppReport(m_main);
                m_main.maincontainer.Navigate(AppReport);
            }
            catch (Exception ex) { ErrorAnalytics.ErrorLogAnalytics(ex, "App_ClickInReportHome"); }
        }

        private void Call_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Views.Admin.AdminCallReport CallReport = new Views.Admin.AdminCallReport(m_main);
                m_main.maincontainer.Navigate(CallReport);
            }
            catch (Exception ex) { ErrorAnalytics.ErrorLogAnalytics(ex, "Call_ClickInReportHome"); }
        }

        /// <summary>
        /// Its log tag starts with lowercase "sms_", matching the handler name as written, unlike
        /// the capitalised Web_ and App_ tags.
        /// </summary>
        private void sms_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Views.Admin.AdminSmsReport SmsReport = new Views.Admin.AdminSmsReport(m_main);
                m_main.maincontainer.Navigate(SmsReport);
            }
            catch (Exception ex) { ErrorAnalytics.ErrorLogAnalytics(ex, "sms_ClickInReportHome"); }
        }

        private void usage_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Views.Admin.AdminUsage Usage = new Views.Admin.AdminUsage(m_main);
                m_main.maincontainer.Navigate(Usage);
            }
            catch (Exception ex) { ErrorAnalytics.ErrorLogAnalytics(ex, "usage_ClickInReportHome"); }
        }

        private void blocking_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Views.Admin.AdminBlocking Blocking = new Views.Admin.AdminBlocking(m_main);
                m_main.maincontainer.Navigate(Blocking);
            }
            catch (Exception ex) { ErrorAnalytics.ErrorLogAnalytics(ex, "blocking_ClickInReportHome"); }
        }

        private void devices_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Unlike the other reports, the device report page lives under
                // BeldaZo.Views.Report.
                BeldaZo.Views.Report.AdminDeviceReport Device = new BeldaZo.Views.Report.AdminDeviceReport(m_main);
                m_main.maincontainer.Navigate(Device);
            }
            catch (Exception ex) { ErrorAnalytics.ErrorLogAnalytics(ex, "devices_ClickInReportHome"); }
        }

        /// <summary>
        /// Returns to the admin menu by building a new AdminHome with the same window rather than
        /// reusing an earlier instance, so each trip back constructs the page again.
        /// </summary>
        private void Home_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                AdminHome AdminHome = new AdminHome(m_main);
                m_main.maincontainer.Navigate(AdminHome);
            }
            catch (Exception ex) { ErrorAnalytics.ErrorLogAnalytics(ex, "Home_ClickInReportHome"); }
        }
    }
}
