/*
 * Code-behind for a parameterless WPF page that loads its markup and casts DataContext to
 * DeviceWebReportViewModel; the GeneralDeviceSummary field is not set here.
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
    /// Interaction logic for DeviceWebReport.xaml
    /// </summary>
    public partial class DeviceWebReport : Page
    {
        GeneralDeviceSummary objGeneralDeviceSummary;
        DeviceWebReportViewModel viewmodel = null;

        public DeviceWebReport()
        {
       
                InitializeComponent();
           
            
                // After InitializeComponent so markup DataContext is present; as yields null for a
                // missing or different type.
                viewmodel = this.DataContext as DeviceWebReportViewModel;


        }
        
    
    }
}
