/*
 * Hosts the blocking admin area, showing each child page inside the blockContainer frame. The
 * constructor loads a Blocking page first, so the frame has content as soon as the page opens.
 * Each click handler builds a new page instance and navigates the frame to it, so every visit
 * starts from that page's initial state. An exception from constructing or navigating is passed to
 * ErrorAnalytics.ErrorLogAnalytics with a string tag and goes no further.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using BeldaZo.ViewModel.Admin;
using BeldaZo.Views.Admin;
using LorroRen.Common;


namespace BELDAZO.Views.Admin
{
    /// <summary>
    /// Interaction logic for Block.xaml
    /// </summary>
    public partial class Block : Page
    {
        /// <summary>
        /// InitializeComponent must run before blockContainer is used, because that frame is
        /// created by the XAML. This constructor has no try/catch, so a failure here propagates to
        /// whoever creates Block.
        /// </summary>
        public Block()
        {
            InitializeComponent();
            Blocking blocking = new Blocking();
            blockContainer.Navigate(blocking);
        }

        /// <summary>
        /// A new WhiteList is created on every click instead of reusing an earlier one, so input
        /// left on a previous WhiteList instance is not carried over.
        /// </summary>
        private void whitelist_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                WhiteList whiteList = new WhiteList();
                blockContainer.Navigate(whiteList);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "whitelist_ClickInBlock");
            }
        }


        /// <summary>
        /// Returns the frame to a new Blocking page, as the constructor does on open.
        /// </summary>
        private void blocking_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Blocking blocking = new Blocking();
                blockContainer.Navigate(blocking);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "whitelist_ClickInBlock");
            }
        }



        /// <summary>
        /// Same pattern as the other handlers: a new ApplicationSettings page replaces whatever the
        /// frame is currently showing.
        /// </summary>
        private void Application_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                ApplicationSettings appsettings = new ApplicationSettings();
                blockContainer.Navigate(appsettings);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Application_ClickInBlock");
            }
        }

        private void Porn_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PornSettings pornxsettings = new PornSettings();
                blockContainer.Navigate(pornxsettings);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Porn_ClickInBlock");
            }
        }

        private void PhoneCalls_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PhoneCallSettings phonesettings = new PhoneCallSettings();
                blockContainer.Navigate(phonesettings);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "PhoneCalls_ClickInBlock");
            }
        }

        /// <summary>
        /// AccountInfo is also opened from Options and Schedule. Each host creates its own instance
        /// inside its own frame.
        /// </summary>
        private void AccountInfo_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                AccountInfo accountInfo = new AccountInfo();
                blockContainer.Navigate(accountInfo);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "AccountInfo_ClickInBlock");
            }
        }

        private void SystemSettings_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                SystemSettings systemSettings = new SystemSettings();
                blockContainer.Navigate(systemSettings);
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "SystemSettings_ClickInBlock");
            }
        }

    }
}
