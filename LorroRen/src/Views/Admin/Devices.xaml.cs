/*
 * Code-behind for the device list page. The constructor takes the DeviceViewModel from the XAML
 * DataContext and hands it the main window. It then fills the device filter combo box and records
 * "Device" in CommonSettings.BackObject. Every step runs inside one try block, so a failure at any
 * step skips all the steps after it.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using BeldaZo.Common;
using BeldaZo.ViewModel.Admin;
using LorroRen.Common;
using LorroRen;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Interaction logic for Devices.xaml
    /// </summary>
    public partial class Devices : Page
    {
        DeviceViewModel viewmodel;
        MainWindow m_main;

        public Devices(MainWindow window)
        {
            try
            {
                InitializeComponent();
                m_main = window;
                viewmodel = this.DataContext as DeviceViewModel;
                // If the DataContext is not a DeviceViewModel, the cast gives null and this line
                // throws. The catch logs the error, and the combo items and the BackObject value
                // are never set.
                viewmodel.m_main = m_main;
                cbDevices.SelectedIndex = 0;
                cbSettings.SelectedIndex = 0;
                LoadDefault();
                CommonSettings.BackObject = "Device";
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Devices");
            }

        }

        

        /// <summary>
        /// Load Default Combobox values
        /// </summary>
        private void LoadDefault()
        {
            try
            {
                // Items are added in this order: index 0 is All, 1 Active Only, 2 Inactive Only, 3
                // Windows Only, 4 Android Only. Any code that reads SelectedIndex depends on this
                // order.
                cbDevices.Items.Add(LorroRen.Resources.All);
                cbDevices.Items.Add(LorroRen.Resources.Active_Only);
                cbDevices.Items.Add(LorroRen.Resources.Inactive_Only);
                cbDevices.Items.Add(LorroRen.Resources.Windows_Only);
                cbDevices.Items.Add(LorroRen.Resources.Android_Only);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LoadDefaultInDevices");
            }
        }



        private void listviewDevices_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {

        }

        private void btn_Ok_Click(object sender, RoutedEventArgs e)
        {

        }

        private void Activate_Click(object sender, RoutedEventArgs e)
        {

        }
    }
}
