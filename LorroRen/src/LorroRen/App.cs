/*
 * Runs the language selection step at startup, with the shutdown mode set to explicit meanwhile
 * and then restored.
 */
using System.Windows;

namespace LorroRen
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        private void Application_Startup(object sender, StartupEventArgs e)
        {
            ShutdownMode senderShutdownMode = this.ShutdownMode;
            // This keeps the application running if a window opened during language selection is
            // closed.
            this.ShutdownMode = System.Windows.ShutdownMode.OnExplicitShutdown;

            MultiLang.SelectLanguage selectLanguage = new MultiLang.SelectLanguage();
            selectLanguage.LoadSettingsAndShow();

            this.ShutdownMode = senderShutdownMode;
        }
    }
}
