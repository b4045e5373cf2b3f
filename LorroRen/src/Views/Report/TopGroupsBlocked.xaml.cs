/*
 * Loads the XAML, casts the DataContext to TopGroupsBlockedViewModel and sets
 * CommonSettings.BackObject to "TopGroupsBlocked".
 */
using System.Windows.Controls;
using BeldaZo.ViewModel.Report;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for TopGroupsBlocked.xaml
    /// </summary>
    public partial class TopGroupsBlocked: Page
    {
        private TopGroupsBlockedViewModel viewmodel;

        public TopGroupsBlocked()
        {
            InitializeComponent();
            this.viewmodel = this.DataContext as TopGroupsBlockedViewModel;
            // A shared static value: each report page writes its own key, so the last page
            // constructed wins.
            Common.CommonSettings.BackObject = "TopGroupsBlocked";
        }
    }
}
