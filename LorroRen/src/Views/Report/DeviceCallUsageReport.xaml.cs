/*
 * Code-behind for a WPF page that loads its markup, keeps the UsageDeviceSummary page passed to
 * its constructor, and takes its view model from DataContext.
 */
using System.Windows;
using System.Windows.Controls;
using BeldaZo.ViewModel.Report;
using System.Web.Script.Serialization;
using System.Windows.Controls.DataVisualization.Charting;
using LorroRen.Common;
using BeldaZo.Common;


namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for DeviceCallUsageReport.xaml
    /// </summary>
    public partial class DeviceCallUsageReport : Page
    {
        UsageDeviceSummary objUsageDeviceSummary;
        DeviceCallUsageViewModel viewmodel = null;
        public DeviceCallUsageReport(UsageDeviceSummary summary)
        {
           
                InitializeComponent();
            objUsageDeviceSummary = summary;


            // Runs after InitializeComponent so a DataContext set in markup is present; the as
            // cast gives null when DataContext is unset or another type.
            viewmodel = this.DataContext as DeviceCallUsageViewModel;
          


        }
       

    }
}
