/*
 * Hosts the options area inside the optMainContainer frame and opens on a Notification page. Each
 * button creates a new page (Notification, Pattern, Redirect or AccountInfo) and navigates the
 * frame to it, so each visit starts from that page's initial state. Exceptions are logged through
 * ErrorAnalytics with a tag for each handler and are not rethrown.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using BeldaZo.Views.Admin;
using LorroRen.Common;
using LorroRen;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Interaction logic for Options.xaml
    /// </summary>
    public partial class Options : Page
    {
        public Options()
        {
            try
            {
                // InitializeComponent is inside the try, so a failure to load the XAML is logged,
                // and the page is then left without its first Notification page.
                InitializeComponent();
                Notification notify = new Notification();
                optMainContainer.Navigate(notify);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Options");
            }
        }
        /// <summary>
        /// Rebuilds the Notification page that the constructor shows on open, so returning to it
        /// discards that earlier instance's state.
        /// </summary>
        private void Notify_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Notification notify = new Notification();
                optMainContainer.Navigate(notify);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Notify_ClickInOptions");
            }
        }

        private void Pattern_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Pattern pattern = new Pattern();
                optMainContainer.Navigate(pattern);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Pattern_ClickInOptions");
            }
        }

        /// <summary>
        /// A new Redirect page is created on every click. Navigation errors are logged under
        /// "Redirect_ClickInOptions".
        /// </summary>
        private void Redirect_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Redirect redirect = new Redirect();
                optMainContainer.Navigate(redirect);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Redirect_ClickInOptions");
            }

        }

        private void Account_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                AccountInfo accountinfo = new AccountInfo();
                optMainContainer.Navigate(accountinfo);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Account_ClickInOptions");
            }
        }


    }
}
