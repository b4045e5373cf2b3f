using BeldaZo.ViewModel.Report;
using System.Windows.Controls;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Per-day report of all the user's devices, opened from ReportHome and MainWindow's report menu.
    /// </summary>
    public partial class AdminSmsReport : Page
    {
        AdminSMSReportViewModel viewmodel;
        public AdminSmsReport(MainWindow main)
        {
            InitializeComponent();
            viewmodel = this.DataContext as AdminSMSReportViewModel;
            BeldaZo.Common.CommonSettings.BackObject = "AdminSMS";
        }
    }
}
