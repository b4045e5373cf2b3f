/*
 * Code-behind for a WPF page that takes its view model from the XAML DataContext, hands it the
 * main window, selects the first device entry and records "AdminDevice" as the back target in the
 * shared settings.
 */
using BeldaZo.Common;
using BeldaZo.ViewModel.Report;
using LorroRen.Common;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.DataVisualization.Charting;
using System.Windows.Media.Animation;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for AdminDeviceReport.xaml
    /// </summary>
    public partial class AdminDeviceReport : Page
    {
        AdminDeviceReportViewModel viewmodel;
        BELDAZO.MainWindow m_main;
        public AdminDeviceReport(BELDAZO.MainWindow main)
        {
            InitializeComponent();
            // The DataContext must already be an AdminDeviceReportViewModel after
            // InitializeComponent. Otherwise the cast gives null and the next assignment throws.
            viewmodel = this.DataContext as AdminDeviceReportViewModel;
            m_main = main;
            viewmodel.m_main = m_main;
            cbDevices.SelectedIndex = 0;
            CommonSettings.BackObject = "AdminDevice";
        }

        private void chart2_Loaded(object sender, RoutedEventArgs e)
        {
        }

        private void listviewApps_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
        }
    }
}
