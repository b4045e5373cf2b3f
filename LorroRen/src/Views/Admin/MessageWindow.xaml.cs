/*
 * Modal message box that shows one string in its Message text element and closes on its button;
 * the subscription form opens it with ShowDialog.
 */
using LorroRen.Common;
using System;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.Admin
{
    /// <summary>
    /// Interaction logic for MessageWindow.xaml
    /// </summary>
    public partial class MessageWindow
    {
        public string m_strMessage;

        public MessageWindow(string msg)
        {
            InitializeComponent();
            LodControls(msg);
        }

        /// <summary>
        /// Keeps the text in m_strMessage and shows it; calling it again replaces the message of an
        /// open window.
        /// </summary>
        public void LodControls(string msg)
        {
            try
            {
                m_strMessage = msg;
                Message.Text = m_strMessage;
            }
            catch (Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "LodControlsInMessageWindow");
            }
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                Close();
            }
            catch (System.Exception ex)
            {
                ErrorAnalytics.ErrorLogAnalytics(ex, "Button_ClickInMessageWindow");
            }

        }
    }
}
