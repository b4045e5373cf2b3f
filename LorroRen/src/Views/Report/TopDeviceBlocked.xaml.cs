/*
 * Loads the XAML, casts the DataContext to TopDevicesBlockedViewModel and sets
 * CommonSettings.BackObject to "TopDeviceBlocked".
 */
using System.Windows.Controls;
using BeldaZo.ViewModel.Report;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for TopDeviceBlocked.xaml
    /// </summary>
    public partial class TopDeviceBlocked: Page
    {
        private TopDevicesBlockedViewModel viewmodel;

        public TopDeviceBlocked()
        {
            InitializeComponent();
            // The as cast gives null rather than throwing when the DataContext is another type.
            this.viewmodel = this.DataContext as TopDevicesBlockedViewModel;
            Common.CommonSettings.BackObject = "TopDeviceBlocked";
        }
    }
}
