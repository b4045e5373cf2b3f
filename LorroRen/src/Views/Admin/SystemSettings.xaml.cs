/*
 * WPF page code-behind that, once its markup is loaded, keeps a typed reference to the page's view
 * model.
 */
using BeldaZo.ViewModel.Admin;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for SystemSettings.xaml
    /// </summary>
    public partial class SystemSettings : Page
    {
        SystemSettingsViewModel viewmodel;
        public SystemSettings()
        {
            InitializeComponent();
            // Runs after InitializeComponent so the loaded markup can set DataContext; the as-cast
            // leaves the field null otherwise.
            this.viewmodel = this.DataContext as SystemSettingsViewModel;
        }

        private void CheckBox_Checked(object sender, System.Windows.RoutedEventArgs e)
        {

        }
    }
}
