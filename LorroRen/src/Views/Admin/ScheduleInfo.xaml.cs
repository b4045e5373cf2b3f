/*
 * Schedule page code-behind that takes its ScheduleViewModel from the XAML DataContext and starts
 * every day, hour and minute list on its first entry.
 */
using BeldaZo.ViewModel.Admin;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for ScheduleInfo.xaml
    /// </summary>
    public partial class ScheduleInfo : Page
    {
        ScheduleViewModel viewmodel;
        public ScheduleInfo()
        {
            InitializeComponent();
            viewmodel = this.DataContext as ScheduleViewModel;

            cbDaylist.SelectedIndex = 0;

            cbHourlist.SelectedIndex = 0;
            cbminutelist.SelectedIndex = 0;

            // Start and stop times both begin at the first hour and minute entries.
            cbstophour.SelectedIndex = 0;
            cbstopminute.SelectedIndex = 0;
        }
    }

    internal class SettingsItemComplete
    {
    }
}
