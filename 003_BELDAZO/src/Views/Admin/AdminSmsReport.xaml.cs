using System.Windows.Controls;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Report page that MainWindow and ReportHome open. Only its class is here so far; its
    /// content comes with the report screens (issue 8).
    /// </summary>
    public partial class AdminSmsReport : Page
    {
        MainWindow m_main;

        public AdminSmsReport(MainWindow main)
        {
            InitializeComponent();
            m_main = main;
        }
    }
}
