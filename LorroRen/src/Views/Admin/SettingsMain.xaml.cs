/*
 * Settings page with its own inner frame, blockcontainer, that shows one settings section at a
 * time. The constructor reads the product code in CommonSettings.userInfo: "H" shows the home
 * header and the simple settings page, and "E" shows the enterprise header and the Block page.
 * Each click handler builds a new section page and navigates blockcontainer to it, so the main
 * window's frame stays on this page.
 */
using BeldaZo.Views.Admin;
using LorroRen.Views.Admin;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Interaction logic for SettingsMain.xaml
    /// </summary>
    public partial class SettingsMain : Page
    {
        BeldaZo.ViewModel.Admin.SettingsMainViewModel viewmodel;
        public SettingsMain()
        {
            
            InitializeComponent();
            viewmodel = this.DataContext as BeldaZo.ViewModel.Admin.SettingsMainViewModel;
            // Any code other than "H" or "E" keeps both headers as the XAML sets them and leaves
            // blockcontainer empty. A null userInfo throws here, and the constructor has no catch
            // of its own.
            if (BeldaZo.Common.CommonSettings.userInfo.product == "H")
            {
                EntrpriseHead.Visibility = Visibility.Hidden;
                HomeHead.Visibility = Visibility.Visible;
                SimpleSettingsWindow simple = new SimpleSettingsWindow();
                blockcontainer.Navigate(simple);
            }
            else if (BeldaZo.Common.CommonSettings.userInfo.product == "E")
            {

                EntrpriseHead.Visibility = Visibility.Visible;
                HomeHead.Visibility = Visibility.Hidden;
                Block block = new Block();
                blockcontainer.Navigate(block);
            }
            // Runs after either branch or neither, but not when an earlier line throws.
            BeldaZo.Common.CommonSettings.BackObject = "Settings";
        }

        //Block
        private void block_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Block block = new Block();
                blockcontainer.Navigate(block);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "block_ClickInSettingsMain");
            }
        }

        //Schedule
        private void schedule_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Schedule schedule = new Schedule();
                blockcontainer.Navigate(schedule);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "schedule_ClickInSettingsMain");
            }
        }

        //Options
        private void options_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Unlike block and schedule, this handler and the three below discard exceptions
                // without logging, so a failed navigation silently leaves the current section
                // showing.
                Options options = new Options();
                blockcontainer.Navigate(options);
            }
            catch (Exception)
            {

            }
        }

        private void general_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                BeldaZo.Views.Admin.AccountInfo accountinfo = new BeldaZo.Views.Admin.AccountInfo();
                blockcontainer.Navigate(accountinfo);
            }
            catch (Exception)
            {

            }
        }

        private void Button_Click_1(object sender, RoutedEventArgs e)
        {
            try
            {
                // Same target as general_Click, so both buttons open AccountInfo.
                BeldaZo.Views.Admin.AccountInfo accountinfo = new BeldaZo.Views.Admin.AccountInfo();
                blockcontainer.Navigate(accountinfo);
            }
            catch (Exception)
            {

            }
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Same page the constructor loads for product "H", letting the user return to it.
                SimpleSettingsWindow simple = new SimpleSettingsWindow();
                blockcontainer.Navigate(simple);
            }
            catch (Exception)
            {

            }
        }
    }

}
