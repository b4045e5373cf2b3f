/*
 * Loads the XAML, sets the chart's font size and writes "TopSiteUsage" into
 * CommonSettings.BackObject.
 */
using System.Windows.Controls;
using BeldaZo.ViewModel.Report;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for TopSiteUsage.xaml
    /// </summary>
    public partial class TopSiteUsage: Page
    {
        private TopSiteUsageViewModel siteviewmodel;

        public TopSiteUsage()
        {
            InitializeComponent();
            // Must follow InitializeComponent, which creates the named mcChart element; earlier
            // access would find it null.
            this.mcChart.FontSize = 10.0;
            Common.CommonSettings.BackObject = "TopSiteUsage";
        }
    }
}
