/*
 * Same pattern for the whitelist page: its view model is taken from DataContext after loading.
 */
using BeldaZo.ViewModel.Admin;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for WhiteList.xaml
    /// </summary>
    public partial class WhiteList : Page
    {
        WhiteListViewModel viewmodel;
        public WhiteList()
        {
            InitializeComponent();
            // Null when DataContext is unset or another type.
            this.viewmodel = this.DataContext as WhiteListViewModel;
        }
    }
}
