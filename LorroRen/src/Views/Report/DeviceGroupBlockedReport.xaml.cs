/*
 * Code-behind for a parameterless WPF page that loads its markup and then casts its DataContext to
 * DeviceGroupBlockedViewModel.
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
    /// Interaction logic for DeviceGroupBlockedReport.xaml
    /// </summary>
    public partial class DeviceGroupBlockedReport : Page
    {

        DeviceGroupBlockedViewModel viewmodel = null;
        public DeviceGroupBlockedReport()
        {
           
                InitializeComponent();
            

            
                // Must follow InitializeComponent, since DataContext from markup is set there; a
                // wrong or absent DataContext leaves viewmodel null.
                viewmodel = this.DataContext as DeviceGroupBlockedViewModel;
               
            
        }
        
    }
}
