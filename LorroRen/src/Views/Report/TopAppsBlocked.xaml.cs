/*
 * Loads the page's XAML and stores the key "TopAppBlocked" in the shared
 * CommonSettings.BackObject, overwriting whatever another report page set.
 */
using System.Windows.Controls;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for TopAppsBlocked.xaml
    /// </summary>
    public partial class TopAppsBlocked: Page
    {
        public TopAppsBlocked()
        {
            InitializeComponent();
            Common.CommonSettings.BackObject = "TopAppBlocked";
        }
    }
}
