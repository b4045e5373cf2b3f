/*
 * Loads the page's XAML, keeps a typed reference to its view model and writes "TopCategoryBlocked"
 * into CommonSettings.BackObject.
 */
using System.Windows.Controls;
using BeldaZo.ViewModel.Report;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for TopCategoryBlocked.xaml
    /// </summary>
    public partial class TopCategoryBlocked: Page
    {
        private TopCategoryBlockedViewModel viewmodel;

        public TopCategoryBlocked()
        {
            InitializeComponent();
            // Read after InitializeComponent, which applies any DataContext set in XAML; null if
            // the type differs.
            this.viewmodel = this.DataContext as TopCategoryBlockedViewModel;
            Common.CommonSettings.BackObject = "TopCategoryBlocked";
        }
    }
}
