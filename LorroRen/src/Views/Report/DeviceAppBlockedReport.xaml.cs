/*
 * Code-behind for a WPF page that builds its XAML content and keeps the DataContext, cast to
 * DeviceAppBlockedViewModel, as its view model.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.DataVisualization.Charting;
using BeldaZo.ViewModel.Report;

namespace BeldaZo.Views.Report
{
    public partial class DeviceAppBlockedReport : Page
    {
        BlockingDeviceSummary objBlockingDeviceSummary;
        DeviceAppBlockedViewModel viewmodel;
        public DeviceAppBlockedReport()
        {
            InitializeComponent();
            viewmodel = this.DataContext as DeviceAppBlockedViewModel;
        }
    }
}
