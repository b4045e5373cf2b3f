/*
 * Code-behind for a WPF page that loads its markup and picks up a DeviceCategoryBlockedViewModel
 * from DataContext; it takes no constructor arguments.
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
    /// Interaction logic for DeviceCategoryReport.xaml
    /// </summary>
    public partial class DeviceCategoryReport : Page
    {
        DeviceCategoryBlockedViewModel viewmodel = null;
       
        
          public DeviceCategoryReport()
          {
           
              InitializeComponent();
             
              // Placed after InitializeComponent so markup-assigned DataContext exists; as yields
              // null, not an exception, on a missing or mismatched DataContext.
              viewmodel = this.DataContext as DeviceCategoryBlockedViewModel;
              
            
          }
       
    }
}
