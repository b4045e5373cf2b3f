/*
 * Hosts the schedule area inside the scheduleContainer frame. It shows a ScheduleInfo page first
 * and switches between new ScheduleInfo and AccountInfo pages when the buttons are clicked. Any
 * exception is caught and dropped without logging.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using BeldaZo.Views.Admin;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Interaction logic for Schedule.xaml
    /// </summary>
    public partial class Schedule : Page
    {
        public Schedule()
        {
            try
            {
                // If InitializeComponent or the first navigation throws, the empty catch leaves
                // the page without content and keeps no record of the error.
                InitializeComponent();
                ScheduleInfo schedule = new ScheduleInfo();
                scheduleContainer.Navigate(schedule);
            }
            catch (Exception)
            {
            }
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
        }


        /// <summary>
        /// Creates a fresh ScheduleInfo on each click, the same way the constructor does, so
        /// earlier edits on that page are not kept.
        /// </summary>
        private void scheduleInfo_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                ScheduleInfo schedule = new ScheduleInfo();
                scheduleContainer.Navigate(schedule);
            }
            catch (Exception)
            {
            }
        }

        private void AccountInfo_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                AccountInfo accountInfo = new AccountInfo();
                scheduleContainer.Navigate(accountInfo);
            }
            catch (Exception)
            {
            }
        }


    }
}
