/*
 * WPF report page code-behind that loads its XAML, then keeps its data context and the caller's
 * GeneralDeviceSummary in fields.
 */
using BeldaZo.ViewModel.Report;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for DeviceCallLog.xaml
    /// </summary>
    public partial class DeviceCallLog : Page
    {
        private GeneralDeviceSummary objGeneralDeviceSummary;
        private DeviceCallLogViewModel viewmodel;
        public DeviceCallLog(GeneralDeviceSummary summary)
        {
            InitializeComponent();
            // The as cast leaves viewmodel null if DataContext is unset or another type.
            viewmodel = this.DataContext as DeviceCallLogViewModel;
            this.objGeneralDeviceSummary = summary;
        }
    }
}
