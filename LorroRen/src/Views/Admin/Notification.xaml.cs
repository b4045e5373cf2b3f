/*
 * Page code-behind for notifications that picks up its NotificationViewModel from the DataContext
 * created in XAML.
 */
using BeldaZo.ViewModel.Admin;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for Notification.xaml
    /// </summary>
    public partial class Notification : Page
    {
        NotificationViewModel viewmodel;
        public Notification()
        {
            InitializeComponent();
            // The as cast yields null rather than throwing when the DataContext is of another
            // type.
            viewmodel = this.DataContext as NotificationViewModel;
        }

        private void TextBox_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
        {

        }
    }
}
