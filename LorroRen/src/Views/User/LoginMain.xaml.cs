/*
 * Prepares the stored auth identity in CommonSettings.AuthInfo, then shows a Login page inside
 * UserFrame and passes this window to it. Closing the window without Window.Close shuts down the
 * whole application.
 */
using BeldaZo.Common;
using System;
using System.Collections.Specialized;
using System.Diagnostics;
using System.Linq;
using System.Web;
using System.Windows;
using System.Windows.Controls;

namespace BeldaZo.Views.User
{
    /// <summary>
    /// LoginMain.xaml 的交互逻辑
    /// </summary>
    public partial class LoginMain : Window
    {
        public LoginMain()
        {
            InitializeComponent();
            // Runs before the Login page is created, so the page sees the prepared auth state.
            InitMachineID();

            UserFrame.NavigationUIVisibility = System.Windows.Navigation.NavigationUIVisibility.Hidden;
            var login = new Login(this);
            UserFrame.Navigate(login);
        }

        void InitMachineID()
        {
            try
            {
                bool Loaded = true;

                // A failed C load, or a loaded value that fails IsValid, leads to CreateAsNew. The
                // U load below runs in either case.
                if (!CommonSettings.AuthInfo.LoadCFromRegistry())
                {
                    Loaded = false;
                }

                if (Loaded && !CommonSettings.AuthInfo.IsValid())
                {
                    Loaded = false;
                }

                if (!Loaded)
                {
                    CommonSettings.AuthInfo.CreateAsNew();
                }
                
                CommonSettings.AuthInfo.LoadUFromRegistry();
            }
            catch (Exception)
            {
            }
        }

        protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
        {
            // 불러오는 위치가 Close 메서드에서 불러온것인지 판단
            var isWindowClosed = new StackTrace().GetFrames().FirstOrDefault(x => x.GetMethod() == typeof(Window).GetMethod("Close"));
            if (isWindowClosed == null)
            {
                // 닫기 버튼 호출(X)일 경우 프로그램 종료
                Application.Current.Shutdown();
            }

            base.OnClosing(e);
        }

        private void UserFrame_Navigated(object sender, System.Windows.Navigation.NavigationEventArgs e)
        {
        }
    }

    /// <summary>
    /// Inside this namespace the name resolves to this subclass instead of the
    /// System.Collections.Specialized type.
    /// </summary>
    class NameValueCollection : System.Collections.Specialized.NameValueCollection
    {

    }
}
