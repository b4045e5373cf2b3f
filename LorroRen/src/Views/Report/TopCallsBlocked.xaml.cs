/*
 * Loads the page's XAML, then sets the shared CommonSettings.BackObject to "TopCallsBlocked",
 * replacing any key an earlier page wrote there.
 */
using System.Windows.Controls;
using BeldaZo.ViewModel.Report;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for TopCallsBlocked.xaml
    /// </summary>
    public partial class TopCallsBlocked: Page
    {
        public TopCallsBlocked()
        {
            InitializeComponent();
            Common.CommonSettings.BackObject = "TopCallsBlocked";
        }
    }
}
