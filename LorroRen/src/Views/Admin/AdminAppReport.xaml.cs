/*
 * Report page for the admin app view: it loads its XAML, keeps the DataContext as its view model
 * (null if it is another type), and writes "AdminApp" into the shared static
 * CommonSettings.BackObject.
 */
using BeldaZo.ViewModel.Report;
using LorroRen.Common;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.DataVisualization.Charting;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Interaction logic for AdminAppReport.xaml
    /// </summary>
    public partial class AdminAppReport : Page
    {
        AdminAppReportViewModel viewmodel;
        public AdminAppReport(MainWindow main)
        {
            InitializeComponent();
            viewmodel = this.DataContext as AdminAppReportViewModel;
            BeldaZo.Common.CommonSettings.BackObject = "AdminApp";
        }
    }
}
