/*
 * Code-behind for a parameterless WPF page that loads its markup and reads a
 * DeviceSiteUsageViewModel from DataContext; the UsageDeviceSummary field is not assigned here.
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
    /// Interaction logic for DeviceSiteUsageReport.xaml
    /// </summary>
    public partial class DeviceSiteUsageReport : Page
    {

        UsageDeviceSummary objUsageDeviceSummary;
        DeviceSiteUsageViewModel viewmodel = null;
        public DeviceSiteUsageReport()
        {
           
                InitializeComponent();
            
       


            
                // After InitializeComponent, so markup-assigned DataContext exists; the as cast
                // yields null otherwise.
                viewmodel = this.DataContext as DeviceSiteUsageViewModel;
          


        }
       

    }
}
