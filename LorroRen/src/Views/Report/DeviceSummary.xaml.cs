/*
 * Host page that shows one of three sub-pages (General, Usage, Blocking) inside its
 * SummaryContainer frame, choosing a Windows or non-Windows variant of each by testing
 * CommonSettings.DevicePlatform. The constructor opens the General view at once; the three click
 * handlers each build a new page instance and navigate the frame to it, so earlier sub-pages are
 * not reused. Non-Windows General, Usage and Blocking pages, plus the Windows General page,
 * receive this page as their parent. Handler failures are logged through ErrorAnalytics with a
 * per-handler label.
 */
using System;
using System.Windows;
using System.Windows.Controls;


using BeldaZo.ViewModel.Report;
using System.Web.Script.Serialization;
using LorroRen.Common;
using BeldaZo.Common;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for DeviceSummary.xaml
    /// </summary>
    public partial class DeviceSummary : Page
    {
        DeviceSummaryViewModel viewmodel = null;
        public DeviceSummary()
        {
           
                InitializeComponent();
            

         
                // Cast after InitializeComponent so a DataContext from markup is set; null if it
                // is absent or another type.
                viewmodel = this.DataContext as DeviceSummaryViewModel;
     
            
           
            GeneralDeviceSummaryWindows GeneralWindow;
            // String == is exact and case-sensitive: only "Windows" picks the Windows page; any
            // other value, null included, falls to the else branch.
            if (CommonSettings.DevicePlatform == "Windows")
            {
                GeneralWindow = new GeneralDeviceSummaryWindows(this);
                SummaryContainer.Navigate(GeneralWindow);
            }
            else
            {
                GeneralDeviceSummary General=new GeneralDeviceSummary(this);
                SummaryContainer.Navigate(General);
            }

        }
        private void Button_Click(object sender, RoutedEventArgs e)
        {

        }
        /// <summary>
        /// Repeats the constructor's choice so the General view can be shown again after Usage or
        /// Blocking.
        /// </summary>
        private void General_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (CommonSettings.DevicePlatform == "Windows")
                {
                    GeneralDeviceSummaryWindows General = new GeneralDeviceSummaryWindows(this);
                    SummaryContainer.Navigate(General);
                }
                else
                {
                    GeneralDeviceSummary General = new GeneralDeviceSummary(this);
                    SummaryContainer.Navigate(General);
                }
                }
            catch (Exception ex)
            {
                // The label names the handler and page, so log entries can be traced to the
                // General button.
                ErrorAnalytics.ErrorLogAnalytics(ex, "General_ClickInDeviceSummary");
            }
        }
        private void Usage_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (CommonSettings.DevicePlatform == "Windows")
                {
                    // The Windows Usage page is built without a parent reference, unlike the
                    // non-Windows one below.
                    UsageDeviceSummaryWindows Usage = new UsageDeviceSummaryWindows();
                    SummaryContainer.Navigate(Usage);
                }
                else
                {
                    UsageDeviceSummary Usage = new UsageDeviceSummary(this);
                    SummaryContainer.Navigate(Usage);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Usage_ClickInDeviceSummary");
            }
        }
        private void Blocking_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (CommonSettings.DevicePlatform == "Windows")
                {
                    // As with Usage, the Windows Blocking page gets no reference to this page,
                    // while the non-Windows variant does.
                    BlockingDeviceSummaryWindows Blocking = new BlockingDeviceSummaryWindows();
                    SummaryContainer.Navigate(Blocking);
                }
                else
                {
                    BlockingDeviceSummary Blocking = new BlockingDeviceSummary(this);
                    SummaryContainer.Navigate(Blocking);
                }
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Blocking_ClickInDeviceSummary");
            }
        }

    }
}
