/*
 * Code-behind for the Blocking page. It takes the BlockingViewModel that the XAML assigns as
 * DataContext and leaves the rest of the behaviour to bindings.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using BeldaZo.ViewModel.Admin;
using BeldaZo.Model;
using BeldaZo.Common;
using LorroRen.Common;
using LorroRen;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Interaction logic for Blocking.xaml
    /// </summary>
    public partial class Blocking : Page
    {
        BlockingViewModel viewmodel;
        public Blocking()
        {
            try
            {
                InitializeComponent();
                // The 'as' cast gives null instead of throwing when the DataContext is not a
                // BlockingViewModel, so viewmodel can be null after construction.
                viewmodel = this.DataContext as BlockingViewModel;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Blocking");
            }
        }

        private void cbEnableAllKeyword_Checked(object sender, RoutedEventArgs e)
        {

        }


    }
}
