/*
 * Code-behind for a WPF page that builds its XAML content and keeps the DataContext, cast to
 * DeviceAppReportViewModel, as its view model.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.DataVisualization.Charting;
using System.Windows.Media.Animation;
using BeldaZo.ViewModel.Report;

namespace BeldaZo.Views.Report
{
    public partial class DeviceAppReport : Page
    {
        GeneralDeviceSummary objGeneralDeviceSummary;
        DeviceAppReportViewModel viewmodel;
        public DeviceAppReport()
        {
            InitializeComponent();
            viewmodel = this.DataContext as DeviceAppReportViewModel;
        }
    }
}
