/*
 * Settings landing page. The constructor links its SettingsViewModel to the MainWindow and selects
 * the first cbSettings entry, and the edit handler opens SettingsMain in the main frame;
 * UserSettings is a plain holder of three strings.
 */
using System;
using System.Resources;
using System.Windows;
using System.Windows.Controls;
using BeldaZo;
using BeldaZo.ViewModel.Admin;

namespace BELDAZO.Views.Admin
{
    public partial class Settings : Page
    {
        private MainWindow m_main;
        SettingsViewModel viewmodel;
        public Settings(MainWindow main)
        {
            try
            {
                InitializeComponent();

                // If the XAML DataContext is not a SettingsViewModel, as gives null and the next
                // line throws. The catch below then logs it, leaving m_main and the selection
                // unset.
                viewmodel = this.DataContext as SettingsViewModel;
                viewmodel.m_main = main;
                m_main = main;
                cbSettings.SelectedIndex = 0;
                BeldaZo.Common.CommonSettings.BackObject = "SettingsHome";
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Settings");
            }
        }


        #region Controls Evvent

        /// <summary>
        /// Go to SettingsMain Page
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Edit_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // SettingsMain's constructor has no catch of its own, so its exceptions are caught
                // and logged here.
                SettingsMain settings = new SettingsMain();
                m_main.maincontainer.Navigate(settings);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Edit_ClickInSettings");
            }
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {

        }
        #endregion
    }

    public class UserSettings
    {
        public string Name { set; get; }
        public string Description { set; get; }
        public string Mail { set; get; }
    }
}
