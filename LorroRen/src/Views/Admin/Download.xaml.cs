/*
 * Offers download links. Each click handler passes a fixed web address to Process.Start, which
 * hands it to the system's default handler for addresses, normally the web browser. The
 * application does not download anything itself. Only Home_Click logs a failure; the other
 * handlers ignore exceptions.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using BeldaZo.Common;
using LorroRen.Common;
using LorroRen;
using System.Diagnostics;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Interaction logic for Download.xaml
    /// </summary>
    public partial class Download : Page
    {
        #region PageLoad

        /// <summary>
        /// Constructor
        /// </summary>
        public Download(MainWindow main)
        {
            InitializeComponent();
            // Records "Download" in CommonSettings.BackObject. The MainWindow argument is not
            // used.
            CommonSettings.BackObject = "Download";

        }

        #endregion

        #region Events

        /// <summary>
        /// Click Event for home software
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Home_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Process.Start with an address relies on shell execution. A failure, such as
                // having no handler registered for the address, is logged under
                // "Home_ClickInDownload".
                Process.Start("https://files.vendor.example/HomeSetup.zip");
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Home_ClickInDownload");
            }
        }

        /// <summary>
        /// Click Event for networksoftware
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Network_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Failures here are caught and dropped without logging, so a click that opens
                // nothing leaves no record.
                Process.Start("https://files.vendor.example/EnterpriseSetup.zip");
            }
            catch (Exception)
            {
            }
            
        }

        /// <summary>
        /// Click Event for Business
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Business_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Same as Network_Click: the address opens in the default handler, and any
                // exception is ignored.
                Process.Start("http://www.vendor.example/download/");
            }
            catch (Exception)
            {
            }
            
        }
        private void btnDownload_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Process.Start("http://download.vendor.example");
            }
            catch (Exception)
            {
            }

        }

        #endregion

    }
}
