/*
 * Window that saves the name typed into txtFriendlyName as the shared device name when OK is
 * clicked, then closes itself; errors are logged instead of propagated.
 */
using BeldaZo.Common;
using System;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for DeviceName.xaml
    /// </summary>
    public partial class DeviceName : Window
    {
        public DeviceName()
        {
            InitializeComponent();
        }

        private void TextBox_TextChanged(object sender, TextChangedEventArgs e)
        {

        }

        private void Ok_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The text is stored exactly as typed, with no trimming or check for empty input.
                CommonSettings.Devicename = txtFriendlyName.Text;
                this.Close();
            }
            catch(Exception ex)
            {
                // If the assignment throws, Close is skipped, so the window stays open after the
                // error is logged.
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Ok_ClickInDeviceName");
            }
        }


    }
}
