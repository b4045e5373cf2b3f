/*
 * Page code-behind for phone call settings that loads its XAML and takes the
 * PhoneCallSettingsViewModel from its DataContext, getting null if the type differs.
 */
using BeldaZo.ViewModel.Admin;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for PhoneCallSettings.xaml
    /// </summary>
    public partial class PhoneCallSettings : Page
    {
        PhoneCallSettingsViewModel viewmodel;
        public PhoneCallSettings()
        {
            InitializeComponent();
            viewmodel = this.DataContext as PhoneCallSettingsViewModel;
        }
    }
}
