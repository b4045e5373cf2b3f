/*
 * Page code-behind that loads its XAML and keeps the RedirectViewModel from its DataContext; the
 * as cast gives null for any other type.
 */
using BeldaZo.ViewModel.Admin;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for Redirect.xaml
    /// </summary>
    public partial class Redirect : Page
    {
        RedirectViewModel viewmodel;
        public Redirect()
        {
            InitializeComponent();
            viewmodel = this.DataContext as RedirectViewModel;
        }
    }
}
