/*
 * Page whose DataContext is cast to DeviceInfoViewModel, which stores its own name in the shared
 * BackObject field and whose Back button navigates the main window's container to a new Devices
 * page.
 */
using BeldaZo.ViewModel.Admin;
using System;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for DeviceInfo.xaml
    /// </summary>
    public partial class DeviceInfo : Page
    {
        DeviceInfoViewModel viewmodel = null;
        BELDAZO.MainWindow m_main = null;
        public DeviceInfo(BELDAZO.MainWindow main)
        {
            InitializeComponent();
            viewmodel = this.DataContext as DeviceInfoViewModel;
            m_main = main;
            Common.CommonSettings.BackObject = "DeviceInfo";
        }

        //Calling if Back button is clicked
        private void Back_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // A fresh Devices page is built on each click instead of returning through the
                // navigation journal, and it is given the same main window.
                BELDAZO.Views.Admin.Devices devices = new BELDAZO.Views.Admin.Devices(m_main);
                
                m_main.maincontainer.Navigate(devices);
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "DeviceInfo");
            }
        }
    }
}
