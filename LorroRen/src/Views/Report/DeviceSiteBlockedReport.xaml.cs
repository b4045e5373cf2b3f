/*
 * Code-behind for a parameterless WPF page that loads its markup and casts DataContext to
 * DeviceSiteBlockedViewModel; its BlockingDeviceSummary field is not set here.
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
    /// Interaction logic for DeviceSiteBlockedReport.xaml
    /// </summary>
    public partial class DeviceSiteBlockedReport : Page
    {

        BlockingDeviceSummary objBlockingDeviceSummary;
        DeviceSiteBlockedViewModel viewmodel = null;
        
        public DeviceSiteBlockedReport()
        {
          
                InitializeComponent();
              
                // Follows InitializeComponent so DataContext from markup is present; as leaves
                // viewmodel null on a mismatch.
                viewmodel = this.DataContext as DeviceSiteBlockedViewModel;
               
            
        }
       
    }
}
