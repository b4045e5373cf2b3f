using BeldaZo.ViewModel.Report;
using System.Windows.Controls;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Per-day report of all the user's devices, opened from ReportHome and MainWindow's report menu.
    /// </summary>
    public partial class AdminCallReport : Page
    {
        AdminCallReportViewModel viewmodel;
        public AdminCallReport(MainWindow main)
        {
            InitializeComponent();
            viewmodel = this.DataContext as AdminCallReportViewModel;
            BeldaZo.Common.CommonSettings.BackObject = "AdminCall";
        }
    }
}
