/*
 * Loads the XAML, casts the DataContext to TopSitesBlockedViewModel and sets
 * CommonSettings.BackObject to "TopSitesBlocked".
 */
using System.Windows.Controls;
using BeldaZo.ViewModel.Report;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for TopSitesBlocked.xaml
    /// </summary>
    public partial class TopSitesBlocked: Page
    {
        private TopSitesBlockedViewModel viewmodel;

        public TopSitesBlocked()
        {
            InitializeComponent();
            // Gives null, not an exception, when the DataContext is absent or another type.
            this.viewmodel = this.DataContext as TopSitesBlockedViewModel;
            Common.CommonSettings.BackObject = "TopSitesBlocked";
        }
    }
}
