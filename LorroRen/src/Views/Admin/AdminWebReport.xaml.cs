using BeldaZo.ViewModel.Report;
using System.Windows.Controls;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Per-day report of all the user's devices, opened from ReportHome, SimpleReport and
    /// MainWindow's menus.
    /// </summary>
    public partial class AdminWebReport : Page
    {
        AdminWebReportViewModel viewmodel;
        public AdminWebReport(MainWindow main)
        {
            InitializeComponent();
            viewmodel = this.DataContext as AdminWebReportViewModel;
            BeldaZo.Common.CommonSettings.BackObject = "AdminWeb";
        }
    }
}
