/*
 * Loads the XAML, casts the DataContext to TopSMSUsageViewModel and sets CommonSettings.BackObject
 * to "TopSMSUsage".
 */
using System.Windows.Controls;
using BeldaZo.ViewModel.Report;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for TopSMSUsage.xaml
    /// </summary>
    public partial class TopSMSUsage: Page
    {
        private TopSMSUsageViewModel smsviewmodel;

        public TopSMSUsage()
        {
            InitializeComponent();
            // Read after InitializeComponent so a DataContext set in XAML is present; null
            // otherwise.
            smsviewmodel = this.DataContext as TopSMSUsageViewModel;
            Common.CommonSettings.BackObject = "TopSMSUsage";
        }
    }
}
