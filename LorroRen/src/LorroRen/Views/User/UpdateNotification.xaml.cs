/*
 * Code-behind for a window that offers an available update. Submit closes the window, asks the
 * application to shut down, starts the update install with the link, size and status passed in,
 * and then saves the version settings on a separate thread. Later sets the stored version to
 * "1.0", saves the settings the same way and closes the window. Saving writes the company, product
 * name and version from AppSettings as JSON into the working directory.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;


namespace LorroRen.Views.User
{
    /// <summary>
    /// Interaction logic for UpdateNotification.xaml
    /// </summary>
    public partial class UpdateNotification : Window
    {
        string m_downloadlink;
        string m_CurrentfileSize;
        string m_NewfileSize;
        string m_Status;
        public UpdateNotification(string downloadlink, string NewfileSize, string Status)
        {
            InitializeComponent();
            m_downloadlink = downloadlink;
            m_NewfileSize = NewfileSize;
            m_Status = Status;
        }
        private void Button_Click(object sender, RoutedEventArgs e)
        {
            
        }

        private void Submit_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                string xeroUpdaterName = "LorroRen";
                string file1 = string.Concat(System.IO.Directory.GetCurrentDirectory(), "\\", xeroUpdaterName, ".exe");
                string file = string.Concat(System.IO.Directory.GetCurrentDirectory(), "\\update.exe");
                this.Close();
                // Shutdown does not end this handler, so the install call and the save thread
                // below still run.
                Application.Current.Shutdown();

                LorroRen.Common.Updates.installUpdateRestart("LorroRen", file1, "updated", file, m_downloadlink, m_NewfileSize, m_Status);

                // A new Thread is a foreground thread by default, so the process does not exit
                // before the settings file is written.
                System.Threading.Thread threadUpdate = new System.Threading.Thread(SaveSettingsHistory);
                threadUpdate.Start();
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Submit_ClickInUpdateNotification");
            }
        }

        private void Later_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The save started next reads this value, so the file records 1.0 rather than the
                // previous version.
                LorroRen.Common.AppSettings.Version = "1.0";
                System.Threading.Thread threadUpdate = new System.Threading.Thread(SaveSettingsHistory);
                threadUpdate.Start();
                this.Close();
            }
            catch (Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "Later_ClickInUpdateNotification");
            }
        }

        private void SaveSettingsHistory()
        {
            try
            {
                ST.Core.Lib.CheckNewUpdates.VersionSettings result = new ST.Core.Lib.CheckNewUpdates.VersionSettings();
                result.Company = LorroRen.Common.AppSettings.Company;
                result.Productname = LorroRen.Common.AppSettings.Productname;
                result.Version = LorroRen.Common.AppSettings.Version;
                System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
                string AdvUserStr = serializer.Serialize(result);
                System.IO.File.WriteAllText(System.IO.Directory.GetCurrentDirectory() + "//AppSettings.json", AdvUserStr);
            }
            catch (System.Exception ex)
            {
                LorroRen.Common.ErrorAnalytics.ErrorLogAnalytics(ex, "SaveSettingsHistoryInUpdateNotification");
            }
        }
    }
}
