/*
 * Subscription page whose one working action opens an external subscribe address through
 * Process.Start; the MainWindow argument is not kept.
 */
using BeldaZo.ViewModel.Admin;
using System;
using System.Windows;
using System.Windows.Controls;

namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Interaction logic for Subscribe.xaml
    /// </summary>
    public partial class Subscribe : Page
    {
        public Subscribe(MainWindow mai)
        {
            InitializeComponent();
            BeldaZo.Common.CommonSettings.BackObject = "Subscribe";
        }
        #region Control Event
        private void Button_Click(object sender, RoutedEventArgs e)
        {

        }
        #endregion

        private void Subscribe_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                string target = "http://subscribe.example/";
                // Given a URL, Process.Start hands it to the shell's default handler, usually a
                // browser. A failure is logged and the page stays open.
                System.Diagnostics.Process.Start(target);
            }
            catch(Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Subscribe_ClickInSubscribe_Click");
            }
        }
    }


}
