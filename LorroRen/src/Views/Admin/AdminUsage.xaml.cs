using System;
using System.Windows;
using System.Windows.Controls;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Usage menu of the reports, like AdminBlocking for the blocked reports: the 30-day totals and
    /// a button for each top-usage report. Their Back leads here.
    /// </summary>
    public partial class AdminUsage : Page
    {
        MainWindow m_main;

        public AdminUsage(MainWindow main)
        {
            InitializeComponent();
            m_main = main;
            BeldaZo.Common.CommonSettings.BackObject = "AdminUsage";
        }

        private void calls_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                m_main.maincontainer.Navigate(new BeldaZo.Views.Report.TopNumber());
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "calls_ClickInAdminUsage");
            }
        }

        private void sms_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                m_main.maincontainer.Navigate(new BeldaZo.Views.Report.TopSMSUsage());
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "sms_ClickInAdminUsage");
            }
        }

        private void Apps_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                m_main.maincontainer.Navigate(new BeldaZo.Views.Report.TopAppUsage());
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Apps_ClickInAdminUsage");
            }
        }

        private void Sites_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                m_main.maincontainer.Navigate(new BeldaZo.Views.Report.TopSiteUsage());
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Sites_ClickInAdminUsage");
            }
        }
    }
}
