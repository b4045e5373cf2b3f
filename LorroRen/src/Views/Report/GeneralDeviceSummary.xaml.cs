/*
 * Tabbed sub-page of DeviceSummary that switches its own SummaryContainer frame between call-log,
 * SMS, app and web report pages. The constructor shows the call log first. Each click handler
 * creates a fresh report page, navigates the frame to it, then marks the matching tab by setting
 * its Foreground to white and the other three to black. The call-log and SMS pages are given this
 * page as their parent; the app and web pages take no arguments.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

using BeldaZo.ViewModel.Report;
using System.Web.Script.Serialization;
using LorroRen.Common;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for GeneralDeviceSummary.xaml
    /// </summary>
    public partial class GeneralDeviceSummary : Page
    {
        DeviceSummary objSummary;
        GeneralDeviceSummaryViewModel viewmodel = null;
        
        public GeneralDeviceSummary(DeviceSummary summary)
        {
          
                InitializeComponent();
            


        
                // After InitializeComponent so DataContext from markup exists; the as cast gives
                // null on a mismatch.
                viewmodel = this.DataContext as GeneralDeviceSummaryViewModel;
    
            
            // Keeps the DeviceSummary host that created this page.
            objSummary = summary;
            // Loads the call log as the first view; tab colours are left as the markup sets them.
            DeviceCallLog DCallLog = new DeviceCallLog(this);
                SummaryContainer.Navigate(DCallLog);

        }
        private void CallSummary_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Navigation comes before recolouring, so if building the page throws, the tab
                // highlight stays unchanged.
                DeviceCallLog DCallLog = new DeviceCallLog(this);
                SummaryContainer.Navigate(DCallLog);
                // Exactly one of the four tabs is white after any handler finishes; the other
                // three are black.
                CallSummary.Foreground = Brushes.White;
                SMSSummary.Foreground = Brushes.Black;
                AppSummary.Foreground = Brushes.Black;
                WebSummary.Foreground = Brushes.Black;
            }
            catch (Exception ex)
            {

            }
        }

        private void SMSSummary_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Passes this page in; DeviceSMSReport stores it as its GeneralDeviceSummary.
                DeviceSMSReport ObjSMSReport = new DeviceSMSReport(this);
                SummaryContainer.Navigate(ObjSMSReport);
                SMSSummary.Foreground = Brushes.White;
                CallSummary.Foreground = Brushes.Black;
                AppSummary.Foreground = Brushes.Black;
                WebSummary.Foreground = Brushes.Black;
            }
            catch (Exception ex)
            {
               
            }
        }

        private void AppSummary_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Built without a parent, unlike the call-log and SMS pages.
                DeviceAppReport DAppReport = new DeviceAppReport();
                SummaryContainer.Navigate(DAppReport);
                AppSummary.Foreground = Brushes.White;
                SMSSummary.Foreground = Brushes.Black;
                CallSummary.Foreground = Brushes.Black;
                WebSummary.Foreground = Brushes.Black;
            }
            catch (Exception ex)
            {

            }
        }

        private void WebSummary_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Same pattern as the other tabs: navigate first, then make Web white and the rest
                // black.
                DeviceWebReport DWebReport = new DeviceWebReport();
                SummaryContainer.Navigate(DWebReport);
                WebSummary.Foreground = Brushes.White;
                AppSummary.Foreground = Brushes.Black;
                SMSSummary.Foreground = Brushes.Black;
                CallSummary.Foreground = Brushes.Black;
            }
            catch (Exception ex)
            {

            }
        }

    }
}
