/*
 * Code-behind for a WPF page that loads its markup, stores the UsageDeviceSummary page handed to
 * it, and reads its view model from DataContext.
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
    /// Interaction logic for DeviceSMSUsageReport.xaml
    /// </summary>
    public partial class DeviceSMSUsageReport : Page
    {
        UsageDeviceSummary objUsageDeviceSummary;
        DeviceSMSUsageViewModel viewmodel = null;
        public DeviceSMSUsageReport(UsageDeviceSummary Summary)
        {
           
                InitializeComponent();
           
            // Keeps the calling summary page; nothing here checks it for null.
            objUsageDeviceSummary = Summary;
            


            
                // Cast after InitializeComponent so markup-set DataContext exists; as returns null
                // when the type differs or DataContext is unset.
                viewmodel = this.DataContext as DeviceSMSUsageViewModel;
         


        }
       

    }
}
