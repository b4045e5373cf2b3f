/*
 * Loads the XAML, casts the DataContext to TopKeyWordBlockedViewModel and writes
 * "TopKeywordBlocked" into CommonSettings.BackObject.
 */
using System.Windows.Controls;
using BeldaZo.ViewModel.Report;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for TopKeywordsBlocked.xaml
    /// </summary>
    public partial class TopKeywordsBlocked: Page
    {
        private TopKeyWordBlockedViewModel viewmodel;

        public TopKeywordsBlocked()
        {
            InitializeComponent();
            // Null rather than an exception if the DataContext is missing or of another type.
            this.viewmodel = this.DataContext as TopKeyWordBlockedViewModel;
            Common.CommonSettings.BackObject = "TopKeywordBlocked";
        }
    }
}
