using System;
using System.Windows;
using System.Windows.Controls;
using BeldaZo.ViewModel.User;
using LorroRen.Common;

namespace BeldaZo.Views.User
{
    /// <summary>
    /// Asks for the account's email; ForgotPasswordViewModel has the password sent to it and
    /// returns to Login.
    /// </summary>
    public partial class ForgotPassword : Page
    {
        LoginMain m_main;

        public ForgotPassword(LoginMain main)
        {
            InitializeComponent();
            m_main = main;
            ((ForgotPasswordViewModel)this.DataContext).m_main = main;
        }

        private void Back_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                m_main.UserFrame.Navigate(new Login(m_main));
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Back_ClickInForgotPassword");
            }
        }
    }
}
