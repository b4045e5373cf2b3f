/*
 * Page code-behind that loads its XAML and keeps the PornViewModel from its DataContext; the as
 * cast gives null for any other type.
 */
using BeldaZo.ViewModel.Admin;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for PornSettings.xaml
    /// </summary>
    public partial class PornSettings : Page
    {
        PornViewModel viewmodel;
        public PornSettings()
        {
            InitializeComponent();
            viewmodel = this.DataContext as PornViewModel;
        }
    }
}
