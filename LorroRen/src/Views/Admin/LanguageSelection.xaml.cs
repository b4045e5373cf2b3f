/*
 * Code-behind for the language selection window, in a class named Window1, whose constructor only
 * loads the XAML layout.
 */
using BeldaZo.Common;
using System.Net.Http;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for LanguageSelection.xaml
    /// </summary>
    public partial class Window1 : Window
    {
        public Window1()
        {
            InitializeComponent();

        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
        }
    }
}
