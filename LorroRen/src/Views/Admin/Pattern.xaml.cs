/*
 * Page code-behind that only loads its XAML and keeps the PatternViewModel created there as
 * DataContext, or null if the DataContext is of another type.
 */
using BeldaZo.ViewModel.Admin;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for Pattern.xaml
    /// </summary>
    public partial class Pattern : Page
    {
        PatternViewModel viewmodel;
        public Pattern()
        {
            InitializeComponent();
            viewmodel = this.DataContext as PatternViewModel;
        }
    }
}
