/*
 * Code-behind for a page in the main window's frame that edits a device: it links the
 * EditViewModel created in XAML to the main window, offers a photo picker and returns to the
 * device list on cancel. It must be built with the owning MainWindow, because both the view model
 * and Cancel_Click navigate through that window.
 */
using BeldaZo;
using BeldaZo.ViewModel.Admin;
using BELDAZO;
using BELDAZO.Views.Admin;
using LorroRen.Common;
using System;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for EditDevice.xaml
    /// </summary>
    public partial class EditDevice : Page
    {
        EditViewModel viewmodel;
        MainWindow m_main;
        public EditDevice(MainWindow window)
        {
            try
            {
                InitializeComponent();
                // The view model comes from the DataContext set in XAML; if it is not an
                // EditViewModel this is null, and the assignment below throws, which the catch
                // logs.
                viewmodel = this.DataContext as EditViewModel;
                cbSettings.SelectedIndex = 0;
                m_main = window;
                viewmodel.m_main = m_main;
                // Stores this page's name in the shared BackObject setting.
                BeldaZo.Common.CommonSettings.BackObject = "EditDevice";
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "EditDevice");
            }
        }
        #region Private Events
        private void ComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
        }
        private void Button_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Microsoft.Win32.OpenFileDialog dlg = new Microsoft.Win32.OpenFileDialog()
                {
                    Title = "Select photo",
                    Filter = "All supported graphics|*.jpg;*.jpeg;*.png|" + "JPEG (*.jpg;*.jpeg)|*.jpg;*.jpeg|" + "Portable Network Graphic (*.png)|*.png"
                };
                dlg.ShowDialog();
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Button_ClickInEditDevice");
            }
        }
        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Devices objDevice = new Devices(m_main);
                // Cancel builds a fresh Devices page and navigates the main window's frame to it.
                m_main.maincontainer.Navigate(objDevice);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Cancel_ClickInEditDevice");
            }
        }
        #endregion
    }
}
