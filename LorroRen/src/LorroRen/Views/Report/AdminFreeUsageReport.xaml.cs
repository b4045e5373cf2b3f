/*
 * Code-behind for a report page that shows free-usage counts from its own view model, opens the
 * subscription site in the browser, and returns to a home page chosen by a shared flag. The main
 * window passed to the constructor is kept so that the return button can navigate its frame.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using BeldaZo.Common;

using BELDAZO.Views.Admin;
using BeldaZo.ViewModel.Admin;
using BeldaZo.Common;
using BeldaZo.ViewModel.Report;
using LorroRen.Common;

namespace LorroRen.Views.Report
{
    /// <summary>
    /// Interaction logic for AdminFreeUsageReport.xaml
    /// </summary>
    public partial class AdminFreeUsageReport : Page
    {
        BELDAZO.MainWindow m_main;
        AdminFreeHistoryViewModel objAdminFreeHistoryViewModel = new AdminFreeHistoryViewModel();
        public AdminFreeUsageReport(BELDAZO.MainWindow main)
        {
            this.InitializeComponent();
            m_main = main;
            // The counters fetched by the instance created at the field are what the page shows.
            this.DataContext = objAdminFreeHistoryViewModel;
        }

        private void Subscribe_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Process.Start on a web address goes through the shell, which opens the default
                // browser; any failure is logged rather than thrown.
                System.Diagnostics.Process.Start("http://www.subscription-portal.example/subscribe/");
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Subscribe_ClickInAdminFreeUsageReport");
            }
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // A true flag returns to ReportHome and false returns to Home; each press builds a
                // fresh page on the same main window.
                if (CommonSettings.bHistoryreport)
                {
                    BELDAZO.ReportHome map = new BELDAZO.ReportHome(m_main);
                    m_main.maincontainer.Navigate(map);
                }
                else
                {
                    BELDAZO.Home map = new BELDAZO.Home(m_main);
                    m_main.maincontainer.Navigate(map);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "btnCancel_ClickInAdminFreeUsageReport");
            }
        }
    }
}
