/*
 * Code-behind for a settings page that, on construction, picks up the view model already set as
 * its data context and records its own name in shared settings.
 */
using System.Windows;
using System.Windows.Controls;

using GalaSoft.MvvmLight;
using BeldaZo.ViewModel.Admin;
using static BeldaZo.ViewModel.Admin.SimpleSettingsWindowViewModel;
using System.Windows.Markup;

using BeldaZo.Common;
using BeldaZo.ViewModel;
using BeldaZo.ViewModel.User;


using System.Net.Http;

namespace LorroRen.Views.Admin
{
    /// <summary>
    /// Interaction logic for SimpleSettingsWindow.xaml
    /// </summary>
    public partial class SimpleSettingsWindow : Page
    {
        private SimpleSettingsWindowViewModel viewmodel;
        public SimpleSettingsWindow()
        {
            this.InitializeComponent();
            // The as-cast yields null rather than throwing when the DataContext is unset or of
            // another type.
            viewmodel = this.DataContext as SimpleSettingsWindowViewModel;
            CommonSettings.BackObject = "SimpleSettingsWindow";
        }
    }
}
