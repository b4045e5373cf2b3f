/*
 * Loads the XAML, casts the DataContext to TopNumberUsageViewModel and writes "TopNumberUsage",
 * not the class name, to CommonSettings.BackObject.
 */
using System.Windows.Controls;
using BeldaZo.ViewModel.Report;

namespace BeldaZo.Views.Report
{
    /// <summary>
    /// Interaction logic for TopNumberUsage.xaml
    /// </summary>
    public partial class TopNumber: Page
    {
        private TopNumberUsageViewModel numberviewmodel;

        public TopNumber()
        {
            InitializeComponent();
            // The as cast yields null when the types differ.
            numberviewmodel = this.DataContext as TopNumberUsageViewModel;
            Common.CommonSettings.BackObject = "TopNumberUsage";
        }
    }
}
