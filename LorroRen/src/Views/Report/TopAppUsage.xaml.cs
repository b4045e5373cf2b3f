/*
 * Loads the page's XAML, takes a typed reference to its view model and records the key
 * "TopAppUsage" in CommonSettings.BackObject.
 */
using System.Windows.Controls;
using BeldaZo.ViewModel.Report;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for TopAppUsage.xaml
    /// </summary>
    public partial class TopAppUsage: Page
    {
        private TopAppUsageViewModel appviewmodel;

        public TopAppUsage()
        {
            InitializeComponent();
            // Gives null, not an exception, if DataContext is unset or of another type.
            appviewmodel = this.DataContext as TopAppUsageViewModel;
              Common.CommonSettings.BackObject = "TopAppUsage";
        }
    }
}
