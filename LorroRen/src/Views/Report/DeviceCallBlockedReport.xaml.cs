/*
 * Code-behind for a WPF report page whose constructor only loads the page's XAML markup through
 * InitializeComponent.
 */
using BeldaZo.ViewModel.Report;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for DeviceCallBlockedReport.xaml
    /// </summary>
    public partial class DeviceCallBlockedReport : Page
    {
        private BlockingDeviceSummary objBlockingDeviceSummary;

        public DeviceCallBlockedReport()
        {
            InitializeComponent();
        }
    }
}
