/*
 * Code-behind for a WPF page built by GeneralDeviceSummary, which passes itself in; the page loads
 * its markup, takes its view model from DataContext and stores that parent.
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
    /// Interaction logic for DeviceSMSReport.xaml
    /// </summary>
    public partial class DeviceSMSReport : Page
    {
        GeneralDeviceSummary objGeneralDeviceSummary;
        DeviceSMSReportViewModel viewmodel=null;
        public DeviceSMSReport(GeneralDeviceSummary summary)
        {
          
                InitializeComponent();

           
                // After InitializeComponent so DataContext from markup is set; null results if
                // DataContext is missing or not this type.
                viewmodel = this.DataContext as DeviceSMSReportViewModel;
            

            
             // Holds the GeneralDeviceSummary page whose SMS tab created this report.
             objGeneralDeviceSummary = summary;


        }

     
      
      
    }
}
